' Builds load–settlement (P-Y) responses for helical and non-helical piles and reduces them to
' governing values. PerformSettlementAnalysisHelical and PerformSettlementAnalysisNH are the entry
' points for one analysis index MyN. Each picks the governing ultimate load and runs a
' mode-specific analysis. It then trims HRES.PYresponse(MyN) to Settlement_Ymax, runs acceptance
' tests with that load and can set design loads from the curve. The compression cylinder mode
' lumps the plate capacities into one base response and builds one shaft response per stress-point
' segment, then iterates them together. SettlementAnalysis_PassCriticalValuesToDS scans every
' analysis' criteria results for the lowest ultimate load, and the class-level
' PileSettlementCriteria list is shared by the acceptance tests, the design-load step and that
' scan.
Partial Module MOD_PileSettlementAnalysis


    Partial Class PileAnalysisCalculator

#Region "Settlement analysis"

        ''' <summary>
        ''' Across all analyses with settlement analysis enabled, keeps the active criterion with
        ''' the lowest Pult and copies its ultimate and allowable load and displacement into RES.
        ''' PileSettlementCriteria is indexed with the same j as HasPult, so it needs at least as
        ''' many entries. Example: qualifying Pult values 120 and 95 leave 95 with its yUlt, Pall
        ''' and yAll.
        ''' </summary>
        Sub SettlementAnalysis_PassCriticalValuesToDS(ByRef RES As HelicalPileResults, ByRef HA As List(Of Helical_Analysis_Settings))

            ' These -1 loads and 0 displacements stay in place when no analysis or criterion
            ' qualifies, so a negative load marks "no result".
            RES.RmaxComp_PY = -1
            RES.RallComp_PY = -1
            RES.YallComp_PY = 0
            RES.YmaxComp_PY = 0

            Dim FlagFound As Boolean

            If RES.PYcriteria IsNot Nothing Then
                ' The bound comes from RES.IsActive while HA and PYcriteria are indexed by the
                ' same i, so all three must have matching lengths.
                For i As Integer = 0 To RES.IsActive.GetUpperBound(0)
                    If HA(i).PerformSettlementAnalysis AndAlso RES.PYcriteria(i).HasPult IsNot Nothing Then
                        For j As Integer = 0 To RES.PYcriteria(i).HasPult.GetUpperBound(0)
                            If RES.PYcriteria(i).HasPult(j) And PileSettlementCriteria(j).IsActive Then
                                ' The first qualifying entry becomes the starting minimum whatever
                                ' its value; later entries replace it only when strictly lower, so
                                ' a tie keeps the earlier one.
                                If Not FlagFound Then
                                    RES.RmaxComp_PY = RES.PYcriteria(i).Pult(j)
                                    RES.YmaxComp_PY = RES.PYcriteria(i).yUlt(j)
                                    RES.RallComp_PY = RES.PYcriteria(i).Pall(j)
                                    RES.YallComp_PY = RES.PYcriteria(i).yAll(j)
                                    FlagFound = True
                                ElseIf RES.PYcriteria(i).Pult(j) < RES.RmaxComp_PY Then
                                    RES.RmaxComp_PY = RES.PYcriteria(i).Pult(j)
                                    RES.YmaxComp_PY = RES.PYcriteria(i).yUlt(j)
                                    RES.RallComp_PY = RES.PYcriteria(i).Pall(j)
                                    RES.YallComp_PY = RES.PYcriteria(i).yAll(j)
                                End If
                            End If
                        Next
                    End If
                Next
            End If

        End Sub

#Region "Helical Pile"


#Region "Settlement analysis that combines both methods"
        ''' <summary>
        ''' Runs the settlement workflow for analysis MyN of a helical pile; the steps must stay in
        ''' this order because trimming, acceptance testing and design loads all read the curve
        ''' built by the mode analysis.
        ''' </summary>
        Sub PerformSettlementAnalysisHelical(ByRef MyN As Integer, ByRef DS1 As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef H As Helical_Anchor, ByVal optPerformTension As Boolean, ByRef HRES As HelicalPileResults, ByRef HA As Helical_Analysis_Settings, ByRef HP As Helical_Pile, ByVal OptIncludeExternalRC As Boolean, ByRef P3 As Project3D_Deep)

            Dim Qinput As Double

            If optPerformTension = True Then
                ' The lower ultimate capacity governs and a tie goes to the cylinder mode.
                ' Example: cylinder 300 vs plate 320 selects the cylinder analysis with Qinput =
                ' 300.
                If HRES.FXcylinderMethod_Tension_ULT(MyN) <= HRES.FXindividualPlateTension_ULT(MyN) Then
                    Qinput = HRES.FXcylinderMethod_Tension_ULT(MyN)
                    PerformSettlementAnalysis_CylinderDetailedModeTension(MyN, DS1, tempUserCode, MyB, MySoils, H, HP, HA, HRES, OptIncludeExternalRC)
                Else
                    Qinput = HRES.FXindividualPlateTension_ULT(MyN)
                    PerformSettlementAnalysis_PlateMode(MyN, DS1, tempUserCode, MyB, MySoils, H, optPerformTension, HP, HA, HRES, OptIncludeExternalRC)
                End If
            Else
                If HRES.FXcylinderMethod_ULT(MyN) <= HRES.FXindividualPlate_ULT(MyN) Then
                    Qinput = HRES.FXcylinderMethod_ULT(MyN)
                    PerformSettlementAnalysis_CylinderDetailedMode(MyN, DS1, tempUserCode, MyB, MySoils, H, HP, HRES, HA, OptIncludeExternalRC)
                Else
                    Qinput = HRES.FXindividualPlate_ULT(MyN)
                    PerformSettlementAnalysis_PlateMode(MyN, DS1, tempUserCode, MyB, MySoils, H, optPerformTension, HP, HA, HRES, OptIncludeExternalRC)
                End If
            End If


            ' Tension curves are trimmed with the negated Settlement_Ymax, so tension
            ' displacements are handled as negative values.
            If optPerformTension = False Then
                'Application of the PY curves

                SettlementPYtrim(HRES.PYresponse(MyN), DS1.ProjectInfo, HA.Settlement_Ymax)

            Else
                SettlementPYtrimTension(HRES.PYresponse(MyN), DS1.ProjectInfo, -HA.Settlement_Ymax) 'Application of the PY curve for TENSION loads
            End If

            ' The non-helical acceptance test is also used here when HP.IsHelical is false, and
            ' only it receives P3.
            If HP.IsHelical Then
                PerformAcceptanceTests(MyN, Qinput, H, DS1.ProjectInfo, PileSettlementCriteria, HA, DS1, HRES, HP, optPerformTension)
            Else
                PerformAcceptanceTestsNH(MyN, P3, Qinput, DS1.ProjectInfo, PileSettlementCriteria, HA, DS1, HP, HRES, optPerformTension)
            End If


            ' Without DefineCapFromSettlement the design loads are left as they were.
            If HA.DefineCapFromSettlement Then
                SetDesignLoads_PYresponseList(MyN, PileSettlementCriteria, HRES)
            End If

        End Sub
#End Region

#End Region


#Region "Non-Helical Pile"
        ''' <summary>
        ''' Non-helical piles always use the plate mode; only Qinput and the trim direction differ
        ''' between tension and compression.
        ''' </summary>
        Sub PerformSettlementAnalysisNH(ByRef MyN As Integer, ByRef DS1 As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByVal optPerformTension As Boolean, ByRef HRES As HelicalPileResults, ByRef HA As Helical_Analysis_Settings, ByRef HP As Helical_Pile, ByRef P3 As Project3D_Deep)

            Dim Qinput As Double

            If optPerformTension Then
                Qinput = HRES.FXindividualPlateTension_ULT(MyN) ' the tension case
                PerformSettlementAnalysis_PlateModeNH(MyN, DS1, tempUserCode, MyB, MySoils, optPerformTension, HP, HA, HRES, P3)
            Else
                Qinput = HRES.FXindividualPlate_ULT(MyN)
                PerformSettlementAnalysis_PlateModeNH(MyN, DS1, tempUserCode, MyB, MySoils, optPerformTension, HP, HA, HRES, P3)
            End If

            If optPerformTension = False Then
                'Application of the PY curves

                SettlementPYtrim(HRES.PYresponse(MyN), DS1.ProjectInfo, HA.Settlement_Ymax)

            Else

                SettlementPYtrimTension(HRES.PYresponse(MyN), DS1.ProjectInfo, -HA.Settlement_Ymax) 'Application of the PY curve for TENSION loads

            End If

            ' Caps the test load at 1.25 times the final load of the trimmed curve, which is why
            ' it follows the trim. Example: last P = 400 gives a cap of 500, so Qinput 600 becomes
            ' 500 while 450 is kept.
            Qinput = Math.Min(Qinput, 1.25 * HRES.PYresponse(MyN).P(HRES.PYresponse(MyN).P.GetUpperBound(0)))

            PerformAcceptanceTestsNH(MyN, P3, Qinput, DS1.ProjectInfo, PileSettlementCriteria, HA, DS1, HP, HRES, optPerformTension)

            If HA.DefineCapFromSettlement Then
                SetDesignLoads_PYresponseList(MyN, PileSettlementCriteria, HRES)
            End If

        End Sub
#End Region


#Region "Cylinder detailed mode - Helical piles"


#Region "Detailed analysis"
#Region "Compression"
        ''' <summary>
        ''' Builds the compression P-Y curve for the cylinder mechanism: a lumped base response from
        ''' the plates plus one friction response per stress-point segment, each with an axial
        ''' stiffness, combined by IterateSettlementsDetailedMethod into HRES.PYresponse(MyN).
        ''' </summary>
        Sub PerformSettlementAnalysis_CylinderDetailedMode(ByRef MyN As Integer, ByRef DS1 As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef H As Helical_Anchor, ByRef HP As Helical_Pile, ByRef HRES As HelicalPileResults, ByRef HA As Helical_Analysis_Settings, ByVal OptIncludeExternalRC As Boolean)
            'October 28th 2020

            Dim Zcomp As Double, Ycomp As Double, Xcomp As Double
            ' Steps back from the head point (X, Y, Z) along the installed length Lfree + Lfix.
            ' Example: Angle 90, length 10, Z = 0 gives Zcomp = -10 with X and Y unchanged, since
            ' cos 90° = 0.
            Zcomp = HP.Z - (HP.Lfree + HP.Lfix) * Math.Sin(HP.Angle * Math.PI / 180) 'bottom point compromissed by installation angle (deg)
            Xcomp = HP.X - (HP.Lfree + HP.Lfix) * Math.Cos(HP.Angle * Math.PI / 180) * Math.Cos(RAD(HP.AnglePlan)) 'point pile can advance 
            Ycomp = HP.Y - (HP.Lfree + HP.Lfix) * Math.Cos(HP.Angle * Math.PI / 180) * Math.Sin(RAD(HP.AnglePlan)) 'point pile can advance 

            Dim YultN As Integer = 10
            Dim UpperBound As Integer = HP.MyPlates.GetUpperBound(0) '1 or 2 or 3 etc.
            Dim Qcylinder As Double

            ' The base response lumps the geotechnical ultimate capacity of plate 0 and the tip
            ' plate, with their combined area ApCylinder.
            Qcylinder = HRES.MyPlates(0).CAPGEOULT(MyN) + HRES.MyTipPlate.CAPGEOULT(MyN) 'summation of plate geo contribution

            Dim ApCylinder As Double = HRES.MyTipPlate.Ah + HRES.MyPlates(0).Ah 'the increased area
            Dim Exp As Double = HA.Settlement_Shaft_EXP
            Dim RM As Double = HA.Settlement_Shaft_RM
            Dim YPointN As Integer = 3

            'Calcolo curva portata laterale - integrazione step finale
            Dim PY1(UpperBound) As PYresponse

            Dim Qplate As Double = HRES.MyPlates(0).ReturnNetPastPressure(MyN)
            ' PY1(0) is seeded from Qcylinder and then shaped from plate 0's data, with the same
            ' Qplate passed to both calls.
            PassPtoPYresponse(PY1(0), Qcylinder, YultN, 0.99, True, Qplate, 1.0)
            SetPYresponse_Plate(MyN, PY1(0), HRES.MyPlates(0), Qcylinder, ApCylinder, 1, HA, YPointN, True, True, Qplate, HP)

            ' Positions are distances from the pile bottom computed above and are what classify
            ' stress points as shaft or cylinder segments.
            PY1(0).POS = Math.Sqrt((HP.MyPlates(0).X - Xcomp) ^ 2 + (HP.MyPlates(0).Z - Zcomp) ^ 2 + (HP.MyPlates(0).Y - Ycomp) ^ 2) 'first point on the tip

            Dim ii As Integer

            ' The other plates get only a position, which is needed for the comparison in the
            ' segment loop.
            If UpperBound > 0 Then 'plate pile instance
                For ii = 1 To UpperBound
                    PY1(ii).POS = Math.Sqrt((HP.MyPlates(ii).X - Xcomp) ^ 2 + (HP.MyPlates(ii).Z - Zcomp) ^ 2 + (HP.MyPlates(ii).Y - Ycomp) ^ 2) 'position respect the origin
                Next
            End If

            Dim o As Double = H.Dp
            If HP.ShaftIsGrouted Then o = HP.ShaftGroutDiameter


            Dim p As Double 'perimeter
            p = Math.PI * o * DS1.ProjectInfo.ConvDX
            ' The user perimeter replaces the circular one only for an ungrouted shaft with a
            ' non-zero SectionType.
            If Not HP.ShaftIsGrouted And H.SectionType <> 0 Then
                p = H.PerimeterUser * DS1.ProjectInfo.ConvDX
            End If

            ' Each response covers the segment between two consecutive stress points, so an upper
            ' bound N gives N segments at indices 0 to N-1.
            Dim NperStressPoints As Integer = HRES.StressPoints(MyN).Z.GetUpperBound(0)
            Dim PY1scSHAFT(NperStressPoints - 1) As PYresponse 'la risposta laterale della curva
            Dim jj As Integer = -1
            Dim QShAtpoint, T, Gsoil As Double
            Dim KAxialshaft(NperStressPoints - 1) As Double
            Dim Qshaft_at_point As Double = 0
            Dim QShaftAtYk As Double = 0


            ' When set, the perimeter and diameter are read point by point instead of the fixed p
            ' and o. Grout limit length, an external pipe, external RC or a push pier with fins
            ' set it.
            Dim FlagGroutFull As Boolean = False
            If HP.ShaftIsGrouted And HP.ShaftGroutLimitLength Then FlagGroutFull = True
            If H.HasExternalPipe Then FlagGroutFull = True
            If H.HasExternalRC Then FlagGroutFull = True
            If HP.GeneralType = pileType.SSP_Push_pier AndAlso HP.MyFins IsNot Nothing AndAlso HP.MyFins.Count > 0 Then FlagGroutFull = True

            Dim ShaftPerimeterGroutA, ShaftPerimeterGroutB As Double 'variation along LEN1.20.2
            Dim GroutDiameter, GroutDiameterBase As Double

            Dim QshaftTotD As Double = 0
            Dim QcylinderTotD As Double

            ' Walks segments from the last stress point back to the first while jj counts up, so
            ' PY1scSHAFT(0) is the segment between points N-1 and N.
            For i As Integer = NperStressPoints To 1 Step -1
                jj += 1
                T = 0
                QShAtpoint = 0

                PY1scSHAFT(jj).POS = Math.Sqrt((HRES.StressPoints(MyN).X(i - 1) - Xcomp) ^ 2 + (HRES.StressPoints(MyN).Z(i - 1) - Zcomp) ^ 2 + (HRES.StressPoints(MyN).Y(i - 1) - Ycomp) ^ 2)
                Dim ForceGroutSegment As Boolean = False
                ' Segments farther from the bottom than plate UpperBound take shaft friction on
                ' perimeter p. The rest lie within the plate span and take cylinder friction.
                If PY1scSHAFT(jj).POS > PY1(UpperBound).POS Then
                    'friction for grout applied load
                    QShAtpoint = 0
                    If FlagGroutFull = True Then
                        'variation in depth
                        ShaftPerimeterGroutA = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), i - 1, H, DS1, HP, Nothing)
                        ShaftPerimeterGroutB = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), i, H, DS1, HP, Nothing)
                        ' Averages the perimeters at both ends of the segment, e.g. 0.8 and 1.0
                        ' give 0.9. The value stays in p for later segments.
                        p = 0.5 * (ShaftPerimeterGroutA + ShaftPerimeterGroutB)

                    End If
                    QShAtpoint = IntegrateStressPointsShaftFriction(HRES.StressPoints(MyN), i - 1, i, p, T)

                    QshaftTotD += QShAtpoint
                Else
                    If FlagGroutFull = True Then
                        ShaftPerimeterGroutA = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), i - 1, H, DS1, HP, Nothing)
                        ShaftPerimeterGroutB = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), i, H, DS1, HP, Nothing)
                        p = 0.5 * (ShaftPerimeterGroutA + ShaftPerimeterGroutB)
                    End If

                    QShAtpoint = IntegrateStressPointsCylinderFriction(HRES.StressPoints(MyN), i - 1, i, T, DS1.ProjectInfo)
                    QcylinderTotD += QShAtpoint
                    ' Makes the shaft response below use the cylinder diameter D_Cylinder(i)
                    ' instead of the shaft or grout diameter.
                    ForceGroutSegment = True
                End If

                Qshaft_at_point += QShAtpoint
                QShaftAtYk += T

                ' Segments with zero capacity keep only this basic response and skip the shaping
                ' below.
                PassPtoPYresponse(PY1scSHAFT(jj), QShAtpoint, YultN, 0.99, False, 0, 1.0)

                If QShAtpoint > 0 Then
                    ' Shear modulus G = E / (2(1 + v)), with E from layer SL(i) at effective
                    ' stress SVeff(i-1). Example: E = 20000, v = 0.25 gives 8000.
                    Gsoil = MODsoils.SoilModel_ReturnE(HRES.StressPoints(MyN).SL(i), HRES.StressPoints(MyN).SVeff(i - 1), False) / (2 * (1 + HRES.StressPoints(MyN).SL(i).v))

                    If Not ForceGroutSegment Then
                        If FlagGroutFull Then
                            GroutDiameter = Return_ShaftGroutDiameterAtPoint(HRES.StressPoints(MyN), i, H, DS1, HP, OptIncludeExternalRC, Nothing)
                            ' Fins widen the diameter only where they exceed the grout. The result
                            ' is divided by ConvDX, whereas o in the other branch is passed as is.
                            GroutDiameter = Math.Max(GroutDiameter, HRES.StressPoints(MyN).D_FINS(i))
                            GroutDiameterBase = GroutDiameter / DS1.ProjectInfo.ConvDX
                            SetPYresponse_ShaftFriction(PY1scSHAFT(jj), Gsoil, p, GroutDiameterBase, YPointN, QShAtpoint, T, DS1.ProjectInfo, HP.MyPlates(0).D, Exp, RM, HRES.StressPoints(MyN).SL(i).Model, HRES.StressPoints(MyN).SL(i).UseStrainSoftening, HRES.StressPoints(MyN).SL(i), GroutDiameterBase, HA, HP)
                        Else
                            SetPYresponse_ShaftFriction(PY1scSHAFT(jj), Gsoil, p, o, YPointN, QShAtpoint, T, DS1.ProjectInfo, HP.MyPlates(0).D, Exp, RM, HRES.StressPoints(MyN).SL(i).Model, HRES.StressPoints(MyN).SL(i).UseStrainSoftening, HRES.StressPoints(MyN).SL(i), o, HA, HP)
                        End If
                    Else
                        Dim DCylinder As Double = HRES.StressPoints(MyN).D_Cylinder(i)
                        ' Uses the same ConvDX scaling as the circular shaft perimeter p.
                        Dim PerimeterCylinder As Double = Math.PI * DCylinder * DS1.ProjectInfo.ConvDX
                        SetPYresponse_ShaftFriction(PY1scSHAFT(jj), Gsoil, PerimeterCylinder, DCylinder, YPointN, QShAtpoint, T, DS1.ProjectInfo, HP.MyPlates(0).D, Exp, RM, HRES.StressPoints(MyN).SL(i).Model, HRES.StressPoints(MyN).SL(i).UseStrainSoftening, HRES.StressPoints(MyN).SL(i), DCylinder, HA, HP)
                    End If
                End If

                ' Only segments carrying friction get an axial stiffness; the others stay 0.
                If T > 0 Then
                    KAxialshaft(jj) = Kaxial_Shaft(MyN, H, T, HA, DS1.ProjectInfo, HA.Settlement_IncludeCorrosion, True, StressPointDistanceFromPileStart(HP, HRES.StressPoints(MyN), i - 1), HP, HRES)
                End If

            Next

            ' Separate stiffness for the free length Lfree, evaluated at position Lfree - 1.
            Dim KAxialShaft0 As Double = Kaxial_Shaft(MyN, H, HP.Lfree, HA, DS1.ProjectInfo, HA.Settlement_IncludeCorrosion, True, HP.Lfree - 1, HP, HRES)

            ' Drops every plate response above index 0 and keeps the lumped base response; their
            ' positions were already used in the loop.
            ReDim Preserve PY1(0) 'continue from x=tip-1
            Dim RESyinput() As Double
            ' The displacement grid is derived from both the base and shaft responses, so it must
            ' be built before the iteration that writes the combined curve into
            ' HRES.PYresponse(MyN).
            SetYinputForPYresponse(PY1, PY1scSHAFT, 10, RESyinput)
            IterateSettlementsDetailedMethod(HRES.PYresponse(MyN), PY1, PY1scSHAFT, KAxialshaft, KAxialShaft0, RESyinput, True, 25)

        End Sub

#End Region
#End Region

#End Region

#End Region


    End Class

End Module
