' Works out allowable and ultimate axial pile capacities for each stage of a design section.
' CalculateSupportCapacities and CalculateSupportCapacitiesDepthAnalysis first clear the
' depth-result arrays in RES. The first then calls CalculateCapacitiesBase; the second sends the
' work to a depth-analysis routine chosen by pile type. CalculateCapacitiesBase sizes the
' per-stage XML reports and the result arrays, places the helical plates, computes unbraced
' lengths, and then runs one capacity routine per stage, chosen by pile type.
' CalculateCapacities_Helical builds the safety factors and the geotechnical and structural
' strengths, then stores the lesser of each pair in RES. CalculateCapacitiesForTorque takes the
' same helical path for stage 0 only, with soil bonds turned off.
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Helical
Imports HelixPile.MoDGraph
Imports HelixPile.MODgeneral
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODsoils
Imports HelixPile.MODwater
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_BoundaryClass
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.MOD_PileStrFactors
Imports HelixPile.MOD_XmlResults
Imports DeepEX_FDN
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MoDSoilPlots
Imports HelixPile.MOD_Wall_Section
Imports HelixPile.MOD_HelicalPileResults
Imports STR_ENG
Imports HelixPile.MOD_PileProfile
Imports HelixPile.MOD_Tiebacks
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_3D_Project
Imports DeepEXMULTI2D

Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Wraps the single settings object in a list. CalculateCapacitiesBase clamps its stage
        ''' index into that list, so every stage uses HA, provided the section reports a stage count
        ''' of zero or more. No prediction lists are passed, so the per-stage factors keep their
        ''' defaults.
        ''' </summary>
        Public Sub CalculateSupportCapacities(ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef tempSoils As List(Of Soil), ByRef MyXL() As MyXML_Result, ByRef RES As HelicalPileResults, ByRef MyB As Boring, ByRef nStages As Integer, ByRef HA As Helical_Analysis_Settings, ByRef OptionLimitSVEtopOfPile As Boolean, ByRef p3 As Project3D_Deep, ByVal OptIncludeExternalRC As Boolean, Optional RedimResults As Boolean = True)

            ' Clears the depth-analysis arrays so that curves left by an earlier depth run are not
            ' kept next to these stage results.
            RES.FdepthCOMP = Nothing
            RES.FdepthCOMP_ULT = Nothing
            RES.FdepthTEN = Nothing
            RES.FdepthTEN_ULT = Nothing
            RES.Zdepth = Nothing
            Dim HAList As New List(Of Helical_Analysis_Settings)
            HAList.Add(HA)
            CalculateCapacitiesBase(p3, DS, p3.HelicalAnchors, MyB, tempSoils, MyXL, SP, RES, nStages, HAList, OptionLimitSVEtopOfPile, OptIncludeExternalRC, Nothing, Nothing, RedimResults)
        End Sub

        ''' <summary>
        ''' HA must hold at least one entry, because only HA(0) supplies the maximum depth and the
        ''' depth step. Pile types not listed below leave RES with cleared depth arrays and nothing
        ''' else.
        ''' </summary>
        Public Sub CalculateSupportCapacitiesDepthAnalysis(ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef tempSoils As List(Of Soil), ByRef MyXL() As MyXML_Result, ByRef RES As HelicalPileResults, ByRef MyB As Boring, ByRef nStages As Integer, ByRef HA As List(Of Helical_Analysis_Settings), ByRef MyAxLoads As LoadGroup, ByRef OptionLimitSVEtopOfPile As Boolean, ByRef P3 As Project3D_Deep, ByRef MyTrapLoads As TrapLoadGroup, ByVal OptIncludeExternalRC As Boolean)

            RES.FdepthCOMP = Nothing
            RES.FdepthCOMP_ULT = Nothing
            RES.FdepthTEN = Nothing
            RES.FdepthTEN_ULT = Nothing
            RES.Zdepth = Nothing
            Select Case SP.GeneralType

                Case Pile_Type.Helical
                    ' Only the helical routine receives OptIncludeExternalRC. Driven piles and
                    ' stone columns share the NH routine, which takes no such flag.
                    CalculateSupportCapacityDepthAnalysis(tempSoils, SP, HA(0).MaxDepth, HA(0).DeltaDepth, RES, HA, DS, MyAxLoads, OptionLimitSVEtopOfPile, P3, MyTrapLoads, OptIncludeExternalRC)


                Case Pile_Type.Driven
                    CalculateSupportCapacityDepthAnalysisNH(tempSoils, SP, HA(0).MaxDepth, HA(0).DeltaDepth, RES, HA, DS, MyAxLoads, OptionLimitSVEtopOfPile, P3, MyTrapLoads)

                Case Pile_Type.StoneColumn
                    CalculateSupportCapacityDepthAnalysisNH(tempSoils, SP, HA(0).MaxDepth, HA(0).DeltaDepth, RES, HA, DS, MyAxLoads, OptionLimitSVEtopOfPile, P3, MyTrapLoads)


            End Select

        End Sub


        ''' <summary>
        ''' Stage settings are indexed by Math.Min(I, nstageMax), so any stage past the end of HA
        ''' reuses the last entry. For example, with 3 settings and 5 stages, nstageMax =
        ''' Math.Min(2, 5) = 2, and stages 2 to nST all use HA(2).
        ''' </summary>
        Public Sub CalculateCapacitiesBase(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef HP() As Helical_Anchor, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyXL() As MyXML_Result, ByRef SP As Helical_Pile, ByRef RES As HelicalPileResults, ByRef nST As Integer, ByRef HA As List(Of Helical_Analysis_Settings), ByVal OptionLimitSVEtoTopOfPile As Boolean, ByVal OptIncludeExternalRC As Boolean, Optional ByRef PRED_Axial1 As List(Of Double) = Nothing, Optional ByRef PRED_SIDE1 As List(Of Double) = Nothing, Optional RedimMyResults As Boolean = True)
            Dim nST1 As Integer = nST
            Dim nstageMax As Integer = Math.Min(HA.Count - 1, DS.GetNumberOfStages)

            Dim I As Integer
            ' MyXL is passed ByRef, so the caller receives this new array of nST1 + 1 empty
            ' reports, one per stage from 0 to nST1.
            ReDim MyXL(nST1)
            For I = 0 To nST1
                MyXL(I) = New MyXML_Result
            Next I

            ' Stays -1 for non-helical piles, so the results are sized with no plate entries.
            Dim UBOUND_PLATES As Integer = -1

            If SP.IsHelical = True Then
                ' Plate positions must exist before MyPlates can be measured here and before the
                ' stage capacity routines run.
                SP.GeneratePlatePositions(OptIncludeExternalRC, P3.HelicalAnchors)
                UBOUND_PLATES = SP.MyPlates.GetUpperBound(0)
            End If

            ' When RedimMyResults is False, the existing RES arrays are reused, so they must
            ' already cover stages 0 to nST.
            If RedimMyResults Then
                RES.Redim_ResultsNstages(nST, True, UBOUND_PLATES)
            End If

            CalculateUnbracedLengths(DS, nST, SP, RES)
            ' PileWeight is zeroed once, before the stage loop rather than inside it.
            SP.PileWeight = 0.0

            Dim PredicatAxialTemp As Double
            Dim PredicatSideTemp As Double

            Select Case SP.GeneralType

                Case Pile_Type.Helical
                    For I = 0 To nST1
                        ' Prediction factors default to 1.0. A supplied list is read at index I,
                        ' so it needs at least nST1 + 1 entries.
                        PredicatAxialTemp = 1.0
                        PredicatSideTemp = 1.0

                        If Not PRED_Axial1 Is Nothing Then
                            PredicatAxialTemp = PRED_Axial1(I)
                        End If

                        If Not PRED_SIDE1 Is Nothing Then
                            PredicatSideTemp = PRED_SIDE1(I)
                        End If

                        ' Corrosion thickness is computed only when that stage's settings ask for
                        ' design life, and it runs before the capacity call for the same stage.
                        If HA(Math.Min(I, nstageMax)).ExamineDesignLife Then
                            CalculateCorrosionThickness(I, HP(SP.Index), HA(Math.Min(I, nstageMax)), SP, RES)
                        End If
                        CalculateCapacities_Helical(P3, DS, SP, HA(Math.Min(I, nstageMax)), I, HP, MyB, MySoils, MyXL(I), RES, OptionLimitSVEtoTopOfPile, False, PredicatAxialTemp, PredicatSideTemp)

                    Next I

                Case Pile_Type.Driven
                    For I = 0 To nST1
                        PredicatAxialTemp = 1.0
                        PredicatSideTemp = 1.0

                        If Not PRED_Axial1 Is Nothing Then
                            PredicatAxialTemp = PRED_Axial1(I)
                        End If

                        If Not PRED_SIDE1 Is Nothing Then
                            PredicatSideTemp = PRED_SIDE1(I)
                        End If
                        CalculateCapacities_NH(P3, DS, I, HP, MyB, MySoils, MyXL(I), HA(Math.Min(I, nstageMax)), SP, RES, OptionLimitSVEtoTopOfPile, PredicatAxialTemp, PredicatSideTemp)

                    Next I

                Case Pile_Type.StoneColumn
                    For I = 0 To nST1
                        Dim PredicatAxialTemp1 As Double = 1.0
                        ' For stone columns the side value defaults to 0.02 instead of 1.0, and it
                        ' is passed as the last argument of the stone-column routine.
                        Dim PredicatHPidE As Double = 0.02

                        If Not PRED_Axial1 Is Nothing Then
                            PredicatAxialTemp1 = PRED_Axial1(I)
                        End If

                        If Not PRED_SIDE1 Is Nothing Then
                            PredicatHPidE = PRED_SIDE1(I)
                        End If
                        CalculateCapacities_StoneColumn(P3, DS, I, HP, MyB, MySoils, MyXL(I), HA(Math.Min(I, nstageMax)), SP, RES, OptionLimitSVEtoTopOfPile, PredicatAxialTemp1, PredicatHPidE)


                    Next I

            End Select


        End Sub
        ''' <summary>
        ''' Runs a single-stage helical check. Plates are placed without external RC, and the plate
        ''' count comes from the module-level HelicalAnchors array rather than from P3. Every result
        ''' goes to stage index 0.
        ''' </summary>
        Public Sub CalculateCapacitiesForTorque(ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef HP() As Helical_Anchor, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef RES As HelicalPileResults, ByVal OptionLimitSVEtoTopOfPile As Boolean)
            Dim UBOUND_PLATES As Integer = -1

            If SP.IsHelical = True Then
                SP.GeneratePlatePositions(False, P3.HelicalAnchors)
                UBOUND_PLATES = HelicalAnchors(SP.Index).GetNumberOfPlates - 1
            End If

            ' The stage upper bound must be read before Redim_ResultsNstages shrinks RES to one
            ' stage. The unbraced lengths are then computed with that earlier count.
            Dim nST1 = RES.IsActive.GetUpperBound(0)

            RES.Redim_ResultsNstages(0, True, UBOUND_PLATES)
            CalculateUnbracedLengths(DS, nST1, SP, RES)

            ' Corrosion thickness is always computed here, whether or not HA.ExamineDesignLife is
            ' set.
            CalculateCorrosionThickness(0, HP(SP.Index), HA, SP, RES)
            ' Report output goes to a temporary object that is not returned, so the torque check
            ' writes nothing to the stage reports.
            Dim MyXLtemp As New MyXML_Result
            CalculateCapacities_Helical(P3, DS, SP, HA, 0, HP, MyB, MySoils, MyXLtemp, RES, OptionLimitSVEtoTopOfPile, True)


        End Sub

        Public Sub CalculateCapacities_Helical(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef MyN As Integer, ByRef HP() As Helical_Anchor, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyXL As MyXML_Result, ByRef RES As HelicalPileResults, ByVal OptionLimitSVEtoTopOfPile As Boolean, Optional ByVal IsExaminingTorque As Boolean = False, Optional ByRef PRED_Axial As Double = 1.0, Optional ByRef PRED_SIDE As Double = 1.0)

            Dim PlateBearing As Tieback

            Dim allSoilCodeCases As New General_SoilCode
            allSoilCodeCases.ResetCases(0)

            Dim UserCode As Integer
            Dim fsshaftStr As Double = 1.0
            Dim fsTipStr As Double = 1.0

            Dim UseSoilBondPiles As Boolean
            Dim AllowableCapacityReponse As String

            UserCode = DS.Return_UserCodeIndex
            If DS.Stages(MyN).UseMultipleCodes Or DS.Stages(MyN).SoilCode_Use Then
                If fsTipStr <= 0.0 Then fsTipStr = 1.0
            End If

            ' The shaft factor depends on whether the shaft is grouted. Both factors come from the
            ' section for stage MyN.
            Dim fsShaft1 As Double = DS.Return_FS_ShaftHelical(MyN, DS, SP.ShaftIsGrouted, HA)
            Dim fstip As Double = DS.Return_FS_BearingHelical(MyN, DS, HA)

            MyXL.Add_SimpleText("Calculate pile capacities for stage : " & DS.Stages(MyN).Name)

            MyXL.Add_SimpleEqual("FS", "SHAFT.RESISTANCE", CStr(Math.Round(fsShaft1, 3)), " (geotechnical)")
            MyXL.Add_SimpleEqual("FS", "BEARING.RESISTANCE", CStr(Math.Round(fstip, 3)), " (geotechnical)")

            UseSoilBondPiles = True
            ' With soil bonds off, plate strengths are computed without them during torque checks.
            If IsExaminingTorque Then UseSoilBondPiles = False
            Dim nST As Integer = 10

            ' Sets one mesh segment per 0.25 length units of total pile length. For example, Lfix
            ' 6 + Lfree 4 = 10 gives 40 segments. In the other unit systems the 0.25 step is
            ' scaled by the ratio of the unit length factors.
            nST = CInt((SP.Lfix + SP.Lfree) / 0.25)

            If DS.ProjectInfo.UnitSystem > 1 Then
                nST = CInt((SP.Lfix + SP.Lfree) / (0.25 * UnitConvert(0).L / UnitConvert(DS.ProjectInfo.UnitSystem - 1).L))
            End If
            ' The count is clamped between minmeshPile and MaxMeshPile. A user mesh replaces it
            ' entirely, with no clamping.
            nST = Math.Min(MaxMeshPile, Math.Max(nST, minmeshPile))

            If DS.userMesh = True Then
                nST = DS.meshNpilePY
            End If

            ' Inactive stages compute nothing and only mark ResultsExist as False.
            If (RES.IsActive(MyN)) = True Then
                ' Equations 2 and 7 need an SPT record. Because HA is ByRef, switching to equation
                ' 1 lasts for later stages and for the caller, and the modal message appears only
                ' on the first stage that finds the problem.
                If (HA.BearingCapEquation = 2 Or HA.BearingCapEquation = 7) And DS.SPTindex < 0 Then
                    MsgBox("SPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen",, "DeepEX: Warning")
                    MyXL.Add_SimpleText("SPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen")
                    HA.BearingCapEquation = 1
                End If
                ' Equation 3 needs a CPT index that lies inside the module-level Project3D.CPTlogs
                ' list, not one inside P3.
                If HA.BearingCapEquation = 3 And Not (DS.CPTindex >= 0 And (DS.CPTindex <= Project3D.CPTlogs.Count - 1) And Project3D.CPTlogs.Count <> 0) Then
                    MsgBox("CPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen",, "DeepEX: Warning")
                    MyXL.Add_SimpleText("CPT Record not defined for design section: " & DS.Name & ", analysis method switched to Meyerhoff/Hansen")
                    HA.BearingCapEquation = 1
                End If

                ' Fills allSoilCodeCases for this stage. S(0) is read from it just below.
                DS.Return_TempUserCode(MyN, UserCode, allSoilCodeCases)

                If SP.IsNotRedundant And allSoilCodeCases.S(0).HasAdditionalPHIforNonRedundantPiles Then
                    MyXL.Add_SimpleText("Pile is nonredundant")
                    MyXL.Add_SimpleEqual(GREEK_PHI, "non-redundant", CStr(Math.Round(allSoilCodeCases.S(0).PHI_NON_REDUNDANT_PILES, 3)), " applied on bearing FS")
                    ' Only the bearing factor is divided by the non-redundancy phi. For example,
                    ' phi 0.8 turns fstip 2.0 into 2.5, while fsShaft1 stays the same.
                    fstip *= 1 / allSoilCodeCases.S(0).PHI_NON_REDUNDANT_PILES
                    MyXL.Add_SimpleEqual("FS", "BEARING.RESISTANCE", CStr(Math.Round(fstip, 3)), " (geotechnical)")
                End If

                If SP.IsHelical Then
                    ' Plate strengths are computed first, then stress points along the shaft. Both
                    ' use the factors adjusted above and write to the geotechnical results for
                    ' stage MyN.
                    SetPlate_Strengths(MyN, DS.Stages(MyN), HP(SP.Index), PlateBearing, SP, MyB, DS.Stages(MyN).Water, DS.ProjectInfo.UnitSystem, MySoils, allSoilCodeCases, DS, fstip, fsShaft1, RES.PallGEO(MyN), DS.UseCustomLineMode, False, SP, HA, RES, P3, UseSoilBondPiles)
                    SetAllStressPoints(P3, MyN, MyB, nST, MySoils, allSoilCodeCases, DS, HA.UseSoilBonds, DS.UseCustomLineMode, False, AllowableCapacityReponse, RES.StressPoints(MyN), fsShaft1, fstip, MyXL, SP, HA, RES, OptionLimitSVEtoTopOfPile, IsExaminingTorque)
                Else
                    ' Non-helical piles use the NH routines. The tip call gets a fixed factor of
                    ' 1.0, and the stress points get PRED_SIDE.
                    SetTipPlate_StrengthsNH(P3, MyN, DS.Stages(MyN), PlateBearing, SP, MyB, DS.Stages(MyN).Water, DS.ProjectInfo.UnitSystem, MySoils, allSoilCodeCases, DS, fstip, fsShaft1, RES.PallGEO(MyN), DS.UseCustomLineMode, False, HA, RES, 1.0)

                    SetAllStressPointsNH(P3, MyN, MyB, nST, MySoils, allSoilCodeCases, DS, HA.UseSoilBonds, DS.UseCustomLineMode, False, AllowableCapacityReponse, RES.StressPoints(MyN), fsShaft1, fstip, MyXL, SP, HA, RES, OptionLimitSVEtoTopOfPile, PRED_SIDE, False)
                End If

                Dim STRFS As Double
                ' A building code, when one is selected, supplies the design stress factor.
                ' Otherwise the tieback default applies, and a user value set for the stage
                ' replaces it.
                If HA.PileSTRcode >= 0 Then
                    MyXL.Add_SimpleText("Allowable stress factor selected according to building code: " & PileSTRCodes(HA.PileSTRcode).Decribe)
                    With PileSTRCodes(HA.PileSTRcode)
                        STRFS = .ReturnDesignAlpha(1, DS.ProjectInfo, HP(SP.Index).Fy, SP, HP(SP.Index).Dp, 2, False, "f", "y", MyXL)
                    End With
                Else
                    STRFS = HA.MyTB.AllSTR
                    If DS.Stages(MyN).Use_UserTiebackSTRFS Then
                        STRFS = DS.Stages(MyN).FS_TiebackSTR
                    End If
                End If

                MyXL.Add_SimpleEqual(GREEK_ALPHA, "DES.STR", CStr(Math.Round(STRFS, 3)), " design stress factor for structural section.")


                MyXL.Add_SimpleEqual("Q", "y.Shaft", Math.Round(HP(SP.Index).Qshaft, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF & ", shaft yield strength (without buckling)")
                MyXL.Add_SimpleEqual("Q", "ULT.Shaft", Math.Round(HP(SP.Index).QuT, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF & ", shaft ultimate strength (without buckling)")

                RES.PultSTR(MyN) = HP(SP.Index).Qshaft
                ' The structural allowable is the smaller of yield times alpha and ultimate times
                ' alpha times 5/6. For example, Qshaft 100, QuT 150 and alpha 0.6 give 60 and 75,
                ' so PallSTR is 60.
                RES.PallSTR(MyN) = Math.Min(HP(SP.Index).Qshaft * STRFS, HP(SP.Index).QuT * STRFS * 0.5 / 0.6)

                'Structural resistance dem/cap ratios

                MyXL.Add_TwoParameterMultiply("P", "DES.CAP.STR.1", "Q", "y.Shaft", GREEK_ALPHA, "DES.STR", Math.Round(HP(SP.Index).Qshaft * STRFS, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                MyXL.Add_TwoParameterMultiply("P", "DES.CAP.STR.2", "Q", "ULT.Shaft", "0.833 " & GREEK_ALPHA, "DES.STR", Math.Round(HP(SP.Index).QuT * STRFS * 0.5 / 0.6, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF & " (0.833 =5/6 approximate adjustment)")
                MyXL.Add_TwoParameterMinComma("P", "DES.CAP.STR", "P", "DES.CAP.STR.1", "P", "DES.CAP.STR.2", Math.Round(RES.PallSTR(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)

                If HA.ExamineDesignLife Then
                    ' Runs after the structural values are set and before they are combined below.
                    CalculateCapacityDueToCorrosion(MyN, HP(SP.Index), MyXL, RES)
                End If


                ' The governing capacity is the lesser of the structural and geotechnical values.
                ' Tension structural values are copied from compression, so tension differs only
                ' through the geotechnical tension results.
                RES.Pall(MyN) = Math.Min(RES.PallSTR(MyN), RES.PallGEO(MyN))
                RES.Pult(MyN) = Math.Min(RES.PultSTR(MyN), RES.PultGEO(MyN))
                RES.PultSTRtension(MyN) = RES.PultSTR(MyN)
                RES.PallSTRtension(MyN) = RES.PallSTR(MyN)
                RES.PallTension(MyN) = Math.Min(RES.PallSTRtension(MyN), RES.PallGEOtension(MyN))
                RES.PultTension(MyN) = Math.Min(RES.PultSTRtension(MyN), RES.PultGEOtension(MyN))
                RES.ResultsExist(MyN) = True

            Else
                RES.ResultsExist(MyN) = False

            End If

        End Sub


    End Class
End Module
