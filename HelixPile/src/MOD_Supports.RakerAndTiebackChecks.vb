' These two methods evaluate one support for one construction stage MyN and write the results into
' that support's per-stage arrays. PerformRakerSTRchecks runs a structural check on a non-pile
' strut, choosing steel, hydraulic or timber by section type and collecting results in a
' Beam_Check and BeamLoad. It then stores ultimate values and allowable values, the allowable ones
' either from a second steel code or from ultimate values divided by a user safety factor.
' PerformTiebackChecks sets a structural capacity by stage mode, then a geotechnical capacity and
' safety factor, appending report text to tempECHO. It governs by the lower of the two and calls
' Perform_SupportStressChecks, and because its parameters are ByRef, FS_GeoBond, FS_ShaftHelical,
' FS_Bearing and tempECHO flow back to the caller.
Imports System.Math

Partial Module MOD_Supports


    Partial Public Class Support_New


        Public Sub PerformRakerSTRchecks(ByRef MySP As Support, ByRef MyN As Integer, ByRef i As Integer, ByRef DS As DesignSection,
ByRef UseDA_FS_STR As Boolean, ByRef MyDesignApproachFSTR As Double, ByRef P3 As Project3D_Deep)

            'CAPACITY CHECKS FOR STR
            Dim MyBC As Beam_Check = New Beam_Check()
            Dim MyBL As BeamLoad = New BeamLoad()
            Dim BLstring As String = ""
            ' The factor starts at 1, then the wall value applies if the stage asks for it, and
            ' the design approach value is applied last, so it wins when both flags are set.
            Dim MyFSuser = 1.0R
            Dim UnitSystem = DS.ProjectInfo.UnitSystem
            Dim cdx As Integer = MySP.Index
            If (DS.Staging(0).S(MyN).UseWallFS) Then MyFSuser = DS.Staging(0).S(MyN).FS_STR_Wall
            If (UseDA_FS_STR) Then MyFSuser = MyDesignApproachFSTR
            ' Piles skip every check here, leaving their stage results untouched.
            If Not (MySP.IsPile) Then

                MyBC.IncludeWeight = True
                MyBC.AnA = MySP.Angle
                MyBC.UseAngleA = True
                MyBC.IsEQK = DS.IsSeismic(MyN)

                ' F_LV stays 1 unless the stage uses a soil code or multiple codes; then it and
                ' the overstress settings come from case 0 of the current user code and are loaded
                ' into MyBC before any check runs.
                Dim F_LV As Double = 1.0R
                If DS.Staging(0).S(MyN).SoilCode_Use Or DS.Staging(0).S(MyN).UseMultipleCodes Then
                    Dim tempUserCode As General_SoilCode = New General_SoilCode()
                    Dim UID As Integer = DS.Return_CurrentUserSoilCode()
                    Reset_SoilCode(tempUserCode)
                    DS.Return_TempUserCode(MyN, UID, tempUserCode)
                    F_LV = tempUserCode.S(0).F_LV
                    DS.SetBeamCheckOverstress(tempUserCode.S(0), MyBC)
                End If


                Try

                    ' 0 is a steel strut, 1 a hydraulic strut checked on its main section plus
                    ' rated strengths, 2 a timber section; any other value runs no check, yet the
                    ' results below are still written from MyBC as constructed.
                    Select Case MySP.StrutSectionType
                        Case 0
                            ' Thermal data is passed to the same section object that
                            ' Check_Steel_Strut receives next.
                            PassThermalToStrut(MyN, MySP, P3.Struts(MySP.Index), DS.ProjectInfo, MySP.MyXML(MyN), P3)
                            Check_Steel_Strut(MyN, MyBC, MyBL, MySP, P3.Struts(cdx), SteelCodes(DS.MySupportSteelCodeULT), True, True, BLstring, UnitSystem, i, DS.ProjectInfo, False, DS, MySP.MyXML(MyN), False, F_LV)
                        Case 1
                            PassThermalToStrut(MyN, MySP, P3.HydraulicStruts(MySP.Index).MainStrutSection, DS.ProjectInfo, MySP.MyXML(MyN), P3)
                            Check_Steel_Strut(MyN, MyBC, MyBL, MySP, P3.HydraulicStruts(MySP.Index).MainStrutSection, SteelCodes(DS.MySupportSteelCodeULT), True, True, BLstring, UnitSystem, i, DS.ProjectInfo, False, DS, MySP.MyXML(MyN), False, F_LV)
                            P3.HydraulicStruts(MySP.Index).CheckAgainstRatedStrengths(MyBC, False, MySP.Lfree, SteelCodes(DS.MySupportSteelCodeULT).IsService, MyBL)

                        Case 2
                            Dim timbCheck As MOD_TimberDesign.TimberPileSTRdesign = New MOD_TimberDesign.TimberPileSTRdesign()
                            ' Timber loads are built here rather than inside a steel check; the
                            ' dead-load factor argument is read from SteelCodes at the index
                            ' DS.MySupportConcCodeULT.
                            StrutSupportPassBeamLoads(MyN, MyBC, MyBL, MySP, P3.TimberStrutSections(MySP.Index), True, True, i, DS.ProjectInfo, True, DS, MySP.MyXML(MyN), MySP.IncludeSecondaryPY, F_LV, MOD_SteelCodes.SteelCodes(DS.MySupportConcCodeULT).LF_DL, 0.0R, P3)
                            timbCheck.AnalyzePost(P3.TimberStrutSections(MySP.Index), MyBL, MyBC, DS.ProjectInfo, P3.Timber(P3.TimberStrutSections(MySP.Index).TimbMatIndex), TimberCodes(DS.TimberCodeIndex), True, True, MySP.MyXML(MyN))

                    End Select

                    ' Ultimate values are captured now, before the branch below reruns or scales
                    ' MyBC.
                    MySP.ResultsExist(MyN) = True
                    MySP.Pult(MyN) = MyBC.Pa
                    MySP.PultSTR(MyN) = MyBC.Pa
                    MySP.MxULT(MyN) = MyBC.MaX
                    MySP.MyULT(MyN) = MyBC.MaY
                    ' A separate allowable steel code triggers a second check on the same MyBC
                    ' with F_LV = 1, so no user factor is applied (FS_ULT = 1); timber never takes
                    ' this path and always falls to the factor branch.
                    If Not (DS.MySupportSteelCodeULT = DS.MySupportSteelCodeALL) And Not (MySP.StrutSectionType = 2) Then
                        If MySP.StrutSectionType = 0 Then
                            Check_Steel_Strut(MyN, MyBC, MyBL, MySP, P3.Struts(cdx), SteelCodes(DS.MySupportSteelCodeALL), True, True, BLstring, UnitSystem, i, DS.ProjectInfo, True, DS, MySP.MyXML(MyN), False, 1.0R)
                        Else
                            Check_Steel_Strut(MyN, MyBC, MyBL, MySP, P3.HydraulicStruts(MySP.Index).MainStrutSection, SteelCodes(DS.MySupportSteelCodeALL), True, True, BLstring, UnitSystem, i, DS.ProjectInfo, True, DS, MySP.MyXML(MyN), False, 1.0R)
                            P3.HydraulicStruts(MySP.Index).CheckAgainstRatedStrengths(MyBC, True, MySP.Lfree, SteelCodes(DS.MySupportSteelCodeALL).IsService, MyBL)
                        End If

                        MySP.ResultsExist(MyN) = True
                        MySP.FS_ULT(MyN) = 1.0R
                    Else
                        'APPLY THE FSuser for this stage in this case...
                        MySP.FS_ULT(MyN) = MyFSuser
                        ' Capacities are divided and the stress ratio multiplied by the factor,
                        ' e.g. FS 1.5: Pa 300 becomes 200 and a ratio of 0.6 becomes 0.9.
                        MyBC.MaX = MyBC.MaX / MyFSuser
                        MyBC.MaY = MyBC.MaY / MyFSuser
                        MyBC.Pa = MyBC.Pa / MyFSuser
                        MyBC.StressCheck *= (MyFSuser)


                        ' A ratio of exactly zero on a hydraulic strut with rated strength is
                        ' recomputed as Fx/Pa, or set to 100 when Pa is not positive. With FS > 1,
                        ' Pa is also capped at the rated Pall and the ratio recomputed, e.g. Fx
                        ' 120, Pa 200, Pall 150 gives 0.6 then 0.8.
                        If MyBC.StressCheck = 0 And MySP.StrutSectionType = 1 Then
                            If P3.HydraulicStruts(MySP.Index).HasRatedStrength Then
                                If MyBC.Pa > 0 Then
                                    MyBC.StressCheck = MySP.Fx(MyN) / MyBC.Pa
                                    If MyFSuser > 1.0R Then
                                        MyBC.Pa = Min(MyBC.Pa, P3.HydraulicStruts(MySP.Index).Pall)
                                        P3.HydraulicStruts(MySP.Index).CheckAgainstRatedStrengths(MyBC, True, MySP.Lfree, False, MyBL)
                                        MyBC.StressCheck = MySP.Fx(MyN) / MyBC.Pa
                                    End If
                                Else
                                    MyBC.StressCheck = 100
                                End If
                            End If
                        End If

                        ' This report entry is written only in the factored branch.
                        MySP.MyXML(MyN).Add_TwoParameterMultiply("Stress check STR", "all", "STR", "ult", "FS", "", Round(MyBC.StressCheck, 3), " ")
                        MySP.ResultsExist(MyN) = True
                    End If


                    ' The stored moment is the larger of the X and Y totals, each live plus dead.
                    MySP.M(MyN) = Max(MyBL.Mx + MyBL.MxDL, MyBL.Myy + MyBL.MyDL) 'Update M checks!
                    ' Allowable values come from MyBC after whichever branch ran, so they reflect
                    ' the second code check or the factored ultimate values.
                    MySP.MxALL(MyN) = MyBC.MaX
                    MySP.MyALL(MyN) = MyBC.MaY
                    MySP.Pall(MyN) = MyBC.Pa
                    MySP.PallSTR(MyN) = MyBC.Pa
                    ' The ratio is rounded to three decimals, and the STR copy keeps the same
                    ' rounded value.
                    MySP.StressCheck(MyN) = Round(MyBC.StressCheck, 3)
                    MySP.StressCheckSTR(MyN) = MySP.StressCheck(MyN)
                Catch w As Exception
                    ' Any exception marks the stage as lacking results, but values assigned before
                    ' the failure stay in the arrays.
                    MySP.ResultsExist(MyN) = False
                End Try
            End If
        End Sub


        Public Sub PerformTiebackChecks(ByRef MySP As Support, ByRef i As Integer, ByRef MyN As Integer, ByRef DS As DesignSection,
ByRef FS_GeoBond As Double, ByRef tempUserCode As General_SoilCode,
ByRef UseSlopeCodeB As Boolean, ByRef M_Anch As Double, ByRef FS_ShaftHelical As Double, ByRef FS_Bearing As Double,
ByRef MyW As WallInstance, ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef UseCustomLineMode As Boolean,
ByRef tempECHO As String, ByRef MySpaceS As String, ByRef tempSP As String, ByRef P3 As Project3D_Deep)


            Dim UnitSystem = DS.ProjectInfo.UnitSystem

            ' The header is appended to the ByRef report string, so the caller receives it.
            tempECHO += MySpaceS & "* Tieback capacity calculations for support " & i & " at El: " & Round(MySP.Z, 3) & DS.ProjectInfo.UnitL & ", Stage" & MyN & vbCrLf
            'start doing the calculations for this support.
            Try
                Dim cdx As Integer = MySP.Index
                ' Helical anchors take their steel properties from tieback section 0; cdx is
                ' reassigned to the helical anchor list further down.
                If MySP.IsHelicalAnchor Then cdx = 0
                ' Set before any work; the final catch is empty, so a failure leaves this true
                ' with partly updated values.
                MySP.ResultsExist(MyN) = True
                Dim MyAg = P3.Tiebacks(cdx).Afree
                Dim MyFy = P3.Tiebacks(cdx).Fy
                ' The stage mode chooses how PallSTR is derived in the Select below.
                Dim TiebackCapacity As Integer = DS.Staging(0).S(MyN).TiebackSTRmode
                'Reduction factors:
                Dim TB_FSgeo As Double = P3.Tiebacks(cdx).FSgeo
                Dim GEO_RF_str As String = "* Geotechnical safety factor (tieback section form, tab B) FS_GeoTB = " & Round(TB_FSgeo, 3)
                ' A per-stage geotechnical factor, when enabled, replaces the tieback section's
                ' own value.
                If DS.Staging(0).S(MyN).Use_UserTiebackGEOFS Then
                    TB_FSgeo = DS.Staging(0).S(MyN).FS_TiebackGEO
                    GEO_RF_str = "* Geotechnical safety factor defined for each stage, from Design tab (tieback safety) FS_GeoTB = " & Round(TB_FSgeo, 3)
                End If


                ' With a soil code, FS_GeoBond is overwritten by the code case's skin factor and
                ' passed back ByRef; unless that case allows a user factor, TB_FSgeo becomes 1, so
                ' only the code factor reduces capacity.
                If DS.Staging(0).S(MyN).SoilCode_Use Then
                    FS_GeoBond = SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_Qskin
                    GEO_RF_str = "* Geotechnical safety factor from standard design approach set FS_GeoBond = " & Round(FS_GeoBond, 3)
                    If Not SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).AllowFSgeoUSER Then
                        TB_FSgeo = 1.0R
                        GEO_RF_str = "* Geotechnical safety factor from standard design approach set FS_GeoTB= " & Round(TB_FSgeo, 3) & ", FS_GeoBond = " & Round(FS_GeoBond, 3)
                    End If
                End If
                ' With multiple codes, case 0 of tempUserCode decides whether the user factor
                ' survives; the report text is replaced either way.
                If DS.Staging(0).S(MyN).UseMultipleCodes Then
                    If Not tempUserCode.S(0).AllowFSgeoUSER Then TB_FSgeo = 1.0R
                    GEO_RF_str = "* Geotechnical safety factor defined from user design approach (or load combination) FS_GeoTB = " & Round(TB_FSgeo, 3)
                End If
                MySP.PultSTR(MyN) = P3.Tiebacks(cdx).Fmax 'not applicable to tiebacks

                Select Case TiebackCapacity
                    Case 0 'use tieback dialog section for allowable on the endanchor, no additional reduction factor 
                        MySP.PallSTR(MyN) = P3.Tiebacks(cdx).Fall
                        Try
                            ' The factor shown is Fall divided by the unfactored TiebackFmax; this
                            ' own Try means a failure here only loses the text, while PallSTR is
                            ' already set.
                            MySP.CapSTRcalc(MyN) = "Pdes.str (tieback dialog) = " & Round(P3.Tiebacks(cdx).Fall / P3.Tiebacks(cdx).TiebackFmax(DS.ProjectInfo, 1.0R), 3) & "x As x Fy = " & Round(MySP.PallSTR(MyN), 3) & " " & DS.ProjectInfo.UnitF

                        Catch q1 As Exception

                        End Try
                    Case 1

                        ' Mode 1 uses the stage factor in TiebackFmax, reported as factor x area x
                        ' Fy.
                        MySP.PallSTR(MyN) = P3.Tiebacks(cdx).TiebackFmax(DS.ProjectInfo, DS.Staging(0).S(MyN).FS_TiebackSTR)
                        MySP.CapSTRcalc(MyN) = "Pdes.str = STR.des x As x Fy = " & Round(DS.Staging(0).S(MyN).FS_TiebackSTR, 3) & " x " & Round(P3.Tiebacks(cdx).Afree, DS.ProjectInfo.RoundA + 2) & " x " & Round(P3.Tiebacks(cdx).Fy, 3) & " = " & Round(MySP.PallSTR(MyN), 3) & " " & DS.ProjectInfo.UnitF

                    Case 2
                        ' Mode 2 starts from the stage factor and replaces it with the alpha from
                        ' the steel code's tension profile when that profile exists; this reads
                        ' DS.SteelCodeIndex, not the support codes.
                        Dim MyFSuser = DS.Staging(0).S(MyN).FS_TiebackSTR
                        'Apply FS of user:
                        If SteelCodes(DS.SteelCodeIndex).HasAllowableTiebackProfile Then
                            If SteelCodes(DS.SteelCodeIndex).TiebackAllTensionProfile IsNot Nothing Then
                                MyFSuser = SteelCodes(DS.SteelCodeIndex).TiebackAllTensionProfile.ReturnAlphaTieback(P3.Tiebacks(cdx), DS.ProjectInfo)
                            End If
                        End If

                        MySP.PallSTR(MyN) = P3.Tiebacks(cdx).TiebackFmax(DS.ProjectInfo, MyFSuser)
                        MySP.CapSTRcalc(MyN) = "Pdes.str = STR.des x As x Fy = " & Round(MyFSuser, 3) & " x " & Round(P3.Tiebacks(cdx).Afree, DS.ProjectInfo.RoundA + 2) & " x " & Round(P3.Tiebacks(cdx).Fy, 3) & " = " & Round(MySP.PallSTR(MyN), 3) & " " & DS.ProjectInfo.UnitF & ", from steel code material specifications."

                End Select

                ' Geotechnical checks run only for a support with a start wall and no end wall. A
                ' heel-block connection jumps to label 89 and is treated like a support spanning
                ' two walls, structural only.
                If (MySP.WallIndex >= 0 And MySP.WallIndexEnd = -1) Then
                    tempECHO += MySpaceS & tempSP & vbCrLf 'new geometry report as feedback from this  support                                  
                    If Not (DS.HeelBlocks Is Nothing) AndAlso (MySP.IsConnectedToHeelBlock And MySP.HeelBlockConnectionIndex >= 0) Then GoTo 89

                    If Not MySP.IsHelicalAnchor Then
                        'This is a tieback:
                        If P3.Tiebacks(cdx).UserGeoCap = False Then
                            tempECHO += MySpaceS & GEO_RF_str & vbCrLf
                            tempECHO += MySpaceS & "*     Fixed part ultimate geotechnical capacity Pult.GEO = Pult/gamma anchor = Pult / " & Round(M_Anch, 3) & " = " & Round(MySP.PultGEO(MyN), 3) & DS.ProjectInfo.UnitF & vbCrLf
                            Dim tempchr1 As String = ""
                            ' The gamma step is added to the calculation text only when M_Anch
                            ' differs from 1.
                            If Not M_Anch = 1 Then
                                tempchr1 = "PultGeo = ULT / gamma_anchor = ULT / " & Round(M_Anch, 3) & " = " & Round(MySP.PultGEO(MyN), 3)
                                MySP.CapGEOcalc(MyN) &= ", " & tempchr1
                            End If
                            ' PultGEO is read here, not computed, so it must already be stored for
                            ' this stage. For example, PultGEO 400 with TB_FSgeo 1.5 and
                            ' FS_GeoBond 1.2 gives Pall 222.2, and with M_Anch 1.1 the overall FS
                            ' is 1.98.
                            MySP.PallGEO(MyN) = MySP.PultGEO(MyN) / (TB_FSgeo * FS_GeoBond)
                            tempECHO += MySpaceS & "*     Fixed part design geotechnical capacity Pall.GEO = Pult.GEO/(FS_GeoUser x FS_GeoBond.Code)= " & Round(MySP.PultGEO(MyN), 3) & " / (" & Round(TB_FSgeo, 3) & " x " & Round(FS_GeoBond, 3) & ") = " & Round(MySP.PallGEO(MyN)) & DS.ProjectInfo.UnitF & vbCrLf
                            MySP.FS_GEO(MyN) = TB_FSgeo * M_Anch * FS_GeoBond
                            tempECHO += MySpaceS & "*     Overall geotechnical safety factor FS_Geo = gamma_Anchor x FS_GeoUser x FS_GeoBond.Code = " & Round(M_Anch, 3) & " x " & Round(TB_FSgeo, 3) & " x " & Round(FS_GeoBond, 3) & ") = " & Round(MySP.FS_GEO(MyN), 3) & vbCrLf
                            tempchr1 = "Pall.geo = Pult_GEO / FS_GeoUser x FS_GeoBond.Code = " & Round(MySP.PultGEO(MyN), 2) & "/(" & Round(TB_FSgeo, 3) & " x " & Round(FS_GeoBond, 3) & ") = " & Round(MySP.PallGEO(MyN), 3) & " " & DS.ProjectInfo.UnitF
                            MySP.CapGEOcalc(MyN) &= ", " & tempchr1
                        Else
                            'This is a user defined tieback capacity, do not consider any factors afterwards:
                            tempECHO += MySpaceS & "*     For this tieback the  geotechnical capacity is calculated from USER specified values (Tieback section form, Tab C. Advanced)." & vbCrLf
                            ' User capacities are divided only by M_Anch, which alone becomes the
                            ' geotechnical factor.
                            MySP.PultGEO(MyN) = P3.Tiebacks(cdx).FmaxGEO / M_Anch
                            MySP.PallGEO(MyN) = P3.Tiebacks(cdx).FallGEO / M_Anch
                            MySP.CapGEOcalc(MyN) = " User defined Pall.geo = Tieback.Fall_geo / gamma_anchor = " & Round(P3.Tiebacks(cdx).FallGEO, 3) & " / " & Round(M_Anch, 3) & " = " & Round(MySP.PallGEO(MyN), 3) & " " & DS.ProjectInfo.UnitF
                            MySP.FS_GEO(MyN) = M_Anch

                            tempECHO += MySpaceS & "*     Fixed part ultimate geotechnical capacity Pult.GEO = TiebackSection.Fult.Geo/ M_Anch = " & Round(P3.Tiebacks(cdx).FmaxGEO, 3) & "/" & Round(M_Anch, 3) & "= " & Round(MySP.PultGEO(MyN)) & DS.ProjectInfo.UnitF & vbCrLf
                            tempECHO += MySpaceS & "*     Fixed part design geotechnical capacity Pall.GEO = TiebackSection.Fall.Geo/ M_Anch = " & Round(P3.Tiebacks(cdx).FallGEO, 3) & "/" & Round(M_Anch, 3) & "= " & Round(MySP.PallGEO(MyN)) & DS.ProjectInfo.UnitF & vbCrLf
                            tempECHO += MySpaceS & "*     Overall geotechnical safety factor FS_Geo = M_Anch = " & Round(M_Anch, 3) & vbCrLf
                        End If

                    Else

                        ' The index is clamped to the helical array's upper bound, so a support
                        ' index past the end uses the last anchor.
                        cdx = Min(MySP.Index, P3.HelicalAnchors.GetUpperBound(0))
                        tempECHO += MySpaceS & "*     This support is a helical anchor" & vbCrLf
                        ' Stage helical factors are used only without any code; otherwise the
                        ' ByRef values received from the caller are reported unchanged.
                        If DS.Staging(0).S(MyN).SoilCode_Use = False And DS.Staging(0).S(MyN).UseMultipleCodes = False Then
                            FS_ShaftHelical = DS.Staging(0).S(MyN).HelicalSettings.FS_HelicalShaft
                            FS_Bearing = DS.Staging(0).S(MyN).HelicalSettings.FS_HelicalBearing
                            tempECHO += MySpaceS & "*     Safety factors for helical anchor: FS_Shaft = " & Round(FS_ShaftHelical, 3) & ", FS_bearing= " & Round(FS_Bearing, 3) & vbCrLf
                            If DS.Staging(0).S(MyN).Use_UserTiebackGEOFS Then TB_FSgeo = DS.Staging(0).S(MyN).FS_TiebackGEO
                        Else
                            tempECHO += MySpaceS & "*     Safety factors for helical anchor from Design approach: FS_Shaft = " & Round(FS_ShaftHelical, 3) & ", FS_bearing= " & Round(FS_Bearing, 3) & vbCrLf
                        End If


                        ' The structural ultimate becomes the shaft capacity. The factor is the
                        ' ratio of the stored GEO values, or FS_Bearing when PallGEO is not
                        ' positive.
                        MySP.PultSTR(MyN) = P3.HelicalAnchors(cdx).Qshaft
                        If MySP.PallGEO(MyN) > 0 Then
                            MySP.FS_GEO(MyN) = MySP.PultGEO(MyN) / MySP.PallGEO(MyN)
                        Else
                            MySP.FS_GEO(MyN) = FS_Bearing
                        End If

                    End If

                    ' The governing capacity is the lower of the two, e.g. STR 300 and GEO 222
                    ' give 222.
                    MySP.Pall(MyN) = Min(MySP.PallSTR(MyN), MySP.PallGEO(MyN))
                    MySP.Pult(MyN) = Min(MySP.PultSTR(MyN), MySP.PultGEO(MyN))
                    Perform_SupportStressChecks(MySP, MyN, True, True)

                ElseIf (MySP.WallIndex >= 0 And MySP.WallIndexEnd >= 0 And Not (MySP.WallIndexEnd = MySP.WallIndex)) Then
89:
                    'in this case, THE TIEBACK IS CONNECTED TO TWO PILES and there is no geotechnical checks, only structural:
                    MySP.PallGEO(MyN) = MySP.PallSTR(MyN) 'just use the structural capacity or the steel in this case - while slip is checked by the stiffness method.
                    ' Between two walls the GEO values mirror STR, so Pall equals PallSTR and only
                    ' steel governs.
                    MySP.PultGEO(MyN) = MySP.PultSTR(MyN)
                    MySP.Pall(MyN) = Min(MySP.PallSTR(MyN), MySP.PallGEO(MyN))
                    MySP.Pult(MyN) = Min(MySP.PultSTR(MyN), MySP.PultGEO(MyN))

                    ' The ratio is stored as an absolute value, so tension and compression both
                    ' give a positive ratio.
                    MySP.StressCheck(MyN) = Abs(Round(MySP.Fx(MyN) / MySP.Pall(MyN), 3))
                    Perform_SupportStressChecks(MySP, MyN, True, True)
                End If
                ' The moment is cleared only when no exception occurred above.
                MySP.M(MyN) = 0 ' no moment in the anchors.

            Catch w As Exception

            End Try
        End Sub

    End Class
End Module
