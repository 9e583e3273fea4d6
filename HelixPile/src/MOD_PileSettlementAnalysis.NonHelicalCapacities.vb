' Computes the axial capacities of one non-helical pile, or of a stone column, for construction
' stage MyN and writes them into RES, logging each step to MyXL. Both subs follow the same path.
' They locate the soil at the pile tip and take the shaft and bearing safety factors. They size
' the mesh along the pile and fall back from SPT or CPT bearing equations when the record is
' missing. They load code parameters into MyCodeInfo, compute the tip and then the shaft stress
' points, and finish with structural capacities. The stone-column sub also runs a load-sharing
' settlement pass and takes its geotechnical values as final. Both change SP and HA, so later
' calls see the new plate list, fixed length and bearing equation.
Imports DevExpress.Utils.Filtering.Internal
Imports Elegant.Ui
Imports SAP2000v1
Imports TriangleNet
Imports TriangleNet.Smoothing
Imports Vertex = TriangleNet.Geometry.Vertex

Partial Module MOD_PileSettlementAnalysis
    Partial Class PileAnalysisCalculator

#Region "CAPACITY   ***************************************************"

        ''' <summary>
        ''' Fills RES for stage MyN with allowable and ultimate capacities in compression and
        ''' tension. Each final value is the smaller of the geotechnical and structural one. Nothing
        ''' is computed when the stage is inactive.
        ''' </summary>
        Public Sub CalculateCapacities_NH(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef HP() As Helical_Anchor, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyXL As MyXML_Result, ByRef HA As Helical_Analysis_Settings, ByRef SP As Helical_Pile, ByRef RES As HelicalPileResults, ByRef OptionLimitSVEtoTopOfPile As Boolean, Optional ByRef PRED_Axial As Double = 1.0, Optional ByRef PRED_SIDE As Double = 1.0)

            ' Calculate capacity of pile : MyN (if purpose of MyN = 1 (FSnotforallresult)
            Dim FSfriction As Double, FSend As Double, MyLprog As Double, Fstring As String
            Dim MyCodeInfo As New General_SoilCode
            MyCodeInfo.ResetCases(0)
            Dim ThisTieback As Tieback

            Dim UserCodeBackup As Integer

            ' SP.MyPlates is set to Nothing on every call, so any plate list the caller left on SP
            ' is gone after this sub.
            SP.MyPlates = Nothing
            FSfriction = 1.0
            FSend = 1.0
            UserCodeBackup = DS.Return_UserCodeIndex()
            If DS.Stages(MyN).UseMultipleCodes = True Or DS.Stages(MyN).SoilCode_Use = True Then
                If FSend <= 0 Then FSend = 1.0
            End If

            Dim ThisAtSoil As Soil = New Soil(False)
            Dim XP As Double, ZP As Double
            ' The tip lies a full pile length (free plus fixed) back along the pile axis, with
            ' Angle in degrees. For example, Angle 90 and a total length of 10 leave X unchanged
            ' and give ZP = Z - 10.
            XP = SP.X - (SP.Lfree + SP.Lfix) * System.Math.Cos(SP.Angle * Math.PI / 180)
            ZP = SP.Z - (SP.Lfree + SP.Lfix) * System.Math.Sin(SP.Angle * Math.PI / 180)
            ThisAtSoil = SoilAt_XYZ(MyN, XP, ZP, DS, MyB, MySoils, MyCodeInfo, True, DS.UseCustomLineMode, 0, False, P3)
            Dim UseTension As Boolean
            UseTension = False
            ' A negative axial force Fx counts as tension, which switches Return_FS_Shaft to its
            ' uplift factor.
            If RES.Fx(MyN) < 0 Then UseTension = True

            FSfriction = DS.Return_FS_Shaft(MyN, DS, False, SP.PileInstallMethod, UseTension, HA)
            FSend = DS.Return_FS_Bearing(MyN, DS, SP.PileInstallMethod, ThisAtSoil, HA)

            Dim MaxMesh As Integer
            If HA.RiskSettings.RiskMethod > 0 Then
                MyXL.Add_SimpleText("Safety factors determined by AS risk based method, 1/PHI")
            End If
            MyXL.Add_SimpleText("Calculate pile capacities for stage : " & DS.Stages(MyN).Name)


            MyXL.Add_SimpleEqual("FS", "SHAFT.RESISTANCE", Math.Round(FSfriction, 3), " (preliminary geotechnical)")
            MyXL.Add_SimpleEqual("FS", "BEARING.RESISTANCE", Math.Round(FSend, 3), " (geotechnical)")

            MaxMesh = 10
            ' One mesh segment per 0.25 length units. For example, Lfix + Lfree = 12.5 gives 50
            ' segments. CInt rounds to the nearest integer, with halves going to the even number.
            MaxMesh = CInt((SP.Lfix + SP.Lfree) / 0.25)

            If DS.ProjectInfo.UnitSystem > 1 Then
                ' In other unit systems the segment length is the ratio of the two length
                ' conversion factors, so the count follows the same physical spacing.
                MaxMesh = CInt((SP.Lfix + SP.Lfree) / ((UnitConvert(0).L / UnitConvert(DS.ProjectInfo.UnitSystem - 1).L)))
            End If

            Dim MyMeshPile As Integer = MaxMeshPile
            ' Install methods 3 and 4 get four times the usual upper limit on segments.
            If (SP.PileInstallMethod = 3) Or (SP.PileInstallMethod = 4) Then MyMeshPile = 4 * MyMeshPile
            ' The count is raised to at least minmeshPile and then capped at MyMeshPile. Because
            ' Min is applied last, the cap wins if the two limits cross.
            MaxMesh = Math.Min(MyMeshPile, Math.Max(MaxMesh, minmeshPile))

            ' A user-defined mesh replaces the computed and clamped count entirely.
            If DS.userMesh Then
                MaxMesh = DS.meshNpilePY
            End If


            ' An inactive stage only marks ResultsExist as False and leaves every other RES entry
            ' for MyN as it was.
            If RES.IsActive(MyN) Then

                ' Equations 2 and 7 need an SPT record. Without one the method drops to equation 1
                ' and the user is warned both in a dialog and in the report. Because HA is shared,
                ' the switch stays for later stages.
                If HA.BearingCapEquation = 2 Or HA.BearingCapEquation = 7 Then
                    If DS.SPTindex < 0 Then
                        MsgBox("SPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen", MsgBoxStyle.OkOnly, "RenveVo: Warning")
                        MyXL.Add_SimpleText("SPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen")
                        HA.BearingCapEquation = 1
                    End If
                End If
                If HA.BearingCapEquation = 3 Then
                    ' The CPT index must point inside P3.CPTlogs. A negative index, an index past
                    ' the end or an empty list all force equation 1.
                    If DS.CPTindex < 0 Or DS.CPTindex > P3.CPTlogs.Count - 1 Or P3.CPTlogs.Count = 0 Then
                        MsgBox("CPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen", MsgBoxStyle.OkOnly, "RenveVo: Warning")
                        MyXL.Add_SimpleText("CPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen")
                        HA.BearingCapEquation = 1
                    End If
                End If


                ' returns all parameters including bering/friction reducation factors that might be applied on code parameters of MyCodeInfo
                DS.Return_TempUserCode(MyN, UserCodeBackup, MyCodeInfo)


                ' For non-redundant piles whose code asks for it, the bearing FS is divided by the
                ' extra resistance factor. For example, FSend 2.0 with PHI 0.8 becomes 2.5. The
                ' shaft FS is left unchanged.
                If SP.IsNotRedundant Then
                    If MyCodeInfo.S(0).HasAdditionalPHIforNonRedundantPiles = True Then
                        MyXL.Add_SimpleText("Pile is nonredundant")
                        MyXL.Add_SimpleEqual(GREEK_PHI, "non-redundant", Math.Round(MyCodeInfo.S(0).PHI_NON_REDUNDANT_PILES, 3), " applied on bearing FS")
                        FSend = FSend * (1.0 / MyCodeInfo.S(0).PHI_NON_REDUNDANT_PILES)
                        MyXL.Add_SimpleEqual("FS", "BEARING.RESISTANCE", Math.Round(FSend, 3), " (geotechnical)")
                    End If
                End If

                ' The tip capacity uses the final bearing FS and stores its allowable value in
                ' RES.PallGEO(MyN). It must run before the stress points, which receive the same
                ' FS values.
                SetTipPlate_StrengthsNH(P3, MyN, DS.Stages(MyN), ThisTieback, SP, MyB, DS.Stages(MyN).Water, DS.ProjectInfo.UnitSystem, MySoils, MyCodeInfo, DS, FSend, FSfriction, RES.PallGEO(MyN), DS.UseCustomLineMode, False, HA, RES, PRED_Axial)
                ' Tip tension capacity is zeroed after the tip call, so the tip adds nothing to
                ' uplift resistance.
                RES.MyTipPlate.CAPGEOULT_TENS(MyN) = 0.0
                RES.MyTipPlate.CAPGEO_TENS(MyN) = 0.0
                ' The shaft is discretised into MaxMesh stress points stored in
                ' RES.StressPoints(MyN). OptionLimitSVEtoTopOfPile and PRED_SIDE pass straight
                ' through.
                SetAllStressPointsNH(P3, MyN, MyB, MaxMesh, MySoils, MyCodeInfo, DS, HA.UseSoilBonds, DS.UseCustomLineMode, 0, Fstring, RES.StressPoints(MyN), FSfriction, FSend, MyXL, SP, HA, RES, OptionLimitSVEtoTopOfPile, PRED_SIDE, False)

                ' The sign of Fx picks compression (1) or tension (-1) for the structural calls
                ' that take a direction.
                Dim ULStension As Integer = 1
                If RES.Fx(MyN) < 0 Then ULStension = -1

                ' The ultimate structural capacity is computed twice, once for the governing
                ' direction and once always in tension. Both use the ultimate steel code and
                ' timber code entry 1.
                RES.PultSTR(MyN) = AxialCapacityWithPileSTRcode_NH_ULT(SP, ULStension, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), MOD_SteelCodes.SteelCodes(DS.MySupportSteelCodeULT), DS.ProjectInfo, MOD_TimberDesign.TimberCodes(1), P3)

                RES.PultSTRtension(MyN) = AxialCapacityWithPileSTRcode_NH_ULT(SP, -1, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), MOD_SteelCodes.SteelCodes(DS.MySupportSteelCodeULT), DS.ProjectInfo, MOD_TimberDesign.TimberCodes(1), P3)

                If HA.UseMobAxialForSTRcheckAxial Then MyXL.Add_SimpleText("Preliminary structural pile capacities will be calculated next:")
                If HA.UseMobAxialForSTRcheckAxial Then MyXL.Add_SimpleText("Final structural capacities and stress checks to be determined from mobilized axial forces along pile at end.")
                ' A non-negative PileSTRcode means factors come from a building-code table.
                ' Otherwise the allowable structural capacity is the ultimate section capacity
                ' scaled by a stage or analysis factor.
                If HA.PileSTRcode >= 0 Then ' structural factors based on building code
                    MyXL.Add_SimpleText("Allowable stress factor selected according to building code: " & MOD_PileStrFactors.PileSTRCodes(HA.PileSTRcode).Decribe)
                    RES.PallSTR(MyN) = AxialCapacityWithPileSTRcode_NH(SP, MyN, ULStension, MOD_PileStrFactors.PileSTRCodes(HA.PileSTRcode), DS.ProjectInfo, MyXL, False, RES, HA, P3)
                    MyXL.Add_SimpleEqual("P", "DES.CAP.STR.1", Math.Round(RES.PallSTR(MyN), Project3D.GeneralInfo.RoundF), DS.ProjectInfo.UnitF)

                    RES.PallSTRtension(MyN) = AxialCapacityWithPileSTRcode_NH(SP, MyN, -1, MOD_PileStrFactors.PileSTRCodes(HA.PileSTRcode), DS.ProjectInfo, MyXL, False, RES, HA, P3)
                Else ' pile structural capacities based on multiplies of structural capacity to safety factors


                    Dim FSstr As Double = 1.0
                    ' FSstr starts as the reciprocal of the analysis structural allowable ratio.
                    ' For example, AllSTR 0.5 gives FSstr 2.0.
                    FSstr = 1.0 / HA.MyTB.AllSTR
                    ' A user tieback structural factor applies only when the wall factor is off.
                    ' Its value is inverted in the same way as AllSTR.
                    If DS.Stages(MyN).Use_UserTiebackSTRFS And DS.Stages(MyN).UseWallFS = False Then
                        FSstr = 1.0 / DS.Stages(MyN).FS_TiebackSTR
                        MyXL.Add_SimpleEqual("Safety factor for structural design FS", "STR", Math.Round(FSstr, 3), " with ultimate codes, based on " & GREEK_ALPHA & "= " & Math.Round(DS.Stages(MyN).FS_TiebackSTR, 3))
                    End If
                    ' The wall factor is checked last and so overrides both earlier choices. It is
                    ' used directly, without inversion.
                    If DS.Stages(MyN).UseWallFS = True Then
                        FSstr = DS.Stages(MyN).FS_STR_Wall
                        MyXL.Add_SimpleEqual("Safety factor for structural design FS", "STR", Math.Round(FSstr, 3), " used with ultimate codes only")
                    End If


                    RES.PallSTR(MyN) = AxialCapacityWithPileSTRcode_NH_DES(SP, ULStension, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex), DS.ProjectInfo, MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex), True, FSstr, P3)
                    ' MyLprog is only the reciprocal of FSstr, reported as the design stress
                    ' factor.
                    MyLprog = 1.0 / FSstr
                    MyXL.Add_SimpleEqual(GREEK_ALPHA, "DES.STR", Math.Round(MyLprog, 3), " design stress factor for structural section.")
                    RES.PallSTRtension(MyN) = AxialCapacityWithPileSTRcode_NH_DES(SP, -1, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex), DS.ProjectInfo, MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex), True, FSstr, P3)
                End If
                If HA.UseMobAxialForSTRcheckAxial Then MyXL.Add_SimpleText("End of preliminary structural capacity calculations.")


                ' Each governing capacity is the smaller of the structural and geotechnical values
                ' for the same case.
                RES.Pall(MyN) = Math.Min(RES.PallSTR(MyN), RES.PallGEO(MyN))
                RES.Pult(MyN) = Math.Min(RES.PultSTR(MyN), RES.PultGEO(MyN))
                RES.PallTension(MyN) = Math.Min(RES.PallSTRtension(MyN), RES.PallGEOtension(MyN))
                RES.PultTension(MyN) = Math.Min(RES.PultSTRtension(MyN), RES.PultGEOtension(MyN))

                RES.ResultsExist(MyN) = True

            Else
                RES.ResultsExist(MyN) = False

            End If


        End Sub


        ''' <summary>
        ''' Follows the same steps as CalculateCapacities_NH with these differences. It recomputes
        ''' the fixed length and uses a stone-column tip routine. It runs a settlement pass on the
        ''' stress points. It takes the geotechnical capacities as the final and structural results.
        ''' </summary>
        Public Sub CalculateCapacities_StoneColumn(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef HP() As Helical_Anchor, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyXL As MyXML_Result, ByRef HA As Helical_Analysis_Settings, ByRef SP As Helical_Pile, ByRef RES As HelicalPileResults, ByRef OptionLimitSVEtoTopOfPile As Boolean, Optional ByRef PRED_Axial As Double = 1.0, Optional ByRef PRED_SIDE As Double = 1.0)


            ' Calculate capacity of pile : MyN (if purpose of MyN = 1 (FSnotforallresult)
            Dim FSfriction As Double, FSend As Double, MyLprog As Double, Fstring As String
            Dim MyCodeInfo As General_SoilCode = New General_SoilCode
            MyCodeInfo.ResetCases(0)
            Dim ThisTieback As Tieback

            Dim UserCodeBackup As Integer
            SP.MyPlates = Nothing
            FSfriction = 1.0
            FSend = 1.0
            UserCodeBackup = DS.Return_UserCodeIndex()
            If DS.Stages(MyN).UseMultipleCodes = True Or DS.Stages(MyN).SoilCode_Use = True Then
                If FSend <= 0 Then FSend = 1.0
            End If

            Dim ThisAtSoil As Soil = New Soil(False)
            Dim XP As Double, ZP As Double
            XP = SP.X - (SP.Lfree + SP.Lfix) * System.Math.Cos(SP.Angle * Math.PI / 180)
            ZP = SP.Z - (SP.Lfree + SP.Lfix) * System.Math.Sin(SP.Angle * Math.PI / 180)
            ThisAtSoil = SoilAt_XYZ(MyN, XP, ZP, DS, MyB, MySoils, MyCodeInfo, True, DS.UseCustomLineMode, 0, False, P3)
            Dim UseTension As Boolean
            UseTension = False
            If RES.Fx(MyN) < 0 Then UseTension = True

            FSfriction = DS.Return_FS_Shaft(MyN, DS, False, SP.PileInstallMethod, UseTension, HA)
            FSend = DS.Return_FS_Bearing(MyN, DS, SP.PileInstallMethod, ThisAtSoil, HA)

            Dim MaxMesh As Integer

            MyXL.Add_SimpleText("Calculate stone column capacities for stage : " & DS.Stages(MyN).Name)
            MyXL.Add_SimpleEqual("FS", "SHAFT.RESISTANCE", Math.Round(FSfriction, 3), " (preliminary geotechnical)")
            MyXL.Add_SimpleEqual("FS", "BEARING.RESISTANCE", Math.Round(FSend, 3), " (geotechnical)")

            MaxMesh = 10
            ' The fixed length is rebuilt from the total length minus the free length, floored at
            ' zero, and written back into SP before the mesh is sized.
            SP.Lfix = Math.Max(SP.GetLength() - SP.Lfree, 0)
            MaxMesh = CInt((SP.Lfix + SP.Lfree) / 0.25)


            If DS.ProjectInfo.UnitSystem > 1 Then
                MaxMesh = CInt((SP.Lfix + SP.Lfree) / ((UnitConvert(0).L / UnitConvert(DS.ProjectInfo.UnitSystem - 1).L)))
            End If


            ' Unlike the pile case, no install method raises the segment cap.
            MaxMesh = Math.Min(MaxMeshPile, Math.Max(MaxMesh, minmeshPile))
            If DS.userMesh Then
                MaxMesh = DS.meshNpilePY
            End If

            ' For model type 1 the FEM element count on SP sets the mesh, overriding even a user
            ' mesh.
            If DS.ModelType = 1 Then MaxMesh = SP.nfFEM


            If RES.IsActive(MyN) Then

                If HA.BearingCapEquation = 2 Or HA.BearingCapEquation = 7 Then
                    If DS.SPTindex < 0 Then
                        MsgBox("SPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen", MsgBoxStyle.OkOnly, "RenveVo: Warning")
                        MyXL.Add_SimpleText("SPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen")
                        HA.BearingCapEquation = 1
                    End If
                End If
                If HA.BearingCapEquation = 3 Then
                    If DS.CPTindex < 0 Or DS.CPTindex > P3.CPTlogs.Count - 1 Or P3.CPTlogs.Count = 0 Then
                        MsgBox("CPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen", MsgBoxStyle.OkOnly, "RenveVo: Warning")
                        MyXL.Add_SimpleText("CPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen")
                        HA.BearingCapEquation = 1
                    End If
                End If


                ' returns all parameters including bering/friction reducation factors that might be applied on code parameters of MyCodeInfo
                DS.Return_TempUserCode(MyN, UserCodeBackup, MyCodeInfo)


                If SP.IsNotRedundant Then
                    If MyCodeInfo.S(0).HasAdditionalPHIforNonRedundantPiles = True Then
                        MyXL.Add_SimpleText("Pile is nonredundant")
                        MyXL.Add_SimpleEqual(GREEK_PHI, "non-redundant", Math.Round(MyCodeInfo.S(0).PHI_NON_REDUNDANT_PILES, 3), " applied on bearing FS")
                        FSend = FSend * (1.0 / MyCodeInfo.S(0).PHI_NON_REDUNDANT_PILES)
                        MyXL.Add_SimpleEqual("FS", "BEARING.RESISTANCE", Math.Round(FSend, 3), " (geotechnical)")
                    End If
                End If

                ' A stone-column tip routine takes the place of the pile one. It still writes the
                ' allowable geotechnical value to RES.PallGEO(MyN).
                SetTipPlate_StrengthsStoneC(P3, MyN, DS.Stages(MyN), ThisTieback, SP, MyB, DS.Stages(MyN).Water, DS.ProjectInfo.UnitSystem, MySoils, MyCodeInfo, DS, FSend, FSfriction, RES.PallGEO(MyN), DS.UseCustomLineMode, False, HA, RES, PRED_Axial)
                RES.MyTipPlate.CAPGEOULT_TENS(MyN) = 0.0
                RES.MyTipPlate.CAPGEO_TENS(MyN) = 0.0
                SetAllStressPointsNH(P3, MyN, MyB, MaxMesh, MySoils, MyCodeInfo, DS, HA.UseSoilBonds, DS.UseCustomLineMode, 0, Fstring, RES.StressPoints(MyN), FSfriction, FSend, MyXL, SP, HA, RES, OptionLimitSVEtoTopOfPile, PRED_SIDE, False)

                'calculate load sharing stone column settlement :
                Dim AverageColumnSpcaing As Double = 6 ' ft
                ' Outside the base unit system, spacing is three times Pref of the second soil in
                ' MySoils, so that list needs at least two entries.
                If P3.GeneralInfo.UnitSystem > 1 Then
                    AverageColumnSpcaing = MySoils(1).Pref * 3
                End If
                Dim UNITweight As Double = 0.35
                Dim loadanalysis As MOD_StoneColumnAnalyzer.StoneColumnAnalyzer = New MOD_StoneColumnAnalyzer.StoneColumnAnalyzer()
                ' The selector is the constant 0, so only the first settlement routine runs. It
                ' works on the stress points just built by SetAllStressPointsNH.
                Select Case 0
                    Case 0
                        loadanalysis.ColumnSettlementForStressPoints_DK(MyN, RES.StressPoints(MyN), DS.ProjectInfo, UNITweight, AverageColumnSpcaing, MySoils)
                    Case 1
                        loadanalysis.ColumnSettlementForStressPoints(MyN, RES.StressPoints(MyN), DS.ProjectInfo, UNITweight, AverageColumnSpcaing, MySoils)
                End Select


                Dim ULStension As Integer = 1
                If RES.Fx(MyN) < 0 Then ULStension = -1

                ' The ultimate structural capacities are computed here, but PultSTR is replaced by
                ' the geotechnical value below. Only PultSTRtension keeps its structural result.
                RES.PultSTR(MyN) = AxialCapacityWithPileSTRcode_NH_ULT(SP, ULStension, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), MOD_SteelCodes.SteelCodes(DS.MySupportSteelCodeULT), DS.ProjectInfo, MOD_TimberDesign.TimberCodes(1), P3)

                RES.PultSTRtension(MyN) = AxialCapacityWithPileSTRcode_NH_ULT(SP, -1, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), MOD_SteelCodes.SteelCodes(DS.MySupportSteelCodeULT), DS.ProjectInfo, MOD_TimberDesign.TimberCodes(1), P3)


                If HA.UseMobAxialForSTRcheckAxial Then MyXL.Add_SimpleText("End of preliminary structural capacity calculations.")

                ' Geotechnical values become the governing values and also overwrite the
                ' structural allowable and ultimate entries.
                RES.Pall(MyN) = RES.PallGEO(MyN)
                RES.Pult(MyN) = RES.PultGEO(MyN)
                RES.PallSTR(MyN) = RES.PallGEO(MyN)
                RES.PultSTR(MyN) = RES.PultGEO(MyN)
                ' Tension capacities are fixed at 0.1 rather than computed.
                RES.PallTension(MyN) = 0.1
                RES.PultTension(MyN) = 0.1
                RES.ResultsExist(MyN) = True

            Else
                RES.ResultsExist(MyN) = False

            End If
        End Sub
#End Region '       CAPACITY   ***************************************************

    End Class

End Module
