Module MOD_CPT_GermanCodes
    ''' <summary>
    ''' Pile shaft and base resistance from fixed German code tables, keyed on CPT qc in granular
    ''' soil or on su/cu in clay. Public wrappers take and return project units. The _Kpa routines
    ''' work in unit system 2 and turn qc to MPa for the table lookup.
    ''' </summary>
    Public Class CPT_GermanCode
        ''' <summary>
        ''' Returns the Pile Skin Friction for Drilled Bored or Jetted Pile or 
        ''' </summary>
        ''' <param name="PileInstallMethod"></param>
        ''' <param name="IsClay"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Return_fs(ByRef PileInstallMethod As Integer,
                           ByRef qC As Double, ByRef IsClay As Boolean,
                           ByRef MyI As MODprojectInfo.ProjectInformation, ByVal percentile As Double,
                           ByRef IsPlugged As Boolean, ByVal IsInnerSkinFriction As Boolean,
                           ByRef MySU As Double, Optional ByVal IsServiceValue As Boolean = False) As Double
            Dim Qs As Double = 0.0


            ' Clay ignores PileInstallMethod, qC, IsPlugged, IsInnerSkinFriction and
            ' IsServiceValue. Only MySU and percentile reach the result.
            If IsClay Then
                'we are in Clay...  
                'Use cohesive soil approach for both driven and bored pile (same approach)
                Return GetBoredPileSkinFriction_Cohesive(MySU, percentile, MyI)
            Else
                'We are in NON-CLAY
                'get the correct table input here.
                Select Case PileInstallMethod
                    ' Only install method 2 uses the driven-pile tables. Every other code,
                    ' including an unknown one, falls to the bored-pile correlation.
                    Case 2 '"DRIVEN"
                        'return driven pile method.
                        If IsInnerSkinFriction = False Then
                            'outer friction angle
                            If IsPlugged = True Then
                                ' Outer friction reads Table 2 for a plugged pile and Table 4 for
                                ' an open one.
                                Return GetOuterSkinFriction_Table2(qC, IsServiceValue, percentile, MyI)
                            Else
                                Return GetOuterSkinFriction_Table4(qC, IsServiceValue, percentile, MyI)
                            End If
                        Else
                            ' Inner friction always comes from Table 5, whatever IsPlugged is.
                            Return GetInnerSkinFriction_Table5(qC, IsServiceValue, percentile, MyI)
                        End If
                    Case Else
                        ' The bored correlation has only service rows, so IsServiceValue is not
                        ' passed on.
                        Return GetBoredPileSkinFriction_NonCohesive(qC, percentile, MyI)
                End Select
            End If

        End Function
        ''' <summary>
        ''' Returns the ultimate bearing capacity of the pile in TSP or MPa
        ''' </summary>
        ''' <param name="PILEINSTALL"></param>
        ''' <param name="IsClay"></param>
        ''' <param name="qCImean"></param>
        ''' <param name="qCIImean"></param>
        ''' <param name="qCIIImean"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Return_qUlt(ByRef PILEINSTALL As Integer, ByVal IsClay As Boolean,
                                     ByRef qCImean As Double, ByRef qCIImean As Double, ByRef qCIIImean As Double,
                                     ByRef MyI As MODprojectInfo.ProjectInformation,
                                     ByRef MyFRrad As Double, ByRef ratLbyD As Double,
                                     ByRef Hbase As Double, ByRef DpileTOP As Double, ByRef DpileBase As Double,
                                     ByVal IsPlugged As Boolean, ByVal IsSoilPlugValue As Boolean, ByVal percentile As Double,
                                     ByRef fsSide As Double, ByVal HasEnlargedBase As Boolean,
                                     ByRef MySU As Double, Optional ByVal isServiceValue As Boolean = False) As Double
            'NOTE: IsSoilPlugValue refers to the fact that whether or not the pile is plugged or unplugged (open ended, the 
            'selected SoilPercentile either need to be between 1 and 18 (soil plugging can happen) or above 18 percent.
            If IsClay = True Then
                'cohesive soil--use cohesive soil approach
                Return GetBoredPileBaseResistance_Cohesive(MySU, 0.1, percentile, MyI, HasEnlargedBase)
            Else
                'non cohesive soil, determine stionment based on d_b and d_f and fs
                Dim Value As Double
                ' Like the clay branch above, the bored branch passes a settlement ratio of 0.1.
                ' That is above the 0.03 limit, so both _Kpa routines always read their
                ' qb_Service20 rows.
                Select Case PILEINSTALL
                    Case 2 '"DRIVEN"

                        ' A plugged pile reads Table 1 or Table 3 depending on IsSoilPlugValue,
                        ' and an unplugged pile always reads Table 1. Only qCImean reaches the
                        ' driven tables, while the bored branch reads qCIIImean.
                        If IsPlugged = True Then
                            'this is picked out from the pile structure. see MOD_VertCap.return_Qult
                            If IsSoilPlugValue = True Then
                                'BOTH METHODS OF DRIVING THE PILE (displacement or non displacement (jetted)) indicate
                                'the plug pressure should be similar.  Hence, whether displacement or not, we use the quick Qp
                                'equation
                                Value = GetPlugPressure_Table1(qCImean, isServiceValue, percentile, MyI)
                            Else
                                'data value may be the weight of soil that can be supported.
                                'turn back the weight plugged into service loads.
                                Value = GetBearingCapacity_Table3(qCImean, isServiceValue, percentile, MyI)
                            End If
                        Else
                            ''if pile fully plugged
                            Value = GetPlugPressure_Table1(qCImean, isServiceValue, percentile, MyI)
                        End If
                    Case Else
                        ''bored pile..we are non clay..granular soil
                        Value = GetBoredPileBaseResistance_NonCohesive(qCIIImean, 0.1, percentile, MyI, HasEnlargedBase)
                End Select
                Return Value
            End If

        End Function

#Region "************************** CPT Based on German Codes ***********************************"

        ''' <summary>
        ''' Get Pile Plug Pressure per Table 1 of  "EN ISO 22476-3:2005. (E). Geotechnical investigation and testing – Field testing – Part 3: Standard
        ''' </summary>
        ''' <param name="qc"></param>
        ''' <param name="IsServiceValue"></param>
        ''' <param name="percentile"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetPlugPressure_Table1(ByRef qc As Double, ByRef IsServiceValue As Boolean, ByVal percentile As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' UpConvert stays 1.0 in unit system 2, so the final division does nothing there.
            ' Otherwise, dividing by the same factor used on the way in returns the table value in
            ' the project's units.
            Dim LocalQc As Double = qc
            'if data is not in kPa convert to kPa
            Dim UpConvert As Double = 1.0
            If MyI.UnitSystem <> 2 Then
                UpConvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                LocalQc = LocalQc * UpConvert
            End If
            'convert back to input value
            GetPlugPressure_Table1 = GetPlugPressure_Table1_Kpa(LocalQc, IsServiceValue, percentile) / UpConvert
        End Function
        ''' <summary>
        ''' Get Pile Outer Friction per Table 2 of  "EN ISO 22476-3:2005. (E). Geotechnical investigation and testing – Field testing – Part 3: Standard
        ''' </summary>
        ''' <param name="qc"></param>
        ''' <param name="IsServiceValue"></param>
        ''' <param name="percentile"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetOuterSkinFriction_Table2(ByRef qc As Double, ByRef IsServiceValue As Boolean, ByVal percentile As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' This follows the same convert, look up, divide back pattern as
            ' GetPlugPressure_Table1.
            Dim LocalQc As Double = qc
            'if data is not in kPa convert to kPa
            Dim UpConvert As Double = 1.0
            If MyI.UnitSystem <> 2 Then
                UpConvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                LocalQc = LocalQc * UpConvert
            End If
            'convert back to input value
            GetOuterSkinFriction_Table2 = GetOuterSkinFriction_Table2_KPa(LocalQc, IsServiceValue, percentile) / UpConvert
        End Function

        ''' <summary>
        ''' Get Pile Capacity (ultimate) per Table 3 of  "EN ISO 22476-3:2005. (E). Geotechnical investigation and testing – Field testing – Part 3: Standard
        ''' </summary>
        ''' <param name="qc"></param>
        ''' <param name="IsServiceValue"></param>
        ''' <param name="percentile"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetBearingCapacity_Table3(ByRef qc As Double, ByRef IsServiceValue As Boolean, ByVal percentile As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' This follows the same conversion pattern. Table 3 values are several times those of
            ' Table 1 at the same qc.
            Dim LocalQc As Double = qc
            'if data is not in kPa convert to kPa
            Dim UpConvert As Double = 1.0
            If MyI.UnitSystem <> 2 Then
                UpConvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                LocalQc = LocalQc * UpConvert
            End If
            'convert back to input value
            GetBearingCapacity_Table3 = GetBearingCapacity_Table3_KPa(LocalQc, IsServiceValue, percentile) / UpConvert
        End Function

        ''' <summary>
        ''' Get Pile Outer Skin Friction per Table 4 of  "EN ISO 22476-3:2005. (E). Geotechnical investigation and testing – Field testing – Part 3: Standard
        ''' </summary>
        ''' <param name="qc"></param>
        ''' <param name="IsServiceValue"></param>
        ''' <param name="percentile"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetOuterSkinFriction_Table4(ByRef qc As Double, ByRef IsServiceValue As Boolean, ByVal percentile As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim LocalQc As Double = qc
            'if data is not in kPa convert to kPa
            Dim UpConvert As Double = 1.0
            If MyI.UnitSystem <> 2 Then
                UpConvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                LocalQc = LocalQc * UpConvert
            End If
            'convert back to input value
            GetOuterSkinFriction_Table4 = GetOuterSkinFriction_Table4_KPa(LocalQc, IsServiceValue, percentile) / UpConvert
        End Function

        ''' <summary>
        ''' Get Pile Inner Skin Friction per Table 5 of  "EN ISO 22476-3:2005. (E). Geotechnical investigation and testing – Field testing – Part 3: Standard
        ''' </summary>
        ''' <param name="qc"></param>
        ''' <param name="IsServiceValue"></param>
        ''' <param name="percentile"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetInnerSkinFriction_Table5(ByRef qc As Double, ByRef IsServiceValue As Boolean, ByVal percentile As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim LocalQc As Double = qc
            'if data is not in kPa convert to kPa
            Dim UpConvert As Double = 1.0
            If MyI.UnitSystem <> 2 Then
                UpConvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                LocalQc = LocalQc * UpConvert
            End If
            'convert back to input value
            GetInnerSkinFriction_Table5 = GetInnerSkinFriction_Table5_KPa(LocalQc, IsServiceValue, percentile) / UpConvert
        End Function

        Public Shared Function GetPlugPressure_Table1_Kpa(ByVal qc_kPa As Double, ByVal IsServiceValue As Boolean, ByVal percentile As Double) As Double
            'per German Code.
            Dim qc_MPa As Double = qc_kPa / 1000.0
            If percentile < 0.0 Then percentile = 0.0
            ' Percentile is clamped to 0..100 here, not to the 10..90 used by the ductile iron
            ' routines.
            If percentile > 100.0 Then percentile = 100.0
            Dim qc_arrayMPa() As Double = {0.0, 7.5, 15.0, 25.0}
            Dim qb_Service() As Double = {0.0, 1200.0, 2100.0, 2500.0}
            Dim qb_Service75() As Double = {0.0, 3300.0, 4000.0, 4750.0}
            Dim qb_Ult() As Double = {0.0, 2250.0, 4000.0, 4750.0}
            Dim qb_Ult75() As Double = {0.0, 4000.0, 6250.0, 7250.0}
            Dim qb_mean() As Double
            Dim qb_75() As Double
            ' IsServiceValue swaps the mean row and the 75 row together, so one blend never mixes
            ' service and ultimate values.
            If IsServiceValue Then
                qb_mean = qb_Service
                qb_75 = qb_Service75
            Else
                qb_mean = qb_Ult
                qb_75 = qb_Ult75
            End If
            Dim offMean As Double, off75 As Double
            ' qc at or below 0 returns 0. At or above 25 MPa the last column is used unchanged, so
            ' the tables never extrapolate past it.
            If qc_MPa <= qc_arrayMPa(0) Then
                Return 0.0
            ElseIf qc_MPa >= qc_arrayMPa(3) Then
                offMean = qb_mean(3)
                off75 = qb_75(3)
            Else
                Dim loc As Integer = 0
                Find_VALatX(qc_arrayMPa, qb_mean, qc_MPa, offMean, loc)
                loc = 0
                Find_VALatX(qc_arrayMPa, qb_75, qc_MPa, off75, loc)
            End If
            ' Percentile 0 gives the mean row and 100 gives the 75 row. Example: qc 30 MPa,
            ' ultimate, percentile 50 gives 4750 + 0.5*(7250 - 4750) = 6000.
            Return offMean + percentile / 100.0 * (off75 - offMean)
        End Function
        Public Shared Function GetOuterSkinFriction_Table2_KPa(ByVal qc_kPa As Double, ByVal IsServiceValue As Boolean, ByVal percentile As Double) As Double
            'per German Code
            Dim qc_MPa As Double = qc_kPa / 1000.0
            If percentile < 0.0 Then percentile = 0.0
            If percentile > 100.0 Then percentile = 100.0
            Dim qc_arrayMPa() As Double = {0.0, 7.5, 15.0, 25.0}
            Dim qb_Service() As Double = {0.0, 15.0, 35.0, 40.0}
            Dim qb_Service75() As Double = {0.0, 25.0, 50.0, 70.0}
            Dim qb_Ult() As Double = {0.0, 25.0, 50.0, 60.0}
            Dim qb_Ult75() As Double = {0.0, 35.0, 70.0, 90.0}
            Dim qb_mean() As Double
            Dim qb_75() As Double
            If IsServiceValue Then
                qb_mean = qb_Service
                qb_75 = qb_Service75
            Else
                qb_mean = qb_Ult
                qb_75 = qb_Ult75
            End If
            Dim offMean As Double, off75 As Double
            If qc_MPa <= qc_arrayMPa(0) Then
                Return 0.0
            ElseIf qc_MPa >= qc_arrayMPa(3) Then
                offMean = qb_mean(3)
                off75 = qb_75(3)
            Else
                Dim loc As Integer = 0
                Find_VALatX(qc_arrayMPa, qb_mean, qc_MPa, offMean, loc)
                loc = 0
                Find_VALatX(qc_arrayMPa, qb_75, qc_MPa, off75, loc)
            End If
            ' Example: qc 30 MPa, ultimate, percentile 40 gives 60 + 0.4*(90 - 60) = 72.
            Return offMean + percentile / 100.0 * (off75 - offMean)
        End Function
        Public Shared Function GetBearingCapacity_Table3_KPa(ByVal qc_kPa As Double, ByVal IsServiceValue As Boolean, ByVal percentile As Double) As Double
            'per German Code
            Dim qc_MPa As Double = qc_kPa / 1000.0
            If percentile < 0.0 Then percentile = 0.0
            If percentile > 100.0 Then percentile = 100.0
            Dim qc_arrayMPa() As Double = {0.0, 7.5, 15.0, 25.0}
            Dim qb_Service() As Double = {0.0, 3900.0, 7900.0, 10300.0}
            Dim qb_Service75() As Double = {0.0, 7500.0, 11500.0, 16300.0}
            Dim qb_Ult() As Double = {0.0, 7500.0, 15000.0, 20000.0}
            Dim qb_Ult75() As Double = {0.0, 9000.0, 18000.0, 25000.0}
            Dim qb_mean() As Double
            Dim qb_75() As Double
            If IsServiceValue Then
                qb_mean = qb_Service
                qb_75 = qb_Service75
            Else
                qb_mean = qb_Ult
                qb_75 = qb_Ult75
            End If
            Dim offMean As Double, off75 As Double
            If qc_MPa <= qc_arrayMPa(0) Then
                Return 0.0
            ElseIf qc_MPa >= qc_arrayMPa(3) Then
                offMean = qb_mean(3)
                off75 = qb_75(3)
            Else
                Dim loc As Integer = 0
                Find_VALatX(qc_arrayMPa, qb_mean, qc_MPa, offMean, loc)
                loc = 0
                Find_VALatX(qc_arrayMPa, qb_75, qc_MPa, off75, loc)
            End If
            ' Example: qc 30 MPa, service, percentile 25 gives 10300 + 0.25*(16300 - 10300) =
            ' 11800.
            Return offMean + percentile / 100.0 * (off75 - offMean)
        End Function

        Public Shared Function GetOuterSkinFriction_Table4_KPa(ByVal qc_kPa As Double, ByVal IsServiceValue As Boolean, ByVal percentile As Double) As Double
            'per German Code
            Dim qc_MPa As Double = qc_kPa / 1000.0
            If percentile < 0.0 Then percentile = 0.0
            If percentile > 100.0 Then percentile = 100.0
            Dim qc_arrayMPa() As Double = {0.0, 7.5, 15.0, 25.0}
            Dim qb_Service() As Double = {0.0, 15.0, 30.0, 35.0}
            Dim qb_Service75() As Double = {0.0, 20.0, 45.0, 60.0}
            Dim qb_Ult() As Double = {0.0, 20.0, 40.0, 50.0}
            Dim qb_Ult75() As Double = {0.0, 30.0, 60.0, 80.0}
            Dim qb_mean() As Double
            Dim qb_75() As Double
            If IsServiceValue Then
                qb_mean = qb_Service
                qb_75 = qb_Service75
            Else
                qb_mean = qb_Ult
                qb_75 = qb_Ult75
            End If
            Dim offMean As Double, off75 As Double
            If qc_MPa <= qc_arrayMPa(0) Then
                Return 0.0
            ElseIf qc_MPa >= qc_arrayMPa(3) Then
                offMean = qb_mean(3)
                off75 = qb_75(3)
            Else
                Dim loc As Integer = 0
                Find_VALatX(qc_arrayMPa, qb_mean, qc_MPa, offMean, loc)
                loc = 0
                Find_VALatX(qc_arrayMPa, qb_75, qc_MPa, off75, loc)
            End If
            ' Example: qc 30 MPa, ultimate, percentile 50 gives 50 + 0.5*(80 - 50) = 65.
            Return offMean + percentile / 100.0 * (off75 - offMean)
        End Function
        Public Shared Function GetInnerSkinFriction_Table5_KPa(ByVal qc_kPa As Double, ByVal IsServiceValue As Boolean, ByVal percentile As Double) As Double
            'per German Code
            Dim qc_MPa As Double = qc_kPa / 1000.0
            If percentile < 0.0 Then percentile = 0.0
            If percentile > 100.0 Then percentile = 100.0
            Dim qc_arrayMPa() As Double = {0.0, 7.5, 15.0, 25.0}
            Dim qb_Service() As Double = {0.0, 5.0, 10.0, 15.0}
            Dim qb_Service75() As Double = {0.0, 10.0, 20.0, 25.0}
            Dim qb_Ult() As Double = {0.0, 10.0, 20.0, 25.0}
            Dim qb_Ult75() As Double = {0.0, 15.0, 30.0, 40.0}
            Dim qb_mean() As Double
            Dim qb_75() As Double
            If IsServiceValue Then
                qb_mean = qb_Service
                qb_75 = qb_Service75
            Else
                qb_mean = qb_Ult
                qb_75 = qb_Ult75
            End If
            Dim offMean As Double, off75 As Double
            If qc_MPa <= qc_arrayMPa(0) Then
                Return 0.0
            ElseIf qc_MPa >= qc_arrayMPa(3) Then
                offMean = qb_mean(3)
                off75 = qb_75(3)
            Else
                Dim loc As Integer = 0
                Find_VALatX(qc_arrayMPa, qb_mean, qc_MPa, offMean, loc)
                loc = 0
                Find_VALatX(qc_arrayMPa, qb_75, qc_MPa, off75, loc)
            End If
            ' Example: qc 30 MPa, service, percentile 100 gives the full 75 row value of 25.
            Return offMean + percentile / 100.0 * (off75 - offMean)
        End Function



        ''' <summary>
        ''' Returns the unexpended bore pile uift bearing capacity based on German Code.  The input and output values are in the project's units
        ''' </summary>
        ''' <param name="qc">qc value in the project's units</param>
        ''' <param name="settlement_ratio">Ratio of settlement... for bored pile, ust be set to 0.1</param>
        ''' <param name="percentile"></param>
        ''' <param name="MyI">project information</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetBoredPileBaseResistance_NonCohesive(ByRef qc As Double, ByVal settlement_ratio As Double, ByVal percentile As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                                                                      ByVal HasEnlargedBase As Boolean) As Double
            'per German Code
            'if data is not in kPa convert to kPa
            Dim AdjQc As Double = qc
            Dim UpConvert As Double = 1.0
            If MyI.UnitSystem <> 2 Then
                UpConvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                AdjQc = AdjQc * UpConvert
            End If
            ' The table lookup and the enlarged-base factor both work in system-2 units, and the
            ' result is divided back only once at the end.
            Dim Value As Double = GetBoredPileBaseResistance_NonCohesive_Kpa(AdjQc, settlement_ratio, percentile)
            'apply the reduction factor to account for enlarged base
            If HasEnlargedBase = True Then
                ' An enlarged base keeps a quarter of the table value, so a table value of 4000
                ' becomes 1000.
                Value = Value * 0.25
            End If
            'convert back to input value
            GetBoredPileBaseResistance_NonCohesive = Value / UpConvert
        End Function
        ''' <summary>
        ''' Returns the unexpended bore pile side friction capacity based on German Code.  The input and output values are in the project's units
        ''' </summary>
        ''' <param name="qc">qc value in the project's units</param>
        ''' <param name="percentile"></param>
        ''' <param name="MyI">project information</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetBoredPileSkinFriction_NonCohesive(ByRef qc As Double, ByVal percentile As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'per German Code
            'if data is not in kPa convert to kPa
            Dim AdjQc As Double = qc
            Dim UpConvert As Double = 1.0
            If MyI.UnitSystem <> 2 Then
                UpConvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                AdjQc = AdjQc * UpConvert
            End If
            'convert back to input value
            Return GetBoredPileSkinFriction_NonCohesive_Kpa(AdjQc, percentile) / UpConvert
        End Function
        ''' <summary>
        ''' Returns the unexpended bore pile undrained bearing capacity based on German Code.  The input and output values are in the project's units
        ''' </summary>
        ''' <param name="cu">cu value in the project's units</param>
        ''' <param name="settlement_ratio">Ratio of settlement... for bored pile, ust be set to 0.1</param>
        ''' <param name="percentile"></param>
        ''' <param name="MyI">project information</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetBoredPileBaseResistance_Cohesive(ByRef cu As Double, ByVal settlement_ratio As Double, ByVal percentile As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                                                                   ByVal HasEnlargedBase As Boolean) As Double
            'if data is not in kPa convert to kPa
            Dim AdjCu As Double = cu
            ' cu is a stress, so it goes through the same stress converter as qc.
            Dim UpConvert As Double = 1.0
            If MyI.UnitSystem <> 2 Then
                UpConvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                AdjCu = AdjCu * UpConvert
            End If
            Dim Value As Double = GetBoredPileBaseResistance_Cohesive_Kpa(AdjCu, settlement_ratio, percentile)
            'apply the reduction factor to account for enlarged base
            If HasEnlargedBase = True Then
                ' The quarter factor for an enlarged base matches the one in the non-cohesive base
                ' routine.
                Value = Value * 0.25
            End If
            'convert back to input value
            GetBoredPileBaseResistance_Cohesive = Value / UpConvert
        End Function

        ''' <summary>
        ''' Returns the unexpended bore pile undrained side friction based on German Code.  The input and output values are in the project's units
        ''' </summary>
        ''' <param name="cu">cu value in the project's units</param>
        ''' <param name="percentile"></param>
        ''' <param name="MyI">project information</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetBoredPileSkinFriction_Cohesive(ByRef cu As Double, ByVal percentile As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'if data is not in kPa convert to kPa
            Dim AdjCu As Double = cu
            Dim UpConvert As Double = 1.0
            If MyI.UnitSystem <> 2 Then
                UpConvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
                AdjCu = AdjCu * UpConvert
            End If
            'convert back to input value
            Return GetBoredPileSkinFriction_Cohesive_Kpa(AdjCu, percentile) / UpConvert
        End Function
        'these are the lowest level modules
        Public Shared Function GetBoredPileBaseResistance_NonCohesive_Kpa(ByVal qc_kPa As Double, ByVal settlement_ratio As Double, ByVal percentile As Double) As Double
            'per German Code
            Dim qc_MPa As Double = qc_kPa / 1000.0
            If percentile < 0.0 Then percentile = 0.0
            If percentile > 100.0 Then percentile = 100.0
            Dim qc_arrayMPa() As Double = {0.0, 7.5, 15.0, 25.0}
            Dim qb_Service() As Double = {0.0, 550.0, 1050.0, 1750.0}
            Dim qb_Service75() As Double = {0.0, 800.0, 1400.0, 2300.0}
            Dim qb_Ult() As Double = {0.0, 700.0, 1350.0, 2250.0}
            Dim qb_Ult75() As Double = {0.0, 1050.0, 1800.0, 2950.0}
            Dim qb_Service20() As Double = {0.0, 1600.0, 3000.0, 4000.0}
            Dim qb_Service20_75() As Double = {0.0, 2300.0, 4000.0, 5300.0}
            Dim qb_mean() As Double
            Dim qb_75() As Double
            ' A settlement ratio up to 0.02 reads the service rows, and 0.02 to 0.03 blends from
            ' service toward ultimate. Above 0.03 it reads the qb_Service20 rows. Example: 0.025
            ' gives Factor 0.5 and a mean at 7.5 MPa of 550 + 0.5*(700 - 550) = 625.
            If settlement_ratio <= 0.02 Then
                qb_mean = qb_Service
                qb_75 = qb_Service75
            ElseIf settlement_ratio <= 0.03 Then
                'interpolate between the two
                Dim Factor As Double = (settlement_ratio - 0.02) / (0.03 - 0.02)
                ' ReDim gives four fresh elements to hold the blend, because qb_mean and qb_75 are
                ' still Nothing here.
                ReDim qb_mean(3)
                ReDim qb_75(3)
                For i As Integer = 0 To 3
                    qb_mean(i) = qb_Service(i) + Factor * (qb_Ult(i) - qb_Service(i))
                    qb_75(i) = qb_Service75(i) + Factor * (qb_Ult75(i) - qb_Service75(i))
                Next
            Else
                ' The change at 0.03 is a step, not a blend. At 25 MPa the mean rises from 2250 at
                ' exactly 0.03 to 4000 just above it.
                qb_mean = qb_Service20
                qb_75 = qb_Service20_75
            End If
            'OK interpolate to find the values
            Dim offMean As Double, off75 As Double
            If qc_MPa <= qc_arrayMPa(0) Then
                Return 0.0
            ElseIf qc_MPa >= qc_arrayMPa(3) Then
                offMean = qb_mean(3)
                off75 = qb_75(3)
            Else
                Dim loc As Integer = 0
                Find_VALatX(qc_arrayMPa, qb_mean, qc_MPa, offMean, loc)
                loc = 0
                Find_VALatX(qc_arrayMPa, qb_75, qc_MPa, off75, loc)
            End If
            ' The final blend uses whichever row pair the settlement step chose.
            Return offMean + percentile / 100.0 * (off75 - offMean)
        End Function
        Public Shared Function GetBoredPileSkinFriction_NonCohesive_Kpa(ByVal qc_kPa As Double, ByVal percentile As Double) As Double
            'per German Code
            Dim qc_MPa As Double = qc_kPa / 1000.0
            If percentile < 0.0 Then percentile = 0.0
            If percentile > 100.0 Then percentile = 100.0
            ' Only service rows exist here, so the result runs from qs_Service at percentile 0 to
            ' qs_Service75 at 100.
            Dim qc_arrayMPa() As Double = {0.0, 7.5, 15.0, 25.0}
            Dim qs_Service() As Double = {0.0, 55.0, 105.0, 130.0}
            Dim qs_Service75() As Double = {0.0, 80.0, 140.0, 170.0}
            Dim off75 As Double, offMean As Double
            If qc_MPa <= qc_arrayMPa(0) Then
                Return 0.0
            ElseIf qc_MPa >= qc_arrayMPa(3) Then
                'we are greater than the largest value in the array
                offMean = qs_Service(3)
                off75 = qs_Service75(3)
            Else
                Dim loc As Integer = 0
                Find_VALatX(qc_arrayMPa, qs_Service, qc_MPa, offMean, loc)
                loc = 0
                Find_VALatX(qc_arrayMPa, qs_Service75, qc_MPa, off75, loc)
            End If
            ' Example: qc 30 MPa, percentile 50 gives 130 + 0.5*(170 - 130) = 150.
            Return offMean + percentile / 100.0 * (off75 - offMean)
        End Function
        'these are the lowest level modules
        Public Shared Function GetBoredPileBaseResistance_Cohesive_Kpa(ByVal cu_kPa As Double, ByVal settlement_ratio As Double, ByVal percentile As Double) As Double
            'per German Code
            Dim adjCu As Double = cu_kPa
            If percentile < 0.0 Then percentile = 0.0
            If percentile > 100.0 Then percentile = 100.0
            ' cu is already in kPa, so there is no MPa step. The lookup points are 0, 100, 150 and
            ' 250 kPa.
            Dim cu_array_kPa() As Double = {0.0, 100.0, 150.0, 250.0}
            Dim qb_Service_kPa() As Double = {0.0, 350.0, 600.0, 950.0}
            Dim qb_Service75_kPa() As Double = {0.0, 450.0, 750.0, 1200.0}
            Dim qb_Ult_kPa() As Double = {0.0, 450.0, 700.0, 1200.0}
            Dim qb_Ult75_kPa() As Double = {0.0, 550.0, 900.0, 1450.0}
            Dim qb_Service20_kPa() As Double = {0.0, 800.0, 1200.0, 1600.0}
            Dim qb_Service20_75_kPa() As Double = {0.0, 1000.0, 1500.0, 2000.0}
            Dim qb_mean_kPa() As Double
            Dim qb_75_kPa() As Double
            ' The settlement rule and the step above 0.03 are the same as in the non-cohesive base
            ' routine.
            If settlement_ratio <= 0.02 Then
                qb_mean_kPa = qb_Service_kPa
                qb_75_kPa = qb_Service75_kPa
            ElseIf settlement_ratio <= 0.03 Then
                'interpolate between the two
                Dim Factor As Double = (settlement_ratio - 0.02) / (0.03 - 0.02)
                ReDim qb_mean_kPa(3)
                ReDim qb_75_kPa(3)
                For i As Integer = 0 To 3
                    qb_mean_kPa(i) = qb_Service_kPa(i) + Factor * (qb_Ult_kPa(i) - qb_Service_kPa(i))
                    qb_75_kPa(i) = qb_Service75_kPa(i) + Factor * (qb_Ult75_kPa(i) - qb_Service75_kPa(i))
                Next
            Else
                qb_mean_kPa = qb_Service20_kPa
                qb_75_kPa = qb_Service20_75_kPa
            End If
            'find the offmean and off75 value
            Dim offMean As Double, off75 As Double
            ' Unlike the skin friction routine, a positive cu below 100 kPa is not raised. It is
            ' looked up in the first interval, which starts at the zero row.
            If adjCu <= cu_array_kPa(0) Then
                Return 0.0
            ElseIf adjCu >= cu_array_kPa(3) Then
                offMean = qb_mean_kPa(3)
                off75 = qb_75_kPa(3)
            Else
                Dim loc As Integer = 0
                Find_VALatX(cu_array_kPa, qb_mean_kPa, adjCu, offMean, loc)
                loc = 0
                Find_VALatX(cu_array_kPa, qb_75_kPa, adjCu, off75, loc)
            End If
            Return offMean + percentile / 100.0 * (off75 - offMean)
        End Function
        Public Shared Function GetBoredPileSkinFriction_Cohesive_Kpa(ByVal cu_kPa As Double, ByVal percentile As Double) As Double
            'per German Code
            'enforce caps
            Dim newCu As Double = cu_kPa
            ' cu at or below 0 returns 0. Otherwise cu is held within 60..250 kPa, so a cu of 30
            ' is read as 60 and the lookup only spans 60..250.
            If newCu <= 0.0 Then Return 0.0
            If newCu < 60.0 Then newCu = 60.0
            If newCu > 250.0 Then newCu = 250.0

            If percentile < 0.0 Then percentile = 0.0
            If percentile > 100.0 Then percentile = 100.0
            Dim cu_arrayKPa() As Double = {0.0, 60.0, 150.0, 250.0}
            Dim qs_Service() As Double = {0.0, 30.0, 50.0, 65.0}
            Dim qs_75() As Double = {0.0, 40.0, 65.0, 85.0}
            Dim off75 As Double, offMean As Double
            If newCu <= cu_arrayKPa(0) Then
                Return 0.0
            ElseIf newCu >= cu_arrayKPa(3) Then
                'we are greater than the largest value in the array
                offMean = qs_Service(3)
                off75 = qs_75(3)
            Else
                Dim loc As Integer = 0
                Find_VALatX(cu_arrayKPa, qs_Service, newCu, offMean, loc)
                loc = 0
                Find_VALatX(cu_arrayKPa, qs_75, newCu, off75, loc)
            End If
            ' Example: cu 30 kPa at percentile 50 is read at 60 kPa, giving 30 + 0.5*(40 - 30) =
            ' 35.
            Return offMean + percentile / 100.0 * (off75 - offMean)
        End Function

#End Region

    End Class

End Module
