' Adjusts the soil properties held on a pile's stress points using SPT, DCP and CPT borehole
' records, computes CPT-based unit shaft friction, and works out corrosion thickness losses. Each
' routine changes the passed StressPoint arrays (fr, c, OCR, tf_shaft and the per-point soil
' layers SL) in place, so its results go back to the caller through the shared objects. The SPT
' and CPT property routines first replace the given stage index with the first active stage in
' HP.IsActive. They then measure depth at each point as a surface elevation minus the point's Z.
' AdjustStressPointDesignShearFromCPTlog picks one of seven CPT shaft-friction routines, and each
' writes tf_shaft only at points whose cone resistance qC is not negative.
' CalculateCorrosionThickness converts the galvanizing thickness, applies one of three loss
' approaches, and stores the steel and coating losses per index.
Imports System.Math
Imports DevExpress.Charts.Model
Imports DevExpress.LookAndFeel
Imports HelixPile.MOD_CPT_FHWA_GEC8_Method
Imports HelixPile.MOD_CPT_LCPC_Method_1983
Imports HelixPile.MOD_CPT_Lehane_2020
Imports HelixPile.MOD_CPT_ML_Pile_2020
Imports HelixPile.MOD_ImportCPT
Imports HelixPile.MOD_Pile_Ult
Imports HelixPile.MOD_SVE
Imports HelixPile.MODprojectInfo
Imports DevExpress.Utils.Frames
Imports System.Windows.Forms.Design
Imports DevExpress.Utils
Imports System.Runtime.Serialization.Formatters
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraExport.Helpers
Imports DevExpress.XtraRichEdit.Model
Imports System.Diagnostics.Eventing
Imports HelixPile.MOD_HelicalPileResults

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' Fills friction, cohesion, undrained strength, modulus, RQD and OCR at each stress point
        ''' from the SPT record, reading effective stress from the stage found below.
        ''' </summary>
        Public Sub AdjustStressPointsFromSPTrecord(ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MySPT As MOD_SPT.SPT_Record, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef EQ_TYPE As Int32,
                                           ByRef HP As MOD_Helical.Helical_Pile, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                           ByRef HRES As MOD_HelicalPileResults.HelicalPileResults)

            ' The whole routine is skipped when SPT friction is below 1 and neither E nor Su
            ' estimation is on; in that case the RQD and OCR estimates further down are skipped as
            ' well, whatever their own settings are.
            If HA.SoilFrictionFromSPT < 1 And HA.Soil_EstimateE_FromSPT = False And Not HA.Soil_EstimateSu_FromSPT Then
                'exit if no SPT from parameter approach
            Else


                ' The upper bound of fr sets the loop range, so Z, SL, MyXML, N60, Nspt, c and OCR
                ' must all have at least n+1 entries.
                Dim n As Int32 = STRP.fr.GetUpperBound(0)
                Dim N1 As Int32 = MyN1
                Dim i As Int32, Grade As Double, L As Double

                ' The first active stage replaces MyN1 for the surface and SVeff lookups; if no
                ' stage is active, N1 keeps the value passed in.
                For i = 0 To HP.IsActive.GetUpperBound(0)
                    If HP.IsActive(i) = True Then
                        N1 = i
                        Exit For
                    End If
                Next

                ' L is depth below this stage's surface at the pile X; for example, a grade of 100
                ' and a point at Z = 92 give L = 8.
                Grade = MOD_SVE.Y_SurfaceGeneral(N1, HP.X, DS)

                Dim FR(n) As Double

                For i = 0 To n
                    L = Grade - STRP.Z(i)

                    ' Friction is only recomputed when EQ_TYPE is positive, and the result goes to
                    ' both the point array and its soil layer so the two stay equal.
                    If EQ_TYPE > 0 Then
                        FR(i) = MySPT.SetFrictionAtElevation(L, STRP.SL(i),
                                        HRES.StressPoints(N1).SVeff(i), tempUserCode, EQ_TYPE, False, MOD_3D_Project.GeneralInfo, STRP.MyXML(i), STRP.N60(i), STRP.Nspt(i), STRP.N60_NotDepthCorrected(i), HA.Shaft_Friction_Method)

                        STRP.fr(i) = FR(i)
                        STRP.SL(i).FR = FR(i)
                        ' Runs for every point once friction is set, passing the point's
                        ' uncorrected N60 and its current cohesion.
                        MOD_SPT.SPT_Record.SetEffectiveCohesionMudstonesEtc(STRP.SL(i), STRP.N60_NotDepthCorrected(i), DS.ProjectInfo, tempUserCode, STRP.c(i))

                    End If

                    ' Su is estimated only for soil type 1 whose layer friction is zero; this
                    ' check runs after the friction step, so a point that was just given a nonzero
                    ' FR is left alone.
                    If STRP.SL(i).SoilType = 1 AndAlso HA.Soil_EstimateSu_FromSPT AndAlso STRP.SL(i).FR = 0 Then
                        STRP.SL(i).c = MySPT.SetUndrainedStrengthAtElevation(L, STRP.SL(i), HRES.StressPoints(N1).SVeff(i),
                                                                             tempUserCode,
                                                                          STRP.MyXML(i), DS.ProjectInfo)
                        STRP.c(i) = STRP.SL(i).c
                    End If

                    ' Modulus is estimated for every soil type except 5.
                    If STRP.SL(i).SoilType <> 5 AndAlso HA.Soil_EstimateE_FromSPT = True Then
                        STRP.SL(i).E = MySPT.SetElasticityAtElevation(L, STRP.SL(i),
                                        HRES.StressPoints(N1).SVeff(i), tempUserCode)
                    End If

                Next i

                ' RQD is only estimated at soil types 4 and 5.
                If HA.Soil_EstimateRQD_FromRecord > 0 Then
                    'estimate RQD from SPT record
                    Dim RQD As Double, ReqMinHeight As Double
                    ' The search window is 2 in unit system 1 and 0.6 in any higher unit system.
                    ReqMinHeight = 2 'two feet if the UnitSystem = 1 then 
                    If DS.ProjectInfo.UnitSystem > 1 Then ReqMinHeight = 0.6 '0.6 meters
                    For i = 0 To n
                        If STRP.SL(i).SoilType = 5 Or STRP.SL(i).SoilType = 4 Then
                            'find zones where minimum clear height is some length
                            RQD = 0
                            L = Grade - STRP.Z(i)



                            ' Mode 1 takes the lowest RQD within the window around depth L, and
                            ' mode 2 takes the value at L; any other mode leaves RQD at 0.
                            Select Case HA.Soil_EstimateRQD_FromRecord
                                Case 1
                                    'minimum Value of RQD over some radius of the stress point
                                    RQD = MySPT.GetLowRQD(L, ReqMinHeight, 2)

                                Case 2
                                    'point value on the borehole record (no averaging)
                                    RQD = MySPT.GetRQDatDepth(L)

                            End Select

                            ' A zero result keeps the RQD the layer already has.
                            If RQD > 0 Then
                                STRP.SL(i).RQD = RQD
                            End If
                        End If
                    Next
                End If



                ' OCR is set only at soil types 0, 2 and 3.
                If HA.Soil_EstimateOCR_FromSPT Then
                    'adjust OCR to match soil layers

                    For i = 0 To n
                        L = Grade - STRP.Z(i)
                        If STRP.SL(i).SoilType = 0 Or STRP.SL(i).SoilType = 2 Or STRP.SL(i).SoilType = 3 Then
                            ' Both the active-stage effective stress and the effective stress of
                            ' the stage passed in (MyN1) go to the OCR estimate.
                            STRP.OCR(i) = MySPT.SetOCRatElevation(L, STRP.SL(i),
                                            HRES.StressPoints(N1).SVeff(i),
                                            STRP.N60(i), HRES.StressPoints(MyN1).SVeff(i), MOD_3D_Project.Project3D.GeneralInfo)

                        End If
                    Next

                End If

            End If

        End Sub


        ''' <summary>
        ''' When the lateral "estimate from SPT or CPT" option is on, every soil layer of the point
        ''' gets lateral parameters from the SPT record in the project unit system; otherwise the
        ''' layers are left unchanged.
        ''' </summary>
        Public Sub AdjustStressPointsLateralAnalysisParameters(ByRef MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MySPT As MOD_SPT.SPT_Record,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint,
                                           ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            If HA.LateralAssume.EstimatePropertiesFromSPTOrCPT = True Then
                Dim n As Int32 = STRP.SL.GetUpperBound(0)
                For i As Int32 = 0 To n
                    MySPT.SetLateralAnalysisParametersAtElevation(STRP.SL(i), MOD_3D_Project.Project3D.GeneralInfo.UnitSystem)

                Next
            End If
        End Sub

        ''' <summary>
        ''' Same as the SPT version, but the lateral parameters come from a DCP record.
        ''' </summary>
        Public Sub AdjustStressPointsLateralAnalysisParametersDCP(ByRef MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
           ByRef MyDCP As MOD_DCP.DCP_Record,
           ByRef STRP As MOD_HelicalPileResults.StressPoint,
           ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            If HA.LateralAssume.EstimatePropertiesFromSPTOrCPT = True Then
                Dim n As Int32 = STRP.SL.GetUpperBound(0)
                For i As Int32 = 0 To n
                    MyDCP.SetLateralAnalysisParametersAtElevation(STRP.SL(i), MOD_3D_Project.Project3D.GeneralInfo.UnitSystem)

                Next
            End If
        End Sub



        ''' <summary>
        ''' Updates friction and cohesion at each stress point from the CPT sample at its depth,
        ''' then applies the soil code's strength reduction factors.
        ''' </summary>
        Public Sub AdjustStressPointsFromCPTlog(ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef EQ_TYPE As Int32,
                                           ByRef HP As MOD_Helical.Helical_Pile, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                           ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim n As Int32 = STRP.fr.GetUpperBound(0)
            Dim N1 As Int32 = MyN1
            Dim i As Int32, Grade As Double 'L indictates depth relative to excavation

            For i = 0 To HP.IsActive.GetUpperBound(0)
                If HP.IsActive(i) = True Then
                    N1 = i
                    Exit For
                End If
            Next

            ' This grade is overwritten at once, so depth is measured from the elevation of layer
            ' 1 of the design section's boring, not from the stage surface.
            Grade = MOD_SVE.Y_SurfaceGeneral(N1, HP.X, DS)
            'the design section considers the surface
            Grade = P3.Borings(DS.BoringIndex).MyLayers(1).EL

            Dim L As Double
            For i = 0 To n

                L = Grade - STRP.Z(i)

                ' Points with no CPT sample at depth L, or whose sample has SBTn below 1, are
                ' skipped and keep all their values.
                Dim myIndex As Integer = MyCPT.FindIndexAtDepth(L)
                If myIndex >= 0 AndAlso MyCPT.Samples(myIndex).SBTn >= 1 Then

                    ' The layer's c and Su are seeded from the point's current cohesion before the
                    ' CPT adjustment, so AdjustSoilAtDepth starts from the point's value.
                    STRP.SL(i).c = 0
                    STRP.SL(i).c = STRP.c(i)

                    STRP.SL(i).Su = STRP.SL(i).c

                    MyCPT.AdjustSoilAtDepth(STRP.SL(i), L, DS.ProjectInfo, False, HA.Soil_EstimateE_FromSPT, HA.Soil_EstimateOCR_FromSPT)


                    ' The friction angle the CPT adjustment set on the layer is copied back to the
                    ' point.
                    STRP.fr(i) = STRP.SL(i).FR

                    If STRP.SL(i).SoilType = 1 Then
                        'fr is zero for saturated cohesive soil
                        STRP.c(i) = STRP.SL(i).Su
                    End If

                    'This checks to see if only the interface is reduced by some amount
                    If tempUserCode.S(0).F_Fr <> 1 And tempUserCode.S(0).F_Fr > 0 Then
                        ' The interface friction is reduced through its tangent, only when F_Fr is
                        ' positive and not 1; for example, 30° with F_Fr = 1.25 gives
                        ' atan(0.5774/1.25) ≈ 24.8°.
                        Dim FrRad As Double = STRP.fr(i)
                        Dim ToDeg As Double = 1
                        FrRad = STRP.fr(i) * PI / 180
                        ToDeg = 180 / PI
                        STRP.fr(i) = Atan(Tan(FrRad) / tempUserCode.S(0).F_Fr) * ToDeg
                        STRP.SL(i).FR = STRP.fr(i)
                    End If

                    ' For type 1 soil in an undrained stage, friction is dropped and cohesion
                    ' takes the undrained strength.
                    If STRP.SL(i).SoilType = 1 Then
                        If DS.Stages(N1).UndrainedAnalysis > 0 Then
                            STRP.fr(i) = 0
                            STRP.c(i) = STRP.SL(i).Su
                        End If

                        ' Cohesion is divided by the factor; for example, Su = 50 with F_Su = 1.5
                        ' gives 33.3.
                        If tempUserCode.S(0).F_Su <> 1 Then
                            STRP.c(i) *= 1 / tempUserCode.S(0).F_Su
                        End If

                    Else
                        ' All soil types other than 1 use the cohesion factor F_C instead.
                        If tempUserCode.S(0).F_C <> 1 Then
                            STRP.c(i) *= 1 / tempUserCode.S(0).F_C
                        End If

                    End If


                End If

            Next i

        End Sub

        ''' <summary>
        ''' Selects the shaft-friction routine by method number 1 to 7; any other number leaves
        ''' tf_shaft unchanged. Only method 7 uses the plug, inner-skin and service flags.
        ''' </summary>
        Public Sub AdjustStressPointDesignShearFromCPTlog(ByRef MyMethodSide As Integer, ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MyCPT As MOD_ImportCPT.CPTlog,
                                           ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef PercentP As Double,
                                           ByRef HP As MOD_Helical.Helical_Pile,
                                           ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                           ByRef HRES As MOD_HelicalPileResults.HelicalPileResults, ByRef IsPlugged As Boolean, Optional ByVal IsInnerSkinFriction As Boolean = False, Optional ByVal IsServiceValue As Boolean = False)

            Select Case MyMethodSide
                Case 1
                    AdjustStressDesignShearCPT_LPCmethod(MyN1, DS, MyCPT, tempUserCode, STRP)
                Case 2
                    AdjustStressDesignShearCPT_FHWA_GEC8method(MyN1, DS, MyCPT, tempUserCode, STRP, PercentP)
                Case 3
                    AdjustStressDesignShearCPT_EC7(MyN1, DS, MyCPT, tempUserCode, STRP, PercentP, HP)
                Case 4
                    AdjustStressDesignShearCPT_LCPC_method(MyN1, DS, MyCPT, tempUserCode, STRP, HP)
                Case 5
                    AdjustStressDesignShearCPT_ElsamiFellenius_method(MyN1, DS, MyCPT, tempUserCode, STRP, HA)
                Case 6
                    AdjustStressDesignShearCPT_DUCTILE_DRIVEN_TRM(MyN1, DS, MyCPT, tempUserCode, STRP, HA)
                Case 7
                    AdjustStressDesignShearCPT_GermanMethod(MyN1, DS, MyCPT, tempUserCode, STRP, HP.PileInstallMethod, IsPlugged, IsInnerSkinFriction, IsServiceValue)
            End Select


        End Sub
        ''' <summary>
        ''' For each point with qC of 0 or more, unit shaft friction comes from the section's
        ''' concrete type, qC and the soil layer.
        ''' </summary>
        Public Sub AdjustStressDesignShearCPT_LPCmethod(ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint)

            Dim Piler As New CPT_LPC_method
            Dim n As Int32 = STRP.SL.GetUpperBound(0)
            Dim MD As Int32

            For i As Int32 = 0 To n

                If STRP.SL(i).qC >= 0 Then
                    ' The point's non-helical section must convert to a ConcreteSection, otherwise
                    ' CType throws.
                    MD = CType(MOD_3D_Project.NonHelicalSections(STRP.NHsectionID(i)).getConcreteSection, MOD_ConcreteSections.ConcreteSection).Type
                    STRP.tf_shaft(i) = Piler.Return_fs(MD, STRP.SL(i).qC, STRP.SL(i), DS.ProjectInfo)

                End If
            Next i

        End Sub
        ''' <summary>
        ''' Shaft friction here depends only on qC, soil type and PercentP.
        ''' </summary>
        Public Sub AdjustStressDesignShearCPT_FHWA_GEC8method(ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef PercentP As Double)

            Dim Piler As New CPT_FHWA_GE8
            Dim n As Int32 = STRP.SL.GetUpperBound(0)
            Dim MD As Int32
            For i As Int32 = 0 To n

                If STRP.SL(i).qC >= 0 Then

                    MD = CType(MOD_3D_Project.NonHelicalSections(STRP.NHsectionID(i)).getConcreteSection, MOD_ConcreteSections.ConcreteSection).Type
                    STRP.tf_shaft(i) = Piler.Return_fsBase_FHWA(STRP.SL(i).qC, STRP.SL(i).SoilType, DS.ProjectInfo, PercentP)


                End If
            Next i

        End Sub
        ''' <summary>
        ''' Shaft friction comes from soil type, the pile install method and qC.
        ''' </summary>
        Public Sub AdjustStressDesignShearCPT_EC7(ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef PercentP As Double, ByRef HP As MOD_Helical.Helical_Pile)

            Dim Piler As New CPT_EC7_Method
            Dim n As Int32 = STRP.SL.GetUpperBound(0)
            For i As Int32 = 0 To n

                If STRP.SL(i).qC >= 0 Then

                    STRP.tf_shaft(i) = Piler.Return_Sidefs(STRP.SL(i).SoilType, HP.PileInstallMethod, STRP.SL(i).qC, DS.ProjectInfo)


                End If
            Next i

        End Sub
        ''' <summary>
        ''' Shaft friction comes from the install method, the plug state, the larger of the shaft
        ''' and fin diameters, qC and soil type.
        ''' </summary>
        Public Sub AdjustStressDesignShearCPT_LCPC_method(ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef HP As MOD_Helical.Helical_Pile)

            Dim Piler As New CPT_LCPC_Method_1982
            Dim n As Int32 = STRP.SL.GetUpperBound(0)
            For i As Int32 = 0 To n

                If STRP.SL(i).qC >= 0 Then

                    Dim mySection As MOD_ConcreteSections.ConcreteSection = CType(MOD_3D_Project.NonHelicalSections(STRP.NHsectionID(i)).getConcreteSection, MOD_ConcreteSections.ConcreteSection)
                    ' The plug state stays 0 unless the section has an external casing or is a
                    ' steel section without concrete, in which case it is 2.
                    Dim plugged As Int32 = 0  'unplugged
                    If mySection.HasExternalCasing Then
                        plugged = 2
                    End If
                    If mySection.Type = WALL_Sec.STEELSection AndAlso Not mySection.SteelSecHasConc Then
                        plugged = 2
                    End If
                    STRP.tf_shaft(i) = Piler.Return_fs(HP.PileInstallMethod, plugged, Math.Max(STRP.D_Shaft(i), STRP.D_FINS(i)), STRP.SL(i).qC, STRP.SL(i).SoilType, DS.ProjectInfo)

                End If
            Next i

        End Sub
        ''' <summary>
        ''' Uses the diameter of the first point's section for every point, along with sleeve
        ''' friction qS, qC and the depth below the surface.
        ''' </summary>
        Public Sub AdjustStressDesignShearCPT_ElsamiFellenius_method(ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)

            Dim Piler As New CPT_Elsami_Fellenious_Method, D As Double = MOD_3D_Project.NonHelicalSections(STRP.NHsectionID(0)).getD()
            Dim n As Int32 = STRP.SVeff.GetUpperBound(0), L As Double

            For i As Int32 = 1 To n
                If STRP.SVeff(i) > 0 Then
                    Dim iX As Int32 = i
                    iX -= 1
                    Exit For
                End If
            Next i

            ' The diameter is scaled by the project's ConvDX before it is passed on.
            D *= DS.ProjectInfo.ConvDX


            n = STRP.SL.GetUpperBound(0)
            For i As Int32 = 0 To n

                If STRP.SL(i).qC >= 0 Then



                    ' Depth is taken at each point's own X on stage MyN1's surface; points above
                    ' the surface (L < 0) keep their earlier tf_shaft.
                    L = MOD_SVE.Y_SurfaceGeneral(MyN1, STRP.X(i), DS) - STRP.Z(i)
                    If L >= 0 Then
                        STRP.tf_shaft(i) = Piler.Returnfs(STRP.SL(i).qS, STRP.SL(i).qC, DS.ProjectInfo, HA.CPT_fs_PercentToUpper, L, D)


                    End If


                End If
            Next i
        End Sub
        ''' <summary>
        ''' Shaft friction comes from soil type, qC, depth below the surface and the layer's
        ''' effective stress; points above the surface are skipped.
        ''' </summary>
        Public Sub AdjustStressDesignShearCPT_DUCTILE_DRIVEN_TRM(ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)

            Dim Piler As New CPT_DIP_TRM_Piles, D As Double = MOD_3D_Project.NonHelicalSections(STRP.NHsectionID(0)).getD()
            Dim n As Int32 = STRP.SVeff.GetUpperBound(0), L As Double

            For i As Int32 = 1 To n
                If STRP.SVeff(i) > 0 Then
                    Dim iX As Int32 = i
                    iX -= 1
                    Exit For
                End If
            Next i

            D *= DS.ProjectInfo.ConvDX


            n = STRP.SL.GetUpperBound(0)

            For i As Int32 = 0 To n

                If STRP.SL(i).qC >= 0 Then
                    L = MOD_SVE.Y_SurfaceGeneral(MyN1, STRP.X(i), DS) - STRP.Z(i)


                    If L >= 0 Then
                        STRP.tf_shaft(i) = Piler.Returnfs(STRP.SL(i).SoilType, STRP.SL(i).qC, DS.ProjectInfo, HA.CPT_fs_PercentToUpper, L, STRP.SL(i).SVeff)


                    End If


                End If
            Next i
        End Sub
        ''' <summary>
        ''' Chooses drained or undrained behaviour for each point, then uses the stage MyN1
        ''' percent-to-upper setting rather than one passed in.
        ''' </summary>
        Public Sub AdjustStressDesignShearCPT_GermanMethod(ByVal MyN1 As Int32, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                           ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef MyPileInstallMethod As Int32, ByRef IsPlugged As Boolean, Optional ByVal IsInnerPlug As Boolean = False, Optional ByVal IsServiceValue As Boolean = False)


            Dim n As Int32 = STRP.SL.GetUpperBound(0), L As Double

            For i As Int32 = 0 To n

                If STRP.SL(i).qC >= 0 Then
                    Dim MD As Int32 = CType(MOD_3D_Project.NonHelicalSections(STRP.NHsectionID(i)).getConcreteSection, MOD_ConcreteSections.ConcreteSection).Type
                    Dim Su As Double = STRP.SL(i).Su

                    L = MOD_SVE.Y_SurfaceGeneral(MyN1, STRP.X(i), DS) - STRP.Z(i)

                    ' When a CPT sample exists at depth L, its MeanSu replaces the layer Su, and
                    ' undrained behaviour is used only if that value is positive, whatever the
                    ' layer's soil type.
                    Dim LPT_Index As Int32 = MyCPT.FindIndexAtDepth(L)

                    Dim UC As Boolean = False
                    If LPT_Index >= 0 Then
                        Su = MyCPT.Samples(LPT_Index).MeanSu

                        If Su > 0 Then
                            UC = True
                        End If
                    Else
                        ' Without a sample, soil type 1 is treated as undrained and the layer's
                        ' own Su is kept.
                        If STRP.SL(i).SoilType = 1 Then

                            UC = True
                        End If
                    End If

                    STRP.tf_shaft(i) = CPT_GermanCode.Return_fs(MyPileInstallMethod, STRP.SL(i).qC, UC, DS.ProjectInfo, DS.Stages(MyN1).HelicalSettings.CPT_fs_PercentToUpper, IsPlugged, IsInnerPlug, Su, IsServiceValue)

                End If
            Next i

        End Sub


        ''' <summary>
        ''' Works out the steel and coating thickness losses over the design time for pile index MyN
        ''' and stores them in RES.
        ''' </summary>
        Public Sub CalculateCorrosionThickness(ByRef MyN As Int32, ByRef H As MOD_Helical.Helical_Anchor, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings,
                                               ByRef SP As MOD_Helical.Helical_Pile, ByRef RES As MOD_HelicalPileResults.HelicalPileResults)


            ' Galvanizing thickness is converted to the working unit: divided by 1000 in unit
            ' system 1, and otherwise scaled by 0.1 times a ratio of UnitConvert Dx values.
            Dim Tgalvanize As Double = SP.Tgalvanize
            ' Both losses stay 0 unless a branch below sets them.
            Dim Tprotect As Double, Tsteel As Double
            If MOD_3D_Project.GeneralInfo.UnitSystem = 1 Then
                Tgalvanize *= 1 / 1000
            Else
                Tgalvanize *= (0.1) * ModMain.UnitConvert(1).Dx / ModMain.UnitConvert(MOD_3D_Project.GeneralInfo.UnitSystem - 1).Dx
            End If


            ' Approach 0 uses ICC AC358 rates, 1 uses AASHTO rates and 2 uses AS 2159-2009; any
            ' other value leaves both losses at 0.
            Select Case HA.CorrosionApproach
                Case 0
                    If SP.Tgalvanize > 0 AndAlso SP.ProtectionType = 0 Then
                        ' Coating loss applies only to a galvanized pile with protection type 0.
                        Tprotect = ThicknessLoss_ICC_AC358(SP.ProtectionType, HA.TimeDesign, MOD_3D_Project.Project3D.GeneralInfo)

                        ' When the computed coating loss exceeds twice the coating, it is capped
                        ' there, and steel loss (rate type 1) is counted only for the design time
                        ' left after that loss is reached.
                        If Tprotect > Tgalvanize * 2 Then
                            'check exposed steel

                            Tprotect = Tgalvanize * 2
                            Dim TimeSteel As Double = HA.TimeDesign - TimeFrom_ThicknessLoss_ICC_AC358(SP.ProtectionType, Tgalvanize * 2, MOD_3D_Project.Project3D.GeneralInfo)
                            Tsteel = ThicknessLoss_ICC_AC358(1, TimeSteel, MOD_3D_Project.Project3D.GeneralInfo)

                        End If

                        'factor on 1/2 for annual loss in galvanized surface
                        Tprotect *= 1 / 2
                    End If


                    ' For bare steel, protection type 0 with no coating is charged at rate type 1,
                    ' and types 1 and 2 use their own rates; this replaces any steel loss found
                    ' above.
                    If SP.ProtectionType = 1 Or SP.Tgalvanize = 0 Or SP.ProtectionType = 2 Then 'There is no protection
                        Tsteel = ThicknessLoss_ICC_AC358(If(SP.ProtectionType = 0, 1, SP.ProtectionType), HA.TimeDesign, MOD_3D_Project.Project3D.GeneralInfo)
                    End If
                Case 1
                    If SP.Tgalvanize > 0 AndAlso SP.ProtectionType = 0 Then
                        Tprotect = ThicknessLoss_AASHTO_Galvanizing(HA.TimeDesign, MOD_3D_Project.Project3D.GeneralInfo)

                        ' Steel loss here is only counted once the AASHTO coating loss exceeds
                        ' twice the coating thickness.
                        If Tprotect > Tgalvanize * 2 Then
                            ' The time left after the coating is gone is charged at the bare-steel
                            ' rate, doubled; unlike approach 0, the coating loss is not halved.
                            Dim TimeSteel As Double = HA.TimeDesign - TimeFrom_ThicknessLossGalvanizing_AASHTO(Tgalvanize * 2, MOD_3D_Project.Project3D.GeneralInfo)
                            Tsteel = ThicknessLoss_AASHTO_BareSteel(TimeSteel, MOD_3D_Project.Project3D.GeneralInfo) * 2
                        End If
                    End If


                    If SP.ProtectionType = 1 Or SP.Tgalvanize = 0 Or SP.ProtectionType = 2 Then 'There is no protection
                        Dim Myi As Double = HA.TimeDesign
                        If SP.ProtectionType = 2 Then
                            ' For protection type 2 the design time is reduced by 16, but never
                            ' below zero; for example, 50 becomes 34 and 10 becomes 0.
                            Myi = Math.Max(0, Myi - 16)

                        End If
                        Tsteel = ThicknessLoss_AASHTO_BareSteel(Myi, MOD_3D_Project.Project3D.GeneralInfo) * 2
                    End If
                ' This approach sets only the steel loss, so the coating loss stays 0.
                Case 2
                    'Soil resistivity should be defined to use this approach
                    Tsteel = ThicknessLoss_AS_2159_2009(HA.ExposureClassification, HA.TimeDesign, MOD_3D_Project.Project3D.GeneralInfo)

            End Select

            ' Section type 1 halves the steel loss.
            If H.SectionType = 1 Then
                'open ended pipe pile
                Tsteel /= 2
            End If
            ' The coating loss is converted back with the inverse of the earlier factor, so it is
            ' reported in the same unit as SP.Tgalvanize; the steel loss is not converted.
            If MOD_3D_Project.GeneralInfo.UnitSystem = 1 Then
                Tprotect *= 1000
            Else
                Tprotect *= (10) * ModMain.UnitConvert(MOD_3D_Project.GeneralInfo.UnitSystem - 1).Dx / ModMain.UnitConvert(1).Dx
            End If

            ' The results go into RES at index MyN, so the arrays must already hold that index.
            RES.TlossSteel(MyN) = Tsteel
            RES.TlossProtect(MyN) = Tprotect

        End Sub


    End Class
End Module
