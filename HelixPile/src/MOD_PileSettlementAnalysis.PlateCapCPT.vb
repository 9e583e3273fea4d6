' Computes the ultimate compression and tension capacity of one plate for stage MyN from a CPT
' log. The plate's depth below the surface sets a window of CPT samples around it. The chosen tip
' method turns each sample's cone resistance into a unit capacity, which is reduced to one value
' and multiplied by the plate area P.Ah. The compression window runs from above the plate to below
' it, while the tension window runs from the plate upwards. Either result falls back to
' QcompInitial or QtensInitial when the log cannot cover its window. Results go to P.CAPGEOULT,
' P.CAPGEOULT_TENS and the XML report, and the plate's soil modulus, shear modulus and OCR may be
' updated from CPT-derived averages.
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' it calculates the First Unit for Capacity
        ''' </summary>
        Public Function CalculatePlateCapGEO_ULT_CPT(ByRef P As HelicPlateResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS1 As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef SP As Helical_Pile, ByRef CPTrec As CPTlog, ByRef Q1T As Double, ByRef MyXL As MyXML_Result, ByRef MyDES As String, ByRef QcompInitial As Double, ByRef QtensInitial As Double, ByRef EsoilCinitial As Double, ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef P3 As Project3D_Deep) As Double

            Dim i As Integer
            ' uData carries the compression capacity and is the returned value; it starts at zero,
            ' so a method branch that finds no usable samples leaves a zero capacity.
            Dim uData As Double
            Dim E_soilT As Double
            Dim gamma_soilT As Double
            Dim fsEslamiFellenius As Double
            Dim Rec_numTension As Integer

            ' Q1T hands the tension capacity back through its ByRef argument and is cleared before
            ' any branch sets it.
            Q1T = 0.0
            Dim MySoil As New Soil(False)

            ' Cohesion is divided by 1000 unless the project's unit system is 2 or above, in which
            ' case the general factor ConvC is used instead.
            Dim cCoeff As Double = 1000
            If DS1.ProjectInfo.UnitSystem >= 2 Then
                cCoeff = GeneralInfo.ConvC
                Dim cLength As Double = GeneralInfo.ConvDx
            End If
            ' The method branches later read soil type and friction angle through P.MySL(MyN),
            ' which is filled from this lookup.
            MySoil = SoilAt_XYZ(MyN, P.X, P.Z, DS1, MyB, MySoils, tempUserCode, False, UseCustomLineMode, False, False, P3)

            Dim CohesionSoilOne As Double = MySoil.c / cCoeff
            Dim FriAngle_SoilOne As Double = MySoil.FR * Math.PI / 180
            ' An exception while storing the soil on the plate is discarded, and the calculation
            ' goes on with the soil held in MySoil.
            Try
                P.MySL(MyN) = MySoil
            Catch ex As Exception
            End Try
            Dim gamma_water As Double

            water_UatXYZ(MyN, DS1, P.X, P.Z, 0, DS1.ProjectInfo)

            Dim Yw_EL As Integer
            water_EL(MyN, P.X, DS1, Yw_EL)

            ' DiameterExp and DiameterEmb are window extents above and below the plate, counted in
            ' plate diameters: 2 by default, and 1.5 on both sides for a helical pile, unless the
            ' tip search method replaces them.
            Dim DiameterEmb As Double = 2
            Dim DiameterExp As Double = 2

            Dim ExpansionPercE As Double


            If HP.IsHelical Then
                DiameterEmb = 1.5
            End If


            Dim DiameterEmb_X = DiameterEmb
            DiameterExp = DiameterEmb

            Dim TempReal_X As Double
            Dim HelpBoolXY_5 As Boolean = False
            Dim HelpBoolXY_6 As Boolean = False
            Dim XX As Double
            Dim XX_2 As Double
            XX = P3.Borings(DS1.BoringIndex).MyLayers(1).EL
            XX_2 = P.Z
            ' The plate's depth below the ground, where the log starts.
            Dim zPlate As Double = Y_SurfaceGeneral(MyN, P.X, DS1) - P.Z

            'Adjust D and DD according to Cp_tipSearchMethod
            Dim DSearchBelowPile As Double
            Dim DSearchAbovePile As Double
            ' Case 0 keeps the default extents, case 1 takes them straight from the analysis
            ' settings, and case 2 converts depths from the Eslami-Fellenius helper into diameter
            ' counts.
            Select Case HA.CPT_TipSearchMethod
                Case 0  'Ignore Method

                Case 1  'Constant Meters
                    DiameterExp = HA.CPT_SearchD_aboveTip
                    DiameterEmb = HA.CPT_SearchD_belowTip

                Case 2  'Slope-Dependent Method
                    Dim zzJ As Double
                    Dim zzI As Double
                    zzJ = zPlate
                    zzI = zzJ
                    Dim Tip_zA As Double
                    Dim Tip_zB As Double
                    GetCPT_EslamiFellenius_DepthAboveAndBelowTip(CPTrec, P, DS1.ProjectInfo, zzI, Tip_zA, Tip_zB, HP)
                    ' Example: plate depth 6, converted diameter 0.3 and helper depths 5.4 and 6.6
                    ' give DiameterExp = (6 - 5.4) / 0.3 = 2 and DiameterEmb = (6.6 - 6) / 0.3 =
                    ' 2; taking the minimum with the plate depth keeps DiameterExp from going
                    ' negative.
                    DiameterExp = (zzJ - Math.Min(Tip_zA, zzI)) / (P.D * DS1.ProjectInfo.ConvDX)
                    DiameterEmb = (Tip_zB - zzJ) / (P.D * DS1.ProjectInfo.ConvDX)
            End Select


            ' The window top is the plate depth less DiameterExp diameters, floored at 0.05 so it
            ' never reaches the surface; zTipBelowSurface_2 is the length of DiameterEmb diameters
            ' below the plate.
            Dim zTipBelowSurface As Double
            Dim zTipBelowSurface_2 As Double

            Dim Pc_soil As Double
            Dim gamma_soil As Double
            Dim Ws_Ratio As Double
            Dim K As Double
            Dim delta_soil As Double

            'Check New EZ added
            zTipBelowSurface = Math.Max(zPlate - P.D * DS1.ProjectInfo.ConvDX * DiameterExp, 0.05)
            zTipBelowSurface_2 = P.D * DS1.ProjectInfo.ConvDX * DiameterEmb
            Dim z_tip As Double
            Dim zL2 As Double

            ' Only the bottom is scaled by |sin| of the pile angle, so a pile at 90 degrees gets
            ' the full length and one at 0 degrees ends at the plate depth. Example: depth 6,
            ' diameter 0.3, DiameterEmb 1.5, angle 90 gives 6 + 0.45 = 6.45.
            z_tip = zPlate + zTipBelowSurface_2 * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180))
            Dim cptsample_top As Integer
            Dim cptsample_bot As Integer

            cptsample_top = CPTrec.FindIndexAtDepth(zTipBelowSurface)
            cptsample_bot = CPTrec.FindIndexAtDepth(z_tip)
            ' A negative index is treated as a depth the log does not reach, and an SBTn of zero
            ' or less as an unclassified sample; either at an end of the window sends compression
            ' to QcompInitial.
            If cptsample_bot >= 0 And cptsample_top >= 0 AndAlso (CPTrec.Samples(cptsample_top).SBTn > 0 And CPTrec.Samples(cptsample_bot).SBTn > 0) Then
                HelpBoolXY_5 = True
            End If

            If HelpBoolXY_5 Then
                ' Sizing by bot - top gives bot - top + 1 elements in VB, one for each sample the
                ' loops visit.
                Dim Rec_num As Integer = cptsample_bot - cptsample_top
                Dim QultPile_S(Rec_num) As Double
                Dim QultPilePERC_S(Rec_num) As Double
                Dim MeanEs_soil_S(Rec_num) As Double
                Dim MeanOCR_soil_S(Rec_num) As Double
                ' Methods 0, 1, 2 and 4 convert each sample in the window. Methods 3, 6 and 7
                ' search a bulb below the plate for the lowest capacity. Method 5 uses the
                ' geometric mean of qt over its own window. Any other setting leaves uData at
                ' zero.
                Select Case HA.CPT_TipMethod


                    Case 0, 1 'LPC METHOD
                        Dim CPTLPC As New CPT_LPC_method


                        Dim Counter_i As Integer = -1
                        Dim SBTn_T As Integer
                        For i = cptsample_top To cptsample_bot
                            Counter_i += 1
                            ' Each sample's SBTn zone is mapped to a general soil type before its
                            ' qt is converted to a unit capacity.
                            SBTn_T = CPTrec.Samples(i).ReturnGeneralSoilType(CPTrec.Samples(i).SBTn)
                            QultPile_S(Counter_i) = CPTLPC.Return_qUlt(CPTrec.Samples(i).MyData.qt, SBTn_T, DS1.ProjectInfo)
                            If HA.Soil_EstimateE_FromSPT Then
                                MeanEs_soil_S(Counter_i) = CPTrec.Samples(i).MeanEs
                            End If
                            If HA.Soil_EstimateOCR_FromSPT Then
                                MeanOCR_soil_S(Counter_i) = CPTrec.Samples(i).MeanOCR
                            End If
                        Next


                        ' The same reduction is used for methods 2 and 4: take the arithmetic
                        ' mean, or the geometric mean when selected, place it between the window
                        ' minimum and maximum using CPT_fs_PercentToUpper, then multiply by the
                        ' plate area.
                        Dim Q_min_Tip As Double = Array_FindMin(QultPile_S)
                        Dim Q_max_Tip As Double = Array_FindMax(QultPile_S)
                        uData = Array_FindAverage(QultPile_S)
                        If HA.CPT_TipUseGeometricAverage Then
                            uData = Array_FindGeometricAverage(QultPile_S)
                        End If
                        uData = ReturnValBetweenLowAveHigh(Q_min_Tip, uData, Q_max_Tip, HA.CPT_fs_PercentToUpper)
                        uData = uData * P.Ah

                    Case 2 'FHWA GEC8
                        Dim CPTFHWA As New CPT_FHWA_GE8

                        Dim Counter_i As Integer = -1
                        Dim SBTn_T As Integer
                        For i = cptsample_top To cptsample_bot
                            Counter_i += 1
                            SBTn_T = CPTrec.Samples(i).ReturnGeneralSoilType(CPTrec.Samples(i).SBTn)
                            ' The FHWA conversion takes the install method and the percent setting
                            ' for each sample, but no soil type.
                            QultPile_S(Counter_i) = CPTFHWA.Return_qUlt(HP.PileInstallMethod, CPTrec.Samples(i).MyData.qt, DS1.ProjectInfo, HA.CPT_fs_PercentToUpper)
                            If HA.Soil_EstimateE_FromSPT Then
                                MeanEs_soil_S(Counter_i) = CPTrec.Samples(i).MeanEs
                            End If
                            If HA.Soil_EstimateOCR_FromSPT Then
                                MeanOCR_soil_S(Counter_i) = CPTrec.Samples(i).MeanOCR
                            End If
                        Next
                        Dim Q_min_Tip As Double = Array_FindMin(QultPile_S)
                        Dim Q_max_Tip As Double = Array_FindMax(QultPile_S)
                        uData = Array_FindAverage(QultPile_S)
                        If HA.CPT_TipUseGeometricAverage Then
                            uData = Array_FindGeometricAverage(QultPile_S)
                        End If
                        uData = ReturnValBetweenLowAveHigh(Q_min_Tip, uData, Q_max_Tip, HA.CPT_fs_PercentToUpper)
                        uData = uData * P.Ah
                    Case 3 ' EC7
                        '**************
                        Dim CPTEC7 As New CPT_EC7_Method

                        ' B1 is the plate diameter and B2 the diameter of the first non-helical
                        ' section, both converted with ConvDX; the belled height counts only for a
                        ' non-helical pile with a belled caisson.
                        Dim B1 As Double = P.D * DS1.ProjectInfo.ConvDX
                        Dim B2 As Double = CDbl(NonHelicalSections(HP.Li(0).NonHelicalIndex).getD)
                        B2 = B2 * DS1.ProjectInfo.ConvDX

                        Dim Lbelled As Double = 0
                        If SP.UseBelledCaisson Then
                            Lbelled = SP.BelledHeight
                        End If
                        If HP.IsHelical Then
                            Lbelled = 0
                        End If

                        Dim zAboveG As Double
                        zAboveG = Y_SurfaceGeneral(MyN, P.X, DS1) - P.Z
                        Dim FirstE As Integer = CPTrec.FindIndexAtDepth(zAboveG)
                        Dim Recn As Integer
                        Dim Angle As Double
                        Dim Bulb() As Double
                        Recn = -1


                        ' Angle holds (Lfix + Lfree) divided by the plate diameter, a length ratio
                        ' handed to the method.
                        Angle = (HP.Lfix + HP.Lfree) / B1
                        ' The bulb search runs only when the plate depth maps to a sample index
                        ' above 0; otherwise uData stays zero for this method.
                        If FirstE > 0 Then
                            Dim zBelowT As Double
                            ' zBelowT lies 8 plate diameters above the plate, scaled by |sin| of
                            ' the angle and floored at the surface. The average qt over that
                            ' stretch is written into uData, which serves as a method input until
                            ' it is replaced at the end.
                            zBelowT = Math.Max(0, zAboveG - 8 * B1 * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180)))
                            Dim cptsample_topII As Integer = CPTrec.FindIndexAtDepth(zBelowT)
                            CPTrec.Findaverage_qt(zBelowT, zAboveG, uData)
                            Dim yy As Double = 0.7
                            Dim zBelowG As Double
                            Dim OK As Boolean
                            Dim OK1 As Boolean
                            ' Trial depths run from 0.7 to 4 plate diameters below the plate in
                            ' steps of 0.1; with B1 = 0.3 and a vertical pile that is 0.21 to 1.2
                            ' below. A capacity is added only when both the lowest and the average
                            ' qt between the plate and that depth are found.
                            Do
                                zBelowG = Math.Max(0, zAboveG + yy * B1 * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180)))

                                If CPTrec.FindIndexAtDepth(zBelowG) >= 0 And cptsample_topII >= 0 Then
                                    OK = CPTrec.Findlow_qt(zAboveG, zBelowG, Pc_soil)
                                    OK1 = CPTrec.Findaverage_qt(zAboveG, zBelowG, gamma_soil)

                                    If OK = True And OK1 = True Then
                                        Recn += 1
                                        ' ReDim Preserve grows Bulb by one entry for each accepted
                                        ' depth and keeps the earlier results.
                                        ReDim Preserve Bulb(0 To Recn)
                                        Bulb(Recn) = CPTEC7.Return_qUlt(HP.PileInstallMethod, P.MySL(MyN).SoilType, Pc_soil, gamma_soil, uData, DS1.ProjectInfo, P.MySL(MyN).FR * Math.PI / 180, Angle, Lbelled, B2, B1)
                                    End If
                                End If
                                yy += 0.1
                            Loop While yy <= 4

                            ' Es and OCR are refilled over the compression window found earlier,
                            ' not over the bulb, so the arrays sized from that window fit exactly.
                            If HA.Soil_EstimateE_FromSPT Then
                                Recn = -1
                                For i = cptsample_top To cptsample_bot
                                    Recn = Recn + 1
                                    MeanEs_soil_S(Recn) = CPTrec.Samples(i).MeanEs

                                Next
                                E_soilT = Array_FindAverage(MeanEs_soil_S)

                            End If
                            If HA.Soil_EstimateOCR_FromSPT Then
                                Recn = -1
                                For i = cptsample_top To cptsample_bot
                                    Recn = Recn + 1
                                    MeanOCR_soil_S(Recn) = CPTrec.Samples(i).MeanOCR

                                Next
                            End If
                            ' The governing value is the smallest capacity over all trial depths,
                            ' times the plate area.
                            uData = Array_FindMin(Bulb) * P.Ah
                        Else
                        End If
                        '*******************
                    Case 4 'LCPC 1983


                        Dim CPTLPC As New CPT_LCPC_Method_1982

                        Dim Counter_i As Integer = -1
                        Dim SBTn_T As Integer
                        For i = cptsample_top To cptsample_bot
                            Counter_i += 1
                            SBTn_T = CPTrec.Samples(i).ReturnGeneralSoilType(CPTrec.Samples(i).SBTn)
                            QultPile_S(Counter_i) = CPTLPC.Return_Qult(HP.PileInstallMethod, CPTrec.Samples(i).MyData.qt, SBTn_T, DS1.ProjectInfo)
                            If HA.Soil_EstimateE_FromSPT Then
                                MeanEs_soil_S(Counter_i) = CPTrec.Samples(i).MeanEs
                            End If
                            If HA.Soil_EstimateOCR_FromSPT Then
                                MeanOCR_soil_S(Counter_i) = CPTrec.Samples(i).MeanOCR
                            End If
                        Next


                        Dim Q_min_Tip As Double = Array_FindMin(QultPile_S)
                        Dim Q_max_Tip As Double = Array_FindMax(QultPile_S)
                        uData = Array_FindAverage(QultPile_S)
                        If HA.CPT_TipUseGeometricAverage Then
                            uData = Array_FindGeometricAverage(QultPile_S)
                        End If
                        uData = ReturnValBetweenLowAveHigh(Q_min_Tip, uData, Q_max_Tip, HA.CPT_fs_PercentToUpper)

                        uData = uData * P.Ah
                    Case 5 ' CPT_Elsami_Fellenious
                        Dim CPTEF As New CPT_Elsami_Fellenious_Method
                        Dim zAboveG As Double
                        zAboveG = Y_SurfaceGeneral(MyN, P.X, DS1) - P.Z
                        ' Eslami-Fellenius builds its own window: the indices below are taken at
                        ' zTipBelowSurface and z_tip as they stand after this helper call.
                        GetCPT_EslamiFellenius_DepthAboveAndBelowTip(CPTrec, P, DS1.ProjectInfo, zAboveG, zTipBelowSurface, z_tip, HP)
                        Dim cptsample_topII As Integer = CPTrec.FindIndexAtDepth(zTipBelowSurface)
                        Dim cptsample_botII As Integer = CPTrec.FindIndexAtDepth(z_tip)
                        ' If either end of this window is off the log, uData stays zero.
                        If cptsample_topII >= 0 And cptsample_botII >= 0 Then
                            Dim Rec_num_II As Integer = cptsample_botII - cptsample_topII
                            Dim qcdb(Rec_num_II) As Double
                            Dim fsdb(Rec_num_II) As Double
                            ' The Es and OCR arrays are resized to this window, so the averages
                            ' taken after the Select use its samples.
                            ReDim MeanEs_soil_S(Rec_num_II)
                            ReDim MeanOCR_soil_S(Rec_num_II)
                            Dim Counter_i As Integer = -1
                            For i = cptsample_topII To cptsample_botII
                                Counter_i += 1
                                qcdb(Counter_i) = CPTrec.Samples(i).MyData.qt
                                fsdb(Counter_i) = CPTrec.Samples(i).MyData.fs
                                If HA.Soil_EstimateE_FromSPT Then
                                    MeanEs_soil_S(Counter_i) = CPTrec.Samples(i).MeanEs
                                End If
                                If HA.Soil_EstimateOCR_FromSPT Then
                                    MeanOCR_soil_S(Counter_i) = CPTrec.Samples(i).MeanOCR
                                End If
                            Next
                            Dim Qcpeak As Double
                            ' The geometric mean of qt over the window is passed as the peak
                            ' value, together with the side-friction setting and the unconverted
                            ' plate diameter P.D.
                            Qcpeak = Array_FindGeometricAverage(qcdb)

                            uData = CPTEF.Return_Qult(Qcpeak, HA.CPT_fsSideMethod, P.D, DS1.ProjectInfo)
                            uData = uData * P.Ah
                        Else
                        End If

                    Case 6 ' Ductile Iron Piles TRM method

                        Dim CPTDIP As New CPT_DIP_TRM_Piles

                        Dim B1 As Double = P.D * DS1.ProjectInfo.ConvDX
                        Dim B2 As Double = CDbl(NonHelicalSections(HP.Li(0).NonHelicalIndex).getD)
                        Dim cCoeff1 As Double = DS1.ProjectInfo.ConvDX
                        Dim Lbelled As Double = 0
                        If SP.UseBelledCaisson Then
                            Lbelled = SP.BelledHeight
                        End If
                        If HP.IsHelical Then
                            Lbelled = 0
                        End If

                        Dim zAboveG As Double
                        zAboveG = Y_SurfaceGeneral(MyN, P.X, DS1) - P.Z
                        Dim FirstE As Integer = CPTrec.FindIndexAtDepth(zAboveG)
                        Dim Recn As Integer
                        Dim Angle As Double
                        Dim Bulb() As Double
                        Recn = -1

                        Angle = (HP.Lfix + HP.Lfree) / B1
                        If FirstE > 0 Then
                            Dim zBelowT As Double
                            zBelowT = Math.Max(0, zAboveG - 8 * B1 * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180)))
                            Dim cptsample_topII As Integer = CPTrec.FindIndexAtDepth(zBelowT)
                            ' This uses the same bulb search as EC7, but the average qt above the
                            ' plate lands in fsEslamiFellenius rather than uData.
                            CPTrec.Findaverage_qt(zBelowT, zAboveG, fsEslamiFellenius)
                            Dim yy As Double = 0.7
                            Dim zBelowG As Double
                            Dim OK As Boolean
                            Dim OK1 As Boolean
                            Do
                                zBelowG = Math.Max(0, zAboveG + yy * B1 * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180)))

                                If CPTrec.FindIndexAtDepth(zBelowG) >= 0 And cptsample_topII >= 0 Then
                                    OK = CPTrec.Findlow_qt(zAboveG, zBelowG, Pc_soil)
                                    OK1 = CPTrec.Findaverage_qt(zAboveG, zBelowG, gamma_soil)

                                    If OK = True And OK1 = True Then
                                        Recn += 1
                                        ReDim Preserve Bulb(0 To Recn)
                                        ' Each trial passes only the lowest qt, with the soil
                                        ' type, percent setting, plate depth and the stage value
                                        ' P.V_SVE(MyN).
                                        Bulb(Recn) = CPTDIP.Return_qUlt(P.MySL(MyN).SoilType, Pc_soil, DS1.ProjectInfo, HA.CPT_fs_PercentToUpper, zAboveG, P.V_SVE(MyN))
                                    End If
                                End If
                                yy += 0.1
                            Loop While yy <= 4

                            If HA.Soil_EstimateE_FromSPT Then
                                Recn = -1
                                For i = cptsample_top To cptsample_bot
                                    Recn = Recn + 1
                                    MeanEs_soil_S(Recn) = CPTrec.Samples(i).MeanEs

                                Next
                                E_soilT = Array_FindAverage(MeanEs_soil_S)

                            End If
                            If HA.Soil_EstimateOCR_FromSPT Then
                                Recn = -1
                                For i = cptsample_top To cptsample_bot
                                    Recn = Recn + 1
                                    MeanOCR_soil_S(Recn) = CPTrec.Samples(i).MeanOCR

                                Next
                            End If
                            uData = Array_FindMin(Bulb) * P.Ah
                        Else
                        End If


                    Case 7 'FHWA GEC8 modified By German's code 2010 (DIN 1054 2010)
                        'New calculation for CAPACITY GEO IN COMPRESSION
                        Dim B1 As Double = P.D * DS1.ProjectInfo.ConvDX
                        Dim B2 As Double = CDbl(NonHelicalSections(HP.Li(0).NonHelicalIndex).getD)
                        B2 = B2 * DS1.ProjectInfo.ConvDX
                        Dim Lbelled As Double = 0
                        If SP.UseBelledCaisson Then
                            Lbelled = SP.BelledHeight
                        End If
                        If HP.IsHelical Then
                            Lbelled = 0
                        End If

                        ' if a cpt is used
                        Dim zAboveG As Double
                        zAboveG = Y_SurfaceGeneral(MyN, P.X, DS1) - P.Z
                        Dim FirstE As Integer = CPTrec.FindIndexAtDepth(zAboveG)
                        Dim Recn As Integer
                        Dim Angle As Double
                        Dim Bulb() As Double
                        Recn = -1
                        ' Both sign flags are fixed here and passed unchanged to every trial.
                        Dim fs_Emperical_Negative As Boolean = True
                        Dim fs_Emperical_Positive As Boolean = False


                        Angle = (HP.Lfix + HP.Lfree) / B1
                        If FirstE > 0 Then
                            Dim zBelowT As Double
                            zBelowT = Math.Max(0, zAboveG - 8 * B1 * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180)))
                            Dim cptsample_topII As Integer = CPTrec.FindIndexAtDepth(zBelowT)
                            Dim zT1 As Double

                            ' zT1 receives the average qt over the 8-diameter stretch above the
                            ' plate and is passed to each trial.
                            CPTrec.Findaverage_qt(zBelowT, zAboveG, zT1)
                            ' fs_kPa is the sleeve friction of the sample at the plate. That
                            ' sample's MeanSu is used as the average value, and the empirical flag
                            ' is set only when it is positive.
                            Dim fs_kPa As Double = CPTrec.Samples(FirstE).MyData.fs
                            Dim fs_kPa_Emperical As Boolean = False
                            Dim fs_Average_kPa As Double = 0
                            If FirstE >= 0 Then
                                fs_Average_kPa = CPTrec.Samples(FirstE).MeanSu
                                If fs_Average_kPa > 0 Then
                                    fs_kPa_Emperical = True
                                End If
                            Else
                                If P.MySL(MyN).SoilType = 1 Then
                                    fs_Average_kPa = P.MySL(MyN).Su
                                    fs_kPa_Emperical = True
                                End If
                            End If

                            Dim yy As Double = 0.7
                            Dim zBelowG As Double
                            Dim OK As Boolean
                            Dim OK1 As Boolean
                            Do
                                zBelowG = Math.Max(0, zAboveG + yy * B1 * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180)))

                                If CPTrec.FindIndexAtDepth(zBelowG) >= 0 And cptsample_topII >= 0 Then
                                    OK = CPTrec.Findlow_qt(zAboveG, zBelowG, Pc_soil)
                                    OK1 = CPTrec.Findaverage_qt(zAboveG, zBelowG, gamma_soil)

                                    If OK = True And OK1 = True Then
                                        Recn += 1
                                        ReDim Preserve Bulb(0 To Recn)
                                        Bulb(Recn) = CPT_GermanCode.Return_qUlt(HP.PileInstallMethod, fs_kPa_Emperical, Pc_soil, gamma_soil, zT1, DS1.ProjectInfo, P.MySL(MyN).FR * Math.PI / 180, Angle, Lbelled, B2, B1, fs_Emperical_Negative, fs_Emperical_Positive, HA.CPT_fs_PercentToUpper, fs_kPa, SP.UseBelledCaisson, fs_Average_kPa, False)
                                    End If
                                End If
                                yy += 0.1
                            Loop While yy <= 4


                            If HA.Soil_EstimateE_FromSPT Then
                                Recn = -1
                                For i = cptsample_top To cptsample_bot
                                    Recn = Recn + 1
                                    MeanEs_soil_S(Recn) = CPTrec.Samples(i).MeanEs

                                Next
                                E_soilT = Array_FindAverage(MeanEs_soil_S)

                            End If
                            If HA.Soil_EstimateOCR_FromSPT Then
                                Recn = -1
                                For i = cptsample_top To cptsample_bot
                                    Recn = Recn + 1
                                    MeanOCR_soil_S(Recn) = CPTrec.Samples(i).MeanOCR

                                Next
                            End If
                            uData = Array_FindMin(Bulb) * P.Ah
                        End If

                End Select


                ' These are compression-window averages: E_soilT from the Es values, and the
                ' average OCR written straight onto the plate's soil for stage MyN. For methods 3,
                ' 6 and 7 with no sample at the plate, these arrays are still all zeros here.
                If HA.Soil_EstimateE_FromSPT And Not MeanEs_soil_S Is Nothing Then
                    E_soilT = Array_FindAverage(MeanEs_soil_S)
                End If
                If HA.Soil_EstimateOCR_FromSPT And Not MeanOCR_soil_S Is Nothing Then
                    P.MySL(MyN).OCR = Array_FindAverage(MeanOCR_soil_S)
                End If
            Else
                ' Without usable samples at both ends, the supplied initial compression capacity
                ' is used as is, and E_soilT stays zero.
                uData = QcompInitial
            End If

            ' The tension window ends at the plate and reaches DiameterEmb diameters above it,
            ' scaled by |sin| of the angle and floored at 0.25. Example: depth 6, diameter 0.3,
            ' DiameterEmb 1.5, vertical pile gives 5.55 to 6; a plate at 0.4 would get a top of
            ' 0.25.
            cptsample_bot = CPTrec.FindIndexAtDepth(zPlate)
            z_tip = zPlate - zTipBelowSurface_2 * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180))
            z_tip = Math.Max(z_tip, 0.25)
            cptsample_top = CPTrec.FindIndexAtDepth(z_tip)
            ' The same end-sample test as for compression sends tension to QtensInitial when it
            ' fails.
            If cptsample_bot >= 0 And cptsample_top >= 0 AndAlso (CPTrec.Samples(cptsample_top).SBTn > 0 And CPTrec.Samples(cptsample_bot).SBTn > 0) Then
                HelpBoolXY_6 = True
            End If


            If HelpBoolXY_6 Then
                Dim QultPile_S(Rec_numTension) As Double
                Dim QultPilePERC_S(Rec_numTension) As Double
                Dim Rec_num As Integer = cptsample_bot - cptsample_top
                ' Qend_two holds one unit capacity for each sample in the tension window.
                Dim Qend_two(Rec_num) As Double
                Dim Qend_PERC_two(Rec_num) As Double
                ' This MeanEs_soil_S is a new array local to the tension block; the E_soilT used
                ' below still comes from the compression window.
                Dim MeanEs_soil_S(Rec_num) As Double

                ' Tension uses only the LPC and FHWA conversions and takes a plain arithmetic mean
                ' times the plate area, with no geometric-mean option or min/max placement; every
                ' other method gives zero tension capacity even when samples exist.
                Select Case HA.CPT_TipMethod
                    Case 0, 1 'LPC METHOD
                        Dim CPTLPC As New CPT_LPC_method
                        Dim Counter_i As Integer = -1
                        Dim SBTn_T As Integer

                        For i = cptsample_top To cptsample_bot
                            Counter_i += 1
                            SBTn_T = CPTrec.Samples(i).ReturnGeneralSoilType(CPTrec.Samples(i).SBTn)
                            Qend_two(Counter_i) = CPTLPC.Return_qUlt(CPTrec.Samples(i).MyData.qt, SBTn_T, DS1.ProjectInfo)

                            If HA.Soil_EstimateE_FromSPT Then
                                MeanEs_soil_S(Counter_i) = CPTrec.Samples(i).MeanEs
                            End If
                        Next
                        Q1T = Array_FindAverage(Qend_two) * P.Ah

                    Case 2 'FHWA GEC8
                        Dim CPTFHWA8 As New CPT_FHWA_GE8

                        Dim Counter_i As Integer = -1
                        Dim SBTn_T As Integer

                        For i = cptsample_top To cptsample_bot
                            Counter_i += 1
                            SBTn_T = CPTrec.Samples(i).ReturnGeneralSoilType(CPTrec.Samples(i).SBTn)
                            Qend_two(Counter_i) = CPTFHWA8.Return_qUlt(HP.PileInstallMethod, CPTrec.Samples(i).MyData.qt, DS1.ProjectInfo, HA.CPT_fs_PercentToUpper)

                            If HA.Soil_EstimateE_FromSPT Then
                                MeanEs_soil_S(Counter_i) = CPTrec.Samples(i).MeanEs
                            End If
                        Next
                        Q1T = Array_FindAverage(Qend_two) * P.Ah
                    Case 3
                        Q1T = 0

                    Case Else
                        Q1T = 0

                End Select
            Else

                ' Without usable samples at both ends, the supplied initial tension capacity is
                ' used.
                Q1T = QtensInitial
            End If

            ' Both capacities are reported rounded to three decimals as a unit value q times the
            ' plate area A; the stored values below keep full precision.
            MyXL.Add_TwoParameterMultiply("Q", MyDES & ".ULT.Comp", "q", "comp.ULT", "A", "PL", Math.Round(uData, 3), Project3D.GeneralInfo.UnitS)
            MyXL.Add_TwoParameterMultiply("Q", MyDES & ".ULT.Tension", "q", "tension.ULT", "A", "PL", Math.Round(Q1T, 3), Project3D.GeneralInfo.UnitS)
            ' When E is taken from the CPT, the plate's modulus for stage MyN is replaced. After a
            ' compression fallback E_soilT is still zero, so the modulus and the shear modulus
            ' become zero.
            If HA.Soil_EstimateE_FromSPT Then
                ' The shear modulus held with the initial modulus is scaled by the new modulus.
                gamma_soilT = P.Gsoil(MyN)
                P.Esoil(MyN) = E_soilT
                If EsoilCinitial > 0 Then
                    ' Example: Gsoil 10000, initial E 25000 and new E 30000 give 10000 * 30000 /
                    ' 25000 = 12000.
                    P.Gsoil(MyN) = gamma_soilT * E_soilT / EsoilCinitial
                Else
                    ' Without a positive initial modulus, G follows from G = E / (2(1 + v)) with
                    ' the soil's Poisson ratio; E 30000 and v 0.3 give about 11538.
                    P.Gsoil(MyN) = E_soilT / (2 * (1 + MySoil.v))
                End If


            End If

            ' Both capacities are kept per stage on the plate, and the compression value is also
            ' returned.
            P.CAPGEOULT(MyN) = uData
            P.CAPGEOULT_TENS(MyN) = Q1T
            Return uData
        End Function

    End Class
End Module
