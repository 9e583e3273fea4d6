' Computes soil and geometry values for each stress point along a pile, and stores them in the
' parallel arrays of a StressPoint. SetStressPointSurfaceAngles uses PileSurfaceIntersect to find
' where the pile meets the ground. From there it reads the slope forward and back of that point
' and turns the slopes into Coulomb active and passive coefficients. The SPT and DCP routines
' overwrite friction, cohesion, stiffness, RQD and OCR with values from the record, looked up by
' depth below the ground at the pile, and the CPT routine hands off to one method per number. The
' set* functions find the segment of HP.Li that holds a stress point's distance along the pile.
' They return that segment's index, the fraction along it, its perimeter or its omega.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Math

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' Loops over every index of MySurfaceAng, so SVeff, c, Z, fr, KaLat and KpLat must have at
        ''' least that many entries. The coefficients use whatever fr values the arrays hold when
        ''' this runs.
        ''' </summary>
        Public Sub SetStressPointSurfaceAngles(ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                               ByRef OptLookLeft As Boolean, ByRef HP As MOD_Helical.Helical_Pile)
            '________________________________________________________________________________________________
            '
            ' This Sub calculates the stress point surface angles (for ground sloping back or forward from pile)
            ' and the corresponding Ka and Kp values for active and passive stresses
            '
            '________________________________________________________________________________________________
            Dim i As Integer
            Dim DistBack As Double
            Dim DistForward As Double
            Dim Xpile As System.Drawing.Point
            ' InvertMod mirrors horizontal offsets and slope signs when looking left, so one set
            ' of formulas serves both directions.
            Dim InvertMod As Double = 1.0#

            If OptLookLeft Then InvertMod = -1.0#

            Dim PilePsiPos As Double
            Dim PilePsiNeg As Double

            'Find the pile surface angle in the soil interval
            PilePsiPos = (180 - HP.Angle)
            ' With HP.Angle = 60, PilePsiPos is 120° and PilePsiNeg is 60°. Looking left swaps
            ' them to 60° and 120°, because both statements after Then belong to the single-line
            ' If.
            PilePsiNeg = (HP.Angle)
            If OptLookLeft = True Then PilePsiPos = 180 - PilePsiPos : PilePsiNeg = 180 - PilePsiNeg
            ' Converted to radians, like the friction angle below, before going to the Coulomb
            ' routines.
            PilePsiPos *= (Math.PI) / 180.0#
            PilePsiNeg *= (Math.PI) / 180.0#
            Xpile = PileSurfaceIntersect(MyN, DS, HP)

            'Assign the X1's for each stress point

            '_____________________________________________________
            'Find the surface angle of the stress point along the soil slope
            Dim StressPointPsi As Double
            For i = 0 To STRP.MySurfaceAng.GetUpperBound(0)
                'Assign the X1's to be beyond the pile in the slope direction
                DistBack = Xpile.X + InvertMod * 0.1
                DistForward = Xpile.X - InvertMod * 0.1

                If STRP.SVeff(i) > 0 Or STRP.c(i) > 0 Then
                    ' Both offsets grow in proportion to the depth of the point below the
                    ' pile-surface intersection, so deeper points read the slope farther from the
                    ' pile.
                    DistBack = Xpile.X + InvertMod * (Xpile.Y - STRP.Z(i)) * Tan(PI / 4 - STRP.fr(i) * PI / 180 / 2)
                    DistForward = Xpile.X - InvertMod * (Xpile.Y - STRP.Z(i)) * Tan(PI / 4 - STRP.fr(i) * PI / 180 / 2)
                End If
                'Calculate the surface angle for both slopes
                STRP.MySurfaceAng(i) = InvertMod * DS.ReturnSurfaceAngleAtX(MyN, Xpile.X, DistBack)
                StressPointPsi = -InvertMod * DS.ReturnSurfaceAngleAtX(MyN, Xpile.X, DistForward)

                'Calculate active and passive Ka's and Kp's for each stress point
                STRP.KaLat(i) = MODsoils.Coulomb_Ka(STRP.fr(i) * Math.PI / 180, PilePsiNeg, StressPointPsi, 0, True, False)
                STRP.KpLat(i) = MODsoils.Coulomb_Kp(STRP.fr(i) * Math.PI / 180, STRP.MySurfaceAng(i), PilePsiPos, 0, True, False, 0, 0)
            Next i
        End Sub

        ''' <summary>
        ''' Returns the point where the line through (HP.X, HP.Z), with slope tan(HP.Angle), meets
        ''' the ground surface of stage MyN.
        ''' </summary>
        Public Function PileSurfaceIntersect(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef HP As MOD_Helical.Helical_Pile) As System.Drawing.Point
            '________________________________________________________________________________________________
            '
            ' This Function Locates the upward slope intersection of the pile down to HP.Z0
            '________________________________________________________________________________________________

            Dim PileM As Double
            Dim PileIntersect As System.Drawing.Point
            ' When the cosine rounds to 0 at three decimals (for example 89.98° gives 0.00035),
            ' the tangent would be huge. The line is then taken as vertical at HP.X, and only the
            ' surface height there is found.
            If Math.Round(Math.Cos(HP.Angle * PI / 180), 3) = 0 Then '2021 hack for Horz pile, set x=pile X and find surface
                PileIntersect.X = HP.X
                PileIntersect.Y = Y_SurfaceGeneral(MyN, PileIntersect.X, DS)
            Else
                PileM = Math.Tan(HP.Angle * PI / 180)
                ' Find_Line_StageIntersection writes the crossing coordinates into PileIntersect.X
                ' and PileIntersect.Y.
                Find_Line_StageIntersection(True, HP.X, HP.Z, PileM, DS.Stages(MyN), PileIntersect.X, PileIntersect.Y)
            End If
            Return PileIntersect

        End Function

        ''' <summary>
        ''' Returns without changes unless at least one option is on: friction, E, Su, RQD or OCR
        ''' estimation. Each property is updated both in the parallel arrays and in the point's soil
        ''' layer STRP.SL(i), so the two copies stay equal.
        ''' </summary>
        Public Sub AdjustStressPointsFromSPTrecord(ByVal MyN1 As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                               ByRef MySPT As MOD_SPT.SPT_Record, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                               ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef EQ_TYPE As Integer,
                                               ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                                   ByRef HP As MOD_Helical.Helical_Pile, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults)
            '_________________________________________________________________________________________________________________
            '
            ' This Sub looks up the SPT record value at the stress point locations and resets the soil properties at the
            ' stress points locations using empirical correlations determined in this file.
            '_________________________________________________________________________________________________________________
            If HA.SoilFrictionFromSPT < 1 And HA.Soil_EstimateE_FromSPT = False And HA.Soil_EstimateSu_FromSPT = False And HA.Soil_EstimateRQD_FromRecord < 1 And HA.Soil_EstimateOCR_FromSPT = False Then Exit Sub
            Dim i As Integer
            Dim j As Integer
            Dim MySoilMemH As Double
            Dim MyZcorr As Double
            Dim SoilMemFR() As Double
            ' NN is the last stress point index; every per-point array below is indexed 0 to NN.
            Dim NN As Integer = STRP.fr.GetUpperBound(0)
            Dim NREF As Integer = MyN1
            ' NREF becomes the first active stage. The ground level and the SVeff used for lookups
            ' come from that stage; if no stage is active, MyN1 is used.
            For j = 0 To HP.IsActive.GetUpperBound(0)
                If HP.IsActive(j) = True Then NREF = j : Exit For
            Next j

            ' Ground elevation at the pile's X, ignoring walls, is the datum for all record
            ' depths.
            MyZcorr = Y_SurfaceNoWalls(NREF, HP.X, DS.Stages(NREF))

            ReDim SoilMemFR(NN)
            ' Creates a result holder for each point only when none exist, so every index has an
            ' object to pass to the record lookups.
            If STRP.MyXML Is Nothing Then
                ReDim STRP.MyXML(NN)
                For i = 0 To NN : STRP.MyXML(i) = New MOD_XmlResults.MyXML_Result : Next
            End If

            For i = 0 To NN
                ' Depth below the datum: for ground at 100 and a point at Z = 92.5, the record is
                ' read at 7.5.
                MySoilMemH = MyZcorr - STRP.Z(i)
                ' Friction and the related cohesion are only replaced when EQ_TYPE is positive.
                If EQ_TYPE > 0 Then
                    SoilMemFR(i) = MySPT.SetFrictionAtElevation(MySoilMemH, STRP.SL(i), HRES.StressPoints(NREF).SVeff(i), tempUserCode, EQ_TYPE,
                                                                    False, MOD_3D_Project.GeneralInfo(), STRP.MyXML(i), STRP.N60(i), STRP.Nspt(i), STRP.N60_NotDepthCorrected(i), HA.Shaft_Friction_Method)
                    STRP.fr(i) = SoilMemFR(i) : STRP.SL(i).FR = SoilMemFR(i)
                    MOD_SPT.SPT_Record.SetEffectiveCohesionMudstonesEtc(STRP.SL(i), STRP.N60_NotDepthCorrected(i), DS.ProjectInfo, tempUserCode, STRP.c(i))
                End If
                ' Su is only estimated for SoilType 1 with zero friction. A point that just
                ' received a nonzero friction above therefore keeps its cohesion.
                If STRP.SL(i).SoilType = 1 And HA.Soil_EstimateSu_FromSPT Then
                    If STRP.SL(i).FR = 0 Then
                        STRP.SL(i).c = MySPT.SetUndrainedStrengthAtElevation(MySoilMemH, STRP.SL(i), HRES.StressPoints(NREF).SVeff(i), tempUserCode,
                                                       STRP.MyXML(i), DS.ProjectInfo)
                        STRP.c(i) = STRP.SL(i).c
                    End If
                End If
                ' Elasticity is estimated for every soil type except 5.
                If STRP.SL(i).SoilType <> 5 And HA.Soil_EstimateE_FromSPT Then
                    STRP.SL(i).E = MySPT.SetElasticityAtElevation(MySoilMemH, STRP.SL(i), HRES.StressPoints(NREF).SVeff(i), tempUserCode)
                End If
            Next i
            ' Mode 1 takes a low RQD near the depth, with MinRQD and 2 passed in. Mode 2 reads the
            ' value at the depth. Only SoilTypes 4 and 5 are touched.
            If HA.Soil_EstimateRQD_FromRecord > 0 Then
                Dim RQD As Double
                ' MinRQD is 2, or 0.6 when UnitSystem is above 1.
                Dim MinRQD As Double = 2 '' in 100=ish
                If DS.ProjectInfo.UnitSystem > 1 Then MinRQD = 0.6
                For i = 0 To NN
                    If STRP.SL(i).SoilType = 5 Or STRP.SL(i).SoilType = 4 Then
                        RQD = 0
                        MySoilMemH = MyZcorr - STRP.Z(i)

                        Select Case HA.Soil_EstimateRQD_FromRecord
                            Case 1
                                RQD = MySPT.GetLowRQD(MySoilMemH, MinRQD, 2)
                            Case 2
                                RQD = MySPT.GetRQDatDepth(MySoilMemH)
                        End Select
                        ' A lookup of zero or less leaves the existing RQD in place.
                        If RQD > 0 Then STRP.SL(i).RQD = RQD
                    End If
                Next i
            End If
            If HA.Soil_EstimateOCR_FromSPT = True Then
                For i = 0 To NN
                    MySoilMemH = MyZcorr - STRP.Z(i)
                    If STRP.SL(i).SoilType = 0 Or STRP.SL(i).SoilType = 2 Or STRP.SL(i).SoilType = 3 Then
                        ' OCR is set for SoilTypes 0, 2 and 3. It gets the effective stress at
                        ' both the reference stage NREF and stage MyN1.
                        STRP.OCR(i) = MySPT.SetOCRatElevation(MySoilMemH, STRP.SL(i), HRES.StressPoints(NREF).SVeff(i), STRP.N60(i), HRES.StressPoints(MyN1).SVeff(i), DS.ProjectInfo)
                    End If
                Next i
            End If

        End Sub

        ''' <summary>
        ''' Picks the CPT shaft adjustment by number, 1 to 7. Any other value leaves STRP unchanged.
        ''' PercentP reaches only methods 2 and 3, HA only 5 and 6, and the plug and skin flags only
        ''' 7.
        ''' </summary>
        Public Sub AdjustStressPointDesignShearFromCPTlog(ByRef MyMethodSide As Integer, ByVal MyN1 As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyCPT As MOD_ImportCPT.CPTlog,
                                                          ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef STRP As MOD_HelicalPileResults.StressPoint,
                                                          ByRef PercentP As Double, ByRef HP As MOD_Helical.Helical_Pile, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                                          ByRef IsPlugged As Boolean, Optional IsInnerSkinFriction As Boolean = False, Optional IsServiceValue As Boolean = False)


            Select Case MyMethodSide
                Case 1 : Call AdjustStressDesignShearCPT_LPCmethod(MyN1, DS, MyCPT, tempUserCode, STRP)
                Case 2 : Call AdjustStressDesignShearCPT_FHWA_GEC8method(MyN1, DS, MyCPT, tempUserCode, STRP, PercentP)
                Case 3 : Call AdjustStressDesignShearCPT_EC7(MyN1, DS, MyCPT, tempUserCode, STRP, PercentP, HP)
                Case 4 : Call AdjustStressDesignShearCPT_LCPC_method(MyN1, DS, MyCPT, tempUserCode, STRP, HP)
                Case 5 : Call AdjustStressDesignShearCPT_ElsamiFellenius_method(MyN1, DS, MyCPT, tempUserCode, STRP, HA)
                Case 6 : Call AdjustStressDesignShearCPT_DUCTILE_DRIVEN_TRM(MyN1, DS, MyCPT, tempUserCode, STRP, HA)
                Case 7 : Call AdjustStressDesignShearCPT_GermanMethod(MyN1, DS, MyCPT, tempUserCode, STRP, HP.PileInstallMethod,
                                                                      IsPlugged, IsInnerSkinFriction, IsServiceValue)
            End Select

        End Sub
        ''' <summary>
        ''' Same steps as the SPT version, with N10 passed to the friction and Su lookups. There is
        ''' no RQD or cohesion step, and STRP.MyXML must already hold an entry for each point.
        ''' </summary>
        Public Sub AdjustStressPointsFromDCPrecord(ByVal MyN1 As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                               ByRef MyDCP As MOD_DCP.DCP_Record, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                               ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef EQ_TYPE As Integer,
                                               ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                                   ByRef HP As MOD_Helical.Helical_Pile, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults)
            '_________________________________________________________________________________________________________________
            '
            ' This Sub looks up the DCP record value at the stress point locations and resets the soil properties at the
            ' stress points locations using empirical correlations determined in this file.
            '_________________________________________________________________________________________________________________
            If HA.SoilFrictionFromSPT < 1 And HA.Soil_EstimateE_FromSPT = False And HA.Soil_EstimateSu_FromSPT = False Then Exit Sub
            Dim i As Integer
            Dim j As Integer
            Dim MySoilMemH As Double
            Dim MyZcorr As Double
            Dim SoilMemFR() As Double
            Dim NN As Integer = STRP.fr.GetUpperBound(0)
            Dim NREF As Integer = MyN1
            For j = 0 To HP.IsActive.GetUpperBound(0)
                If HP.IsActive(j) = True Then NREF = j : Exit For
            Next j
            ' Depths are measured from the ground at the pile in the first active stage, as in the
            ' SPT routine.
            MyZcorr = Y_SurfaceNoWalls(NREF, HP.X, DS.Stages(NREF))
            ReDim SoilMemFR(NN)
            For i = 0 To NN
                MySoilMemH = MyZcorr - STRP.Z(i)
                ' Friction is written to both STRP.fr and the layer copy, only when EQ_TYPE is
                ' positive.
                If EQ_TYPE > 0 Then
                    SoilMemFR(i) = MyDCP.SetFrictionAtElevation(MySoilMemH, STRP.SL(i), HRES.StressPoints(NREF).SVeff(i), tempUserCode, EQ_TYPE,
                                                                    False, MOD_3D_Project.GeneralInfo(), STRP.MyXML(i), STRP.N60(i), STRP.Nspt(i), STRP.N60_NotDepthCorrected(i), HA.Shaft_Friction_Method, STRP.N10(i))
                    STRP.fr(i) = SoilMemFR(i) : STRP.SL(i).FR = SoilMemFR(i)
                End If
                ' As with SPT, Su is only set for SoilType 1 layers left with zero friction.
                If STRP.SL(i).SoilType = 1 And HA.Soil_EstimateSu_FromSPT Then
                    If STRP.SL(i).FR = 0 Then
                        STRP.SL(i).c = MyDCP.SetUndrainedStrengthAtElevation(MySoilMemH, STRP.SL(i), HRES.StressPoints(NREF).SVeff(i), tempUserCode,
                                                           STRP.MyXML(i), STRP.N10(i))
                        STRP.c(i) = STRP.SL(i).c
                    End If
                End If
                If STRP.SL(i).SoilType <> 5 And HA.Soil_EstimateE_FromSPT Then
                    STRP.SL(i).E = MyDCP.SetElasticityAtElevation(MySoilMemH, STRP.SL(i), HRES.StressPoints(NREF).SVeff(i), tempUserCode)
                End If
            Next i
            ' OCR is estimated for SoilTypes 0, 2 and 3, using the reference-stage and MyN1
            ' effective stresses.
            If HA.Soil_EstimateOCR_FromSPT = True Then
                For i = 0 To NN
                    MySoilMemH = MyZcorr - STRP.Z(i)
                    If STRP.SL(i).SoilType = 0 Or STRP.SL(i).SoilType = 2 Or STRP.SL(i).SoilType = 3 Then
                        STRP.OCR(i) = MyDCP.SetOCRatElevation(MySoilMemH, STRP.SL(i), HRES.StressPoints(NREF).SVeff(i), STRP.N60(i), HRES.StressPoints(MyN1).SVeff(i))
                    End If
                Next i
            End If

        End Sub
        ''' <summary>
        ''' Scans HP.Li in order and returns the NonHelicalIndex of the first segment that contains
        ''' point i's distance from the pile start. If none does, it returns 0.
        ''' </summary>
        Public Function setNHsectionIDS(ByRef SP As MOD_HelicalPileResults.StressPoint,
                                         ByRef i As Integer,
                                         ByRef ProjectInfo As MODprojectInfo.ProjectInformation, ByRef HP As MOD_Helical.Helical_Pile)
            Dim Li As Double = MOD_PileSettlementAnalysis.StressPointDistanceFromStart(i, SP)
            Dim index As Integer
            For j = 1 To HP.Li.Count
                If HP.Li.Item(j - 1).isWithIn(Li) Then
                    index = HP.Li.Item(j - 1).NonHelicalIndex
                    Exit For
                End If
            Next
            Return index
        End Function
        ''' <summary>
        ''' Returns the fraction of the containing segment's length dL that lies before the point. A
        ''' segment starting at 2.0 with dL 0.5 and a point at 2.2 gives 0.4. If no segment matches,
        ''' segment 0 is used.
        ''' </summary>
        Public Function setPercentagesL(ByRef SP As MOD_HelicalPileResults.StressPoint,
                                        ByRef i As Integer,
                                        ByRef ProjectInfo As MODprojectInfo.ProjectInformation, ByRef HP As MOD_Helical.Helical_Pile)
            Dim Li As Double = MOD_PileSettlementAnalysis.StressPointDistanceFromStart(i, SP)
            Dim index As Integer
            For j = 1 To HP.Li.Count
                If HP.Li.Item(j - 1).isWithIn(Li) Then
                    index = j - 1
                    Exit For
                End If
            Next
            Return (Li - HP.Li.Item(index).Li) / HP.Li.Item(index).dL
        End Function
        ''' <summary>
        ''' Returns the list position of the first HP.Li segment containing the point's distance, or
        ''' 0 when none does.
        ''' </summary>
        Public Function setLid(ByRef SP As MOD_HelicalPileResults.StressPoint,
                               ByRef i As Integer, isPlugged As Boolean,
                               ByRef ProjectInfo As MODprojectInfo.ProjectInformation, ByRef HP As MOD_Helical.Helical_Pile)
            Dim Li As Double = MOD_PileSettlementAnalysis.StressPointDistanceFromStart(i, SP)
            Dim index As Integer

            For j = 1 To HP.Li.Count
                If HP.Li.Item(j - 1).isWithIn(Li) Then
                    index = j - 1
                    Exit For
                End If
            Next

            Return index
        End Function
        ''' <summary>
        ''' For segments flagged IsTampered, the perimeter is taken at the point's fraction along
        ''' the segment, using the previous section. Other segments use the section's single
        ''' perimeter. The result is scaled by ConvDX.
        ''' </summary>
        Public Function setPerimeterNH(ByRef SP As MOD_HelicalPileResults.StressPoint,
                                         ByRef i As Integer,
                                         ByRef ProjectInfo As MODprojectInfo.ProjectInformation, ByRef HP As MOD_Helical.Helical_Pile)
            Dim Li As Double = MOD_PileSettlementAnalysis.StressPointDistanceFromStart(i, SP)
            Dim index As Integer
            Dim percent As Single
            For j = 1 To HP.Li.Count
                If HP.Li.Item(j - 1).isWithIn(Li) Then
                    index = j - 1
                    Exit For
                End If
            Next
            percent = (Li - HP.Li.Item(index).Li) / HP.Li.Item(index).dL
            If HP.Li.Item(index).IsTampered Then
                Return MOD_3D_Project.NonHelicalSections(HP.Li.Item(index).NonHelicalIndex).getPerimeter(percent, HP.Li.Item(index).PreviousSection, True) * ProjectInfo.ConvDX
            Else
                Return MOD_3D_Project.NonHelicalSections(HP.Li.Item(index).NonHelicalIndex).getPerimeter() * ProjectInfo.ConvDX
            End If

        End Function

        Public Function setSoilDisplacedVolumeV(ByRef STRP As Object, ByRef index As Object, isPlugged As Object, ByRef ProjectInfo As Object)

        End Function
        ''' <summary>
        ''' For segments flagged IsTampered, omega comes from the section using the previous section
        ''' and the segment length dL. Other segments use the section's plain omega.
        ''' </summary>
        Public Function setOmegaNH(ByRef SP As MOD_HelicalPileResults.StressPoint,
                                         ByRef i As Integer,
                                         ByRef ProjectInfo As MODprojectInfo.ProjectInformation, ByRef HP As MOD_Helical.Helical_Pile)
            Dim Li As Double = MOD_PileSettlementAnalysis.StressPointDistanceFromStart(i, SP)
            Dim index As Integer
            Dim percent As Single
            For j = 1 To HP.Li.Count
                If HP.Li.Item(j - 1).isWithIn(Li) Then
                    index = j - 1
                    Exit For
                End If
            Next
            percent = (Li - HP.Li.Item(index).Li) / HP.Li.Item(index).dL
            If HP.Li.Item(index).IsTampered Then
                Return MOD_3D_Project.NonHelicalSections(HP.Li.Item(index).NonHelicalIndex).getOmega(True, HP.Li.Item(index).PreviousSection, HP.Li.Item(index).dL)
            Else
                Return MOD_3D_Project.NonHelicalSections(HP.Li.Item(index).NonHelicalIndex).getOmega()
            End If

        End Function
    End Class

End Module
