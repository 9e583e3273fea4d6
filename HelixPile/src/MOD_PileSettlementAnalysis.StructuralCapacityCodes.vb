' Checks a pile's structural capacity against steel and pile design codes and writes the working
' equations into report buffers of type MyXML_Result. The stage-level routine takes one load stage
' through a fixed order: build the steel beam, set the axial load, run an area check, apply any
' LRFD load factor, set the beam check options, run the combined code check, compute the ultimate
' capacity and then check mechanical strength. The stress-point routines repeat the combined check
' at each elevation in STRP.PYpileRES, choosing the path by SP.GeneralType, and can copy the
' governing point's equations into the stage report. All routines share per-stage arrays in RES
' indexed by MyN and per-point entries in STRP.PYpileRES.
Option Strict Off
Option Explicit On

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        Public Sub CalculateStructuralCapacityWithCodes(ByRef MyN As Integer, ByRef SP As Helical_Pile, ByRef DS As DesignSection, ByRef H() As Helical_Anchor,
        ByRef MyXL As MyXML_Result, ByRef MyAxlLoads As LoadGroup, ByRef RES As HelicalPileResults, ByRef HA As Helical_Analysis_Settings)


            ' Filled by PassLoadToBeamLoad and, for LRFD, scaled later; its axial force P feeds
            ' both the area check and the code checks.
            Dim Mz0 As BeamLoad
            Dim MyBeamCheck As Beam_Check
            Dim MySteelBeam As SteelBeam
            Dim BeamDescription As String
            Dim CodeUsedForCapacity As Integer

            ' The steel beam properties come from the anchor at SP.Index for this stage and must
            ' be set before either code analysis below.
            PassToSteelBeam(MySteelBeam, H(SP.Index), MyN, RES, SP)

            ' A positive total means compression; zero or negative goes to the tension branch,
            ' which passes True to PassLoadToBeamLoad.
            If MyAxlLoads.TotalLoadZcomp(MyN) > 0 Then
                With MyXL
                    .Add_SimpleText("Pile is in compression for stage " & MyN)
                    .Add_SimpleEqual("F", "comp", Math.Round(MyAxlLoads.TotalLoadZcomp(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                    PassLoadToBeamLoad(MyAxlLoads, Mz0, MyN, False)
                End With
            Else
                With MyXL
                    .Add_SimpleText("Pile is in tension for stage " & MyN)
                    ' Negated so the reported tension force is positive.
                    .Add_SimpleEqual("F", "tension", Math.Round(-MyAxlLoads.TotalLoadZcomp(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                    PassLoadToBeamLoad(MyAxlLoads, Mz0, MyN, True)
                End With
            End If

            ' DESIGN STRUCTURAL CAPACITY
            If RES.PallSTR(MyN) > 0 Then
                ' The area check uses the load before any LRFD factor, taken as an absolute value,
                ' so tension and compression both give a positive ratio. Example: P = 120 and
                ' PallSTR = 100 give 1.2, which triggers the warning below.
                RES.StressCheckSTRcomp(MyN) = Math.Abs(Mz0.P) / RES.PallSTR(MyN)
                With MyXL
                    .Add_TwoParameterFractionExtended("Stress check STR", "basic", "F", "Design", "", "P", "Design.STR", "", Math.Round(RES.StressCheckSTRcomp(MyN), 3), " (structural check)", Math.Round(Math.Abs(Mz0.P), Project3D.GeneralInfo.RoundF), 1, 1, Math.Round(RES.PallSTR(MyN), Project3D.GeneralInfo.RoundF))
                    If RES.StressCheckSTRcomp(MyN) > 1.0 Then .Add_SimpleText("Warning: Design load exceeds design structural capacity (Stress check is greater than 1.0)")
                End With
            Else
                ' 100 is a large ratio used when capacity is zero or negative, so no division by
                ' zero occurs and the stage always reads as failing.
                RES.StressCheckSTRcomp(MyN) = 100
                MyXL.Add_SimpleText("Warning: Design load exceeds design structural capacity (Design capacity is zero, section lost due to corrosion)")

            End If

            ' Stays 1.0 unless the design code is LRFD and the stage uses the wall factor. The
            ' value is applied to the loads only, so the area ratio above is unaffected.
            Dim FS_STR_to_use As Double = 1.0

            If SteelCodes(DS.SteelCodeIndex).IsLRFD And DS.Stages(MyN).UseWallFS Then
                FS_STR_to_use = DS.Stages(MyN).FS_STR_Wall
                MultiplyBeamLoadsByFactor(Mz0, FS_STR_to_use)
                With MyXL
                    .Add_SimpleEqual("Multiply loads by load factor LF", "user", Math.Round(FS_STR_to_use, 3), " since design code is LRFD")
                End With
            End If

            ' Must run before Analyze_SteelBeamComb, which reads these options from MyBeamCheck
            ' and writes its results back into it.
            PassBeamCheckOptions(MyBeamCheck, MyN, DS, RES)


            Dim MySTRres As New MyXML_Result


            ' The same calculator is reused for the ultimate capacity run further down.
            Dim MySteelCalculator As New SteelBeamCalculator

            'Perform STR check without FS since FS already included in MobASD
            MySteelCalculator.Analyze_SteelBeamComb(MySteelBeam, Mz0, MyBeamCheck, BeamDescription, SteelCodes(DS.SteelCodeIndex), DS.ProjectInfo.UnitSystem, 0, False, MyXL, DS.ProjectInfo)

            ' Only compression lowers the allowable capacity. When the combined or buckling ratio
            ' exceeds the area ratio, PallSTR is scaled by their quotient. Example: area ratio
            ' 0.6, combined ratio 0.8 and PallSTR 100 give 100 × 0.6 / 0.8 = 75.
            If MyAxlLoads.TotalLoadZcomp(MyN) > 0 Then
                If RES.StressCheckSTRcomp(MyN) < MyBeamCheck.StressCheck Then
                    If RES.PallSTR(MyN) > 0.0 Then
                        RES.PallSTR(MyN) *= RES.StressCheckSTRcomp(MyN) / MyBeamCheck.StressCheck
                        MyXL.Add_TwoParameterFraction("P", "DES.STR", "P.design x STR", "basic", Math.Round(MyBeamCheck.StressCheck, 3), "", Math.Round(RES.PallSTR(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                    Else
                        ' Reached only when PallSTR is zero or negative, so the capacity can only
                        ' drop to the code's Pa, never rise.
                        RES.PallSTR(MyN) = Math.Min(RES.PallSTR(MyN), MyBeamCheck.Pa)
                    End If
                End If

            End If

            ' The stored ratio is the larger of the area check and the code check.
            RES.StressCheckSTRcomp(MyN) = Math.Max(RES.StressCheckSTRcomp(MyN), MyBeamCheck.StressCheck)
            MyXL.Add_SimpleEqual("Stress check STR", "2", Math.Round(RES.StressCheckSTRcomp(MyN), 3), " maximum from area check and buckling.")

            ' ULTIMATE STRUCTURAL CAPACITY
            MyXL.Add_SimpleText("Calculate ultimate structural capacity:")
            ' Index 2 is the fallback code used when the design code is a service code; any other
            ' design code is used for the ultimate run as it stands.
            CodeUsedForCapacity = 2
            If SteelCodes(DS.SteelCodeIndex).IsService = False Then CodeUsedForCapacity = DS.SteelCodeIndex

            ' Uses the same possibly factored loads and overwrites MyBeamCheck, so Pa read below
            ' belongs to this ultimate run.
            MySteelCalculator.Analyze_SteelBeamComb(MySteelBeam, Mz0, MyBeamCheck, BeamDescription, SteelCodes(CodeUsedForCapacity), DS.ProjectInfo.UnitSystem, 0, False, MyXL, DS.ProjectInfo)

            ' Keeps the lower of any earlier ultimate value and this code's Pa.
            RES.PultSTR(MyN) = Math.Min(RES.PultSTR(MyN), MyBeamCheck.Pa)

            With MyXL
                .Add_SimpleEqual("P", "CAP.STR.ULT", Math.Round(RES.PultSTR(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF & " structural capacity")
            End With

            ' Runs last and uses the design code, not the ultimate code chosen above.
            CheckMechanicalStrength(SP, H(SP.Index), MyN, DS, SteelCodes(DS.SteelCodeIndex), MyXL, RES, HA)

        End Sub

        ''' <summary>
        ''' Runs the combined checks for every stress point of one stage. The routine depends on
        ''' SP.GeneralType, can rebuild concrete sections and plastic moment data first, applies
        ''' optional code and mobilized-force axial checks, and then tracks the governing ratio.
        ''' </summary>
        Public Sub CalculateStructuralCapacityWithCodesStressPoints(ByRef MyN As Integer, ByRef SP As Helical_Pile, ByRef DS As DesignSection, ByRef H() As Helical_Anchor,
                                                               ByRef STRP As StressPoint, ByRef HA As Helical_Analysis_Settings,
            ByRef RES As HelicalPileResults, ByRef MyAxLoads As LoadGroup, OptRecalcNHenvelopes As Boolean, OptPassCriticalToRES As Boolean, ByRef P3 As Project3D_Deep)


            ' There is one report buffer per stress-point result. The upper bound may be -1, which
            ' leaves the array empty and skips every point loop.
            Dim StartingIndex As Integer = STRP.PYpileRES.GetUpperBound(0)

            Dim MyXML1(StartingIndex) As MyXML_Result

            For I As Integer = 0 To StartingIndex
                MyXML1(I) = New MyXML_Result
            Next

            Select Case SP.GeneralType
                Case 0 'one unit
                    ' When envelopes are requested and the module flag does not suppress it,
                    ' non-helical sections of type 3 or 4 are re-parametrized with the concrete
                    ' code before the plastic moment data is rebuilt.
                    If OptRecalcNHenvelopes = True And IgnoreGlobalCapacityRecalc = False Then
                        For K As Integer = 1 To NonHelicalSections.Count
                            If P3.NonHelicalSections(K - 1).SectionType = 3 Or P3.NonHelicalSections(K - 1).SectionType = 4 Then P3.NonHelicalSections(K - 1).ParametrizationConcreteDetailedSection(DS.ConcCodeIndex)
                        Next
                        SetMPlsForNonHelicalSections(DS, P3)
                    End If

                    ' Builds the plastic moment data when it has not been built yet, because the
                    ' all-points routine passes MPLwithConc and MPLwithoutConcrete on to each
                    ' point.
                    If MPLwithConc Is Nothing = True Then
                        SetMPlsForNonHelicalSections(DS, P3)
                    End If

                    For I As Integer = 0 To StartingIndex
                        MyXML1(I) = New MyXML_Result
                    Next

                    CalculateStructuralCapacityWithCodesStressPointNH_AllPTS(MyN, SP, DS, H, MyXML1, STRP, HA.UseMobAxialForSTRcheckAxial, RES, MyAxLoads, HA, P3)

                    Dim sign As Integer = 1

                    ' A zero force counts as positive; only a negative Fx passes -1 to the pile
                    ' code check.
                    If RES.Fx(MyN) < 0 Then sign = -1

                    ' A negative PileSTRcode index skips the code-based axial check.
                    If HA.PileSTRcode >= 0 Then
                        RES.MyXML(MyN).Add_SimpleText("Axial capacity along all stress poins with calculated according to building code: " &
                        PileSTRCodes(HA.PileSTRcode).Decribe)

                        ' Equations written to this local buffer are not added to the stage
                        ' report; only the results stored in RES and P3 carry forward.
                        Dim MyXMLtemp As New MyXML_Result
                        AxialCapacityWithPileSTRcode_NH(SP, MyN, sign, PileSTRCodes(HA.PileSTRcode),
                            DS.ProjectInfo, MyXMLtemp,
                            False, RES, HA, P3)

                    End If

                    ' Now calculate axial capacity along all h.p. length if selected mobilized axial force
                    If HA.UseMobAxialForSTRcheckAxial = True Then
                        RES.MyXML(MyN).Add_SimpleText("Axial structural capacity determined from critical location from mobilized axial force acting on pile.")
                        ' The returned ratio goes to the compression field when Fx is zero or
                        ' positive and to the tension field otherwise, replacing any earlier
                        ' value.
                        Dim tempRATIO As Double = PerformSTRcheckMOBILIZED(STRP, RES.PallSTR(MyN))
                        If RES.Fx(MyN) >= 0 Then
                            RES.StressCheckSTRcomp(MyN) = tempRATIO
                        Else
                            RES.StressCheckSTRtension(MyN) = tempRATIO
                        End If
                    End If
                Case 1 'Multi-units
                    If OptRecalcNHenvelopes = True And IgnoreGlobalCapacityRecalc = False Then
                        ' For multi-unit piles, only anchors with external reinforced concrete are
                        ' re-parametrized before the per-point checks.
                        For jj As Integer = 0 To P3.HelicalAnchors.GetUpperBound(0)
                            If P3.HelicalAnchors(jj).HasExternalRC = True Then
                                P3.HelicalAnchors(jj).ParametrizationConcreteDetailedSection(DS.ConcCodeIndex, P3)
                            End If
                        Next
                    End If

                    For I As Integer = 0 To StartingIndex
                        MyXML1(I) = New MyXML_Result
                        ' Each point writes into its own buffer, so the critical point's equations
                        ' can be copied on their own later.
                        CalculateStructuralCapacityWithCodesStressPoint(MyN, SP, DS, H, MyXML1(I), STRP, I, MyAxLoads, RES)
                    Next

                Case 2 'stone column

                    RES.MyXML(MyN).Add_SimpleText("Combined structural stress checks not available for stone columns in lateral analysis.")

            End Select

            Dim imin As Integer
            Dim stresscritical As Double

            ' The search starts from 0, so only points with a positive ratio qualify, and on ties
            ' the first point wins. If no point qualifies, imin stays -1 and nothing is copied.
            If OptPassCriticalToRES = True Then
                imin = -1
                For I As Integer = 0 To StartingIndex
                    If STRP.PYpileRES(I).StressCheck > stresscritical Then
                        imin = I
                        stresscritical = STRP.PYpileRES(I).StressCheck
                    End If
                Next

                If imin >= 0 Then
                    RES.MyXML(MyN).Add_SimpleText("Critical pile structural capacity equations with combined loads:")
                    ' Appends the rows of the governing point to the stage report.
                    RES.MyXML(MyN).MyRow.AddRange(MyXML1(imin).MyRow)
                End If

            End If

            ' Running maxima across stages: first the structural ratio, then the overall ratio
            ' that also includes earlier values.
            RES.StressCheckMaxSTR = Math.Max(RES.StressCheckMaxSTR, RES.StressCheckSTR(MyN))
            RES.StressCheckMax = Math.Max(RES.StressCheckMax, RES.StressCheckMaxSTR)

        End Sub

        ''' <summary>
        ''' Checks one stress point, iSTRP. It loads the beam with the stage axial force and the
        ''' larger end moments and shears at that point, then runs either the steel code check or
        ''' the concrete section check and stores the capacities and ratio on the point.
        ''' </summary>
        Public Sub CalculateStructuralCapacityWithCodesStressPoint(ByRef MyN As Integer, ByRef SP As Helical_Pile, ByRef DS As DesignSection, ByRef H() As Helical_Anchor,
        ByRef MyXL As MyXML_Result, ByRef STRP As StressPoint, ByRef iSTRP As Integer, ByRef MyAxLoads As LoadGroup, ByRef RES As HelicalPileResults)


            Dim Mz0 As BeamLoad
            Dim MyBeamCheck As Beam_Check
            Dim MySteelBeam As SteelBeam

            With MyXL
                .Add_SimpleText("Structural calculations at El." &
            Math.Round(STRP.Z(iSTRP), 3) & " point " & iSTRP)
            End With

            ' This overload also takes the point's section type, so the beam properties match the
            ' section at this elevation.
            PassToSteelBeam(MySteelBeam, H(SP.Index), MyN, STRP.PYpileRES(iSTRP).SECTION_TYPE, RES)

            If MyAxLoads.TotalLoadZcomp(MyN) > 0 Then
                With MyXL
                    .Add_SimpleText("Pile is in compression for stage " & MyN)
                    .Add_SimpleEqual("F", "comp", Math.Round(MyAxLoads.TotalLoadZcomp(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                    PassLoadToBeamLoad(MyAxLoads, Mz0, MyN, False)

                    ' Each moment is the larger magnitude of the segment's top and bottom values.
                    ' Example: MTOP -30 and MBOT 20 give 30.
                    Mz0.Mx = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).MTOP_XX), Math.Abs(Math.Abs(STRP.PYpileRES(iSTRP).MBOT_XX)))
                    Mz0.Myy = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).MTOP_YY), Math.Abs(STRP.PYpileRES(iSTRP).MBOT_YY))

                    ' Shears are enveloped the same way as the moments, by the larger magnitude of
                    ' the two ends.
                    Mz0.Vx = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).VTOP_XX), Math.Abs(STRP.PYpileRES(iSTRP).VBOT_XX))
                    Mz0.Vy = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).VTOP_YY), Math.Abs(STRP.PYpileRES(iSTRP).VBOT_YY))

                End With
            Else
                With MyXL
                    .Add_SimpleText("Pile is in tension for stage " & MyN)
                    .Add_SimpleEqual("F", "tension", Math.Round(-MyAxLoads.TotalLoadZcomp(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                    PassLoadToBeamLoad(MyAxLoads, Mz0, MyN, True)

                    Mz0.Mx = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).MTOP_XX), Math.Abs(Math.Abs(STRP.PYpileRES(iSTRP).MBOT_XX)))
                    Mz0.Myy = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).MTOP_YY), Math.Abs(STRP.PYpileRES(iSTRP).MBOT_YY))

                    Mz0.Vx = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).VTOP_XX), Math.Abs(STRP.PYpileRES(iSTRP).VBOT_XX))
                    Mz0.Vy = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).VTOP_YY), Math.Abs(STRP.PYpileRES(iSTRP).VBOT_YY))

                End With
            End If

            Dim FS_STR_to_use As Double = 1.0

            ' The LRFD factor applied here is the same one used in the stage-level routine.
            If SteelCodes(DS.SteelCodeIndex).IsLRFD And DS.Stages(MyN).UseWallFS Then
                FS_STR_to_use = DS.Stages(MyN).FS_STR_Wall
                MultiplyBeamLoadsByFactor(Mz0, FS_STR_to_use)
                With MyXL
                    .Add_SimpleEqual("Multiply loads by load factor LF", "user", Math.Round(FS_STR_to_use, 3), " since design code is LRFD")
                End With
            End If

            PassBeamCheckOptions(MyBeamCheck, MyN, DS, RES)

            ' With an external pipe and this option set, the buckling lengths are set to 0.01 for
            ' section types 0, 1 and 2 only; every other type leaves UnbracedConsider False.
            If H(SP.Index).HasExternalPipe And SP.UnbracedMainShaftDoNotUse = True Then
                Dim UnbracedConsider As Boolean
                Select Case STRP.PYpileRES(iSTRP).SECTION_TYPE
                    Case 0 'concrete TOP
                        UnbracedConsider = True
                    Case 2 'Pipe
                        UnbracedConsider = True
                    Case 1 'HP
                        UnbracedConsider = True
                End Select

                If UnbracedConsider = True Then
                    MyBeamCheck.Lb = 0.01
                    MyBeamCheck.Ltotal = 0.01
                    MyBeamCheck.Lx = 0.01
                    MyBeamCheck.Ly = 0.01
                    With MyXL
                        .Add_SimpleText("User preferences set to consider unbraced-buckling length only on section with external casing:")

                        .Add_SimpleEqual("Unbraced length on main shaft without external casing L", "b.main", Math.Round(0.01, 3), Project3D.GeneralInfo.UnitL & " set as a small value.")
                    End With
                End If
            End If


            Dim BeDescription As String

            ' Only section types 5 and 6 on an anchor with external reinforced concrete take the
            ' concrete path; every other point is checked as steel.
            Dim IsHP As Boolean = True
            If H(SP.Index).HasExternalRC = True Then
                If (STRP.PYpileRES(iSTRP).SECTION_TYPE = 5 Or STRP.PYpileRES(iSTRP).SECTION_TYPE = 6) Then IsHP = False
            End If

            If IsHP = True Then
                Dim MySTRres As New MyXML_Result
                Dim MySteelCalculator As New SteelBeamCalculator
                Dim Mcompression As Double

                ' The first run's ratio is saved before Mall_SteelBeam overwrites MyBeamCheck.
                MySteelCalculator.Analyze_SteelBeamComb(MySteelBeam, Mz0, MyBeamCheck, BeDescription, SteelCodes(DS.SteelCodeIndex), DS.ProjectInfo.UnitSystem, 0, False, MyXL, DS.ProjectInfo)
                Mcompression = MyBeamCheck.StressCheck

                ' Returns the moment capacity about XX and leaves the YY moment, axial and shear
                ' capacities and the combined ratio in MyBeamCheck, which the lines below read.
                STRP.PYpileRES(iSTRP).McapXX = MySteelCalculator.Mall_SteelBeam(MySteelBeam, SteelCodes(DS.SteelCodeIndex), MyBeamCheck, Mz0.P, DS.ProjectInfo.UnitSystem,
                    Mz0.Mx, Mz0.Myy, False, 0, MyXL, Mz0.Vx, DS.ProjectInfo, Mz0.Vy)

                ' Helical piles take the XX moment capacity for YY as well.
                If SP.IsHelical() Then
                    MyBeamCheck.MaY = MyBeamCheck.MaX
                End If

                STRP.PYpileRES(iSTRP).McapYY = MyBeamCheck.MaY

                STRP.PYpileRES(iSTRP).Pcap = MyBeamCheck.Pa

                STRP.PYpileRES(iSTRP).VcapBOT = MyBeamCheck.VcapXX
                STRP.PYpileRES(iSTRP).VcapTOP = MyBeamCheck.VcapXX

                STRP.PYpileRES(iSTRP).VcapBOTYY = MyBeamCheck.VcapYY
                STRP.PYpileRES(iSTRP).VcapTOPYY = MyBeamCheck.VcapYY

                ' The capacities are divided by the load factor; example LF 1.5 and McapXX 300
                ' give 200. After scaling, the top shears are set equal to the bottom values.
                If FS_STR_to_use <> 1.0 Then
                    STRP.PYpileRES(iSTRP).McapXX *= (1 / FS_STR_to_use)
                    STRP.PYpileRES(iSTRP).McapYY *= (1 / FS_STR_to_use)
                    STRP.PYpileRES(iSTRP).Pcap *= (1 / FS_STR_to_use)

                    STRP.PYpileRES(iSTRP).VcapBOT *= (1 / FS_STR_to_use)
                    STRP.PYpileRES(iSTRP).VcapTOP = STRP.PYpileRES(iSTRP).VcapBOT

                    STRP.PYpileRES(iSTRP).VcapBOTYY *= (1 / FS_STR_to_use)
                    STRP.PYpileRES(iSTRP).VcapTOPYY = STRP.PYpileRES(iSTRP).VcapBOTYY

                End If

                ' The point ratio is the larger of the combined-moment run and the earlier axial
                ' run.
                STRP.PYpileRES(iSTRP).StressCheck = Math.Max(MyBeamCheck.StressCheck, Mcompression)

                ' The stage ratio keeps the maximum over all points checked so far.
                RES.StressCheckSTR(MyN) = Math.Max(Math.Max(RES.StressCheckSTR(MyN), MyBeamCheck.StressCheck), Mcompression)


            Else

                Dim P_UsedForBetaFactor As Double = 0
                Dim Mcompression As Double = 0.0

                ' Concrete points are checked against the anchor's reinforced concrete data and
                ' its detailed XX and YY sections.
                CheckStressPointForConcreteSection(MyN, Mz0, STRP, iSTRP, DS, MyXL,
                             H(SP.Index).RC, H(SP.Index).DetailedSection, H(SP.Index).DetailedSectionYY, P_UsedForBetaFactor, Mcompression, RES)
            End If

        End Sub

        ''' <summary>
        ''' Runs the non-helical check at each stress point, giving each point a fresh report buffer
        ''' and the module-level plastic moment data.
        ''' </summary>
        Public Sub CalculateStructuralCapacityWithCodesStressPointNH_AllPTS(ByRef MyN As Integer, ByRef SP As Helical_Pile, ByRef DS As DesignSection, ByRef H() As Helical_Anchor,
                                                                      ByRef MyXML1() As MyXML_Result, ByRef STRP As StressPoint, UseMobilizedAxialB As Boolean,
                                                                    ByRef RES As HelicalPileResults, ByRef MyAxLoads As LoadGroup, ByRef HA As Helical_Analysis_Settings, ByRef P3 As Project3D_Deep)

            ' The count comes from STRP.X, so MyXML1, which the caller sizes from PYpileRES, must
            ' have at least as many entries.
            Dim n1 As Integer = STRP.X.GetUpperBound(0)

            For K As Integer = 0 To n1
                MyXML1(K) = New MyXML_Result
                CalculateStructuralCapacityWithCodesStressPointNH(MyN, SP, DS, H, MyXML1(K), STRP, K, HA.UseMobAxialForSTRcheckAxial, RES, MyAxLoads, False, MPLwithConc, MPLwithoutConcrete, P3)

            Next

        End Sub

    End Class

End Module
