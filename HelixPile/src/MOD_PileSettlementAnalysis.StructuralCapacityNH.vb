' Computes the structural capacity of a non-helical pile section at one stress point for one stage
' and compares it with the demand there. The code finds which pile segment contains the point and
' builds a BeamLoad from the stage axial load and the p-y moments and shears. It then follows a
' steel, timber or concrete design path, chosen by the segment's section type. Each path writes
' capacities and ratios into STRP.PYpileRES(iSTRP) and raises RES.StressCheckSTR(MyN), which holds
' the largest ratio for the stage. Capacities found under load factors are divided back by the
' factor.
Imports System.Math
Imports HelixPile.Mod_Math
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Materials
Imports HelixPile.MOD_SteelSections
Imports HelixPile.MOD_PileDesignCodes
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_Loads
Imports HelixPile.MOD_Piles
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_PileBending
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_SteelBeamCalculator
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_SheetPiles
Imports HelixPile.MOD_TimberDesign
Imports HelixPile.MOD_TimberSection
Imports HelixPile.MOD_ConcreteCode
Imports HelixPile.MOD_ConcreteDetailSection
Imports HelixPile.MOD_Concrete
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.MOD_OtherSheetPileFunctions
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Shape
Imports HelixPile.MOD_DesignSection
Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' Runs once per stress point and stage. It reads STRP.PYpileRES(iSTRP) for demands and
        ''' writes the capacities back into the same entry, so the p-y results for iSTRP must
        ''' already exist. RES.StressCheckSTR(MyN) is only ever raised here, never reset.
        ''' </summary>
        Public Sub CalculateStructuralCapacityWithCodesStressPointNH(ByRef MyN As Integer, ByRef SP As Helical_Pile, ByRef DS As DesignSection, ByRef H() As Helical_Anchor, ByRef MyXL As MyXML_Result,
                             ByRef STRP As StressPoint, ByRef iSTRP As Integer, ByVal UseMobilizedAxialB As Boolean, ByRef RES As HelicalPileResults, ByRef MyAxLoads As LoadGroup, ByRef OptRecalcMPLS As Boolean, ByRef MPLwithConc As Double(), ByRef MPLwithoutConcrete As Double(), ByRef P3 As Project3D_Deep)

            ' PP is the stress point's distance from the pile start. It selects the segment and
            ' gives the relative position inside a tapered segment.
            Dim PP As Double = StressPointDistanceFromStart(iSTRP, RES.StressPoints(MyN))
            Dim LiIndex As Integer = 0
            ' Takes the first segment whose range contains PP. If none does, LiIndex stays 0 and
            ' the first segment's section is used.
            For index = 1 To SP.Li.Count
                If SP.Li(index - 1).isWithIn(PP) Then
                    LiIndex = index - 1
                    Exit For
                End If
            Next
            If STRP.Z(iSTRP) < -25 Then
                iSTRP = iSTRP
            End If

            '-----Calculate Design Axial Load
            Dim LoadB As New BeamLoad
            ' A zero or positive total vertical load counts as compression, and a negative one as
            ' tension. The tension branch reports -Fz so the printed value is positive.
            Dim Fz As Double = MyAxLoads.TotalLoadZcomp(MyN)
            If MyAxLoads.TotalLoadZcomp(MyN) >= 0 Then
                'PILE IS IN COMPRESSION
                MyXL.Add_SimpleText("Pile is in compression for stage " & MyN)
                MyXL.Add_SimpleEqual("F", "comp", Round(Fz, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                ' The last argument is False here and True in the tension branch. Both branches
                ' take the same bottom XX moment from the p-y result.
                PassLoadToBeamLoad(MyAxLoads, LoadB, MyN, False)
                LoadB.Mx = STRP.PYpileRES(iSTRP).MBOT_XX
            Else
                'PILE IS IN TENSION
                MyXL.Add_SimpleText("Pile is in tension for stage " & MyN)
                MyXL.Add_SimpleEqual("F", "tension", Round(-Fz, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
                PassLoadToBeamLoad(MyAxLoads, LoadB, MyN, True)
                LoadB.Mx = STRP.PYpileRES(iSTRP).MBOT_XX
            End If
            ' Weak-axis moment and both shears come from the bottom of the p-y element. The
            ' concrete branch later replaces the shears with the larger of top and bottom.
            LoadB.Myy = STRP.PYpileRES(iSTRP).MBOT_YY
            LoadB.Vx = STRP.PYpileRES(iSTRP).VBOT_XX
            LoadB.Vy = STRP.PYpileRES(iSTRP).VBOT_YY
            ' With mobilized axial load selected, the axial force from the p-y analysis replaces
            ' the stage load in LoadB.P.
            If UseMobilizedAxialB Then
                Fz = STRP.PYpileRES(iSTRP).Paxial
                LoadB.P = Fz
            End If

            ' Steel and timber sections have their own paths. Every other section type goes to the
            ' concrete path in the final Else.
            If NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).SectionType = NonHelicalPileType.Steel Then
                Dim MyBeamS As SteelBeam
                ' For a tapered segment the section is taken at the fraction (PP - Li) / dL along
                ' it. For example, Li = 2, dL = 4 and PP = 3 give 0.25, blended from the previous
                ' section.
                If SP.Li(LiIndex).IsTampered Then
                    ' Calculate the position within the current range
                    Dim PPosition As Double = (PP - SP.Li(LiIndex).Li) / SP.Li(LiIndex).dL
                    ' Pass the position ratio to the function
                    MyBeamS = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).getSteelSection(PPosition, SP.Li(LiIndex).PreviousSection, True)
                Else
                    MyBeamS = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).getSteelSection
                End If

                Dim MultFact As Double = 1
                ' Under an LRFD steel code with the stage safety factor enabled, loads are scaled
                ' up by FS_STR_Wall before checking. The resulting capacities are divided by the
                ' same factor further down.
                If SteelCodes(DS.SteelCodeIndex).IsLRFD And DS.Stages(MyN).UseWallFS Then
                    MultFact = DS.Stages(MyN).FS_STR_Wall
                    MultiplyBeamLoadsByFactor(LoadB, MultFact)
                    MyXL.Add_SimpleEqual("Multiply loads by load factor LF", "user", Round(MultFact, 3), " since design code is LRFD")
                End If
                Dim MyCB As New Beam_Check
                PassBeamCheckOptions(MyCB, MyN, DS, RES)
                Dim MyXLiebo As New MyXML_Result

                ' A rotated section receives the single bending moment Mx split onto its local
                ' axes, and this overwrites any Myy already set. At 30 degrees, a moment of 100
                ' becomes Mx = 86.6 and Myy = 50.
                If MyBeamS.Rotation <> 0 Then
                    Dim BM As Double = LoadB.Mx
                    LoadB.Mx = BM * Math.Cos(MyBeamS.Rotation * Math.PI / 180)
                    LoadB.Myy = BM * Math.Sin(MyBeamS.Rotation * Math.PI / 180)
                End If
                Dim OneSteelA As New SteelBeamCalculator
                ' The combined analysis fills MyCB and writes its steps to MyXL. Mall_SteelBeam
                ' then returns the XX moment capacity, and the remaining capacities are read from
                ' MyCB afterwards, so these two calls must come first.
                OneSteelA.Analyze_SteelBeamComb(MyBeamS, LoadB, MyCB, Nothing, SteelCodes(DS.SteelCodeIndex), DS.ProjectInfo.UnitSystem, 0, False, MyXL, DS.ProjectInfo, Nothing)

                STRP.PYpileRES(iSTRP).McapXX = OneSteelA.Mall_SteelBeam(MyBeamS, SteelCodes(DS.SteelCodeIndex), MyCB, LoadB.P, DS.ProjectInfo.UnitSystem, LoadB.Mx, LoadB.Myy, False, 0, MyXL, LoadB.Vx, DS.ProjectInfo, LoadB.Vy, Nothing)
                STRP.PYpileRES(iSTRP).McapYY = MyCB.MaY
                STRP.PYpileRES(iSTRP).VcapXX = MyCB.VcapXX
                STRP.PYpileRES(iSTRP).VcapYY = MyCB.VcapYY

                ' One section covers the whole element, so top and bottom shear capacities are the
                ' same value.
                STRP.PYpileRES(iSTRP).VcapTOP = MyCB.VcapXX
                STRP.PYpileRES(iSTRP).VcapBOT = MyCB.VcapXX

                STRP.PYpileRES(iSTRP).VcapTOPYY = MyCB.VcapYY
                STRP.PYpileRES(iSTRP).VcapBOTYY = MyCB.VcapYY
                ' Transform moments back to XX and YY directions if there is rotation
                If MyBeamS.Rotation <> 0 Then
                    ' Capacities are projected back onto the global axes by adding the absolute
                    ' components. At 90 degrees this gives McapXX = |MaY| and McapYY = |MaX|.
                    STRP.PYpileRES(iSTRP).McapXX = Math.Abs(Math.Abs(MyCB.MaX * Math.Cos(MyBeamS.Rotation * Math.PI / 180)) + Math.Abs(MyCB.MaY * Math.Sin(MyBeamS.Rotation * Math.PI / 180)))
                    STRP.PYpileRES(iSTRP).VcapBOT = Math.Abs(Math.Abs(MyCB.VcapXX * Math.Cos(MyBeamS.Rotation * Math.PI / 180)) + Math.Abs(MyCB.VcapYY * Math.Sin(MyBeamS.Rotation * Math.PI / 180)))
                    STRP.PYpileRES(iSTRP).VcapTOP = STRP.PYpileRES(iSTRP).VcapBOT

                    STRP.PYpileRES(iSTRP).McapYY = Math.Abs(Math.Abs(MyCB.MaX * Math.Sin(MyBeamS.Rotation * Math.PI / 180)) + Math.Abs(MyCB.MaY * Math.Cos(MyBeamS.Rotation * Math.PI / 180)))
                    STRP.PYpileRES(iSTRP).VcapBOTYY = Math.Abs(Math.Abs(MyCB.VcapXX * Math.Sin(MyBeamS.Rotation * Math.PI / 180)) + Math.Abs(MyCB.VcapYY * Math.Cos(MyBeamS.Rotation * Math.PI / 180)))
                    STRP.PYpileRES(iSTRP).VcapTOPYY = STRP.PYpileRES(iSTRP).VcapBOTYY
                End If
                STRP.PYpileRES(iSTRP).Pcap = MyCB.Pa
                ' Dividing by the load factor brings capacities to the unfactored load level. For
                ' example, Pa = 500 with LF = 1.25 is stored as 400.
                If MultFact <> 1 Then
                    STRP.PYpileRES(iSTRP).McapXX *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).McapYY *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).Pcap *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapXX *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapYY *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapBOT *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapTOP *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapBOTYY *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapTOPYY *= 1 / MultFact
                End If

                ' The factored shear is divided by MultFact and compared with the reduced
                ' capacity, so the ratio matches the factored check. A zero capacity sets the
                ' ratio to 100, and a zero YY capacity forces 100 even after a valid XX ratio.
                If STRP.PYpileRES(iSTRP).VcapXX <> 0 Then
                    STRP.PYpileRES(iSTRP).StressCheckV = Math.Abs(LoadB.Vx / MultFact) / STRP.PYpileRES(iSTRP).VcapXX
                Else
                    STRP.PYpileRES(iSTRP).StressCheckV = 100
                End If
                If STRP.PYpileRES(iSTRP).VcapYY <> 0 Then
                    STRP.PYpileRES(iSTRP).StressCheckV = Math.Max(STRP.PYpileRES(iSTRP).StressCheckV, Math.Abs(LoadB.Vy / MultFact) / STRP.PYpileRES(iSTRP).VcapYY)
                Else
                    STRP.PYpileRES(iSTRP).StressCheckV = 100
                End If
                ' The combined ratio from MyCB is stored without rescaling, since scaling both
                ' demand and capacity leaves the ratio unchanged.
                STRP.PYpileRES(iSTRP).StressCheck = MyCB.StressCheck
                If MyCB.StressCheck > 1 Then
                    MyCB.StressCheck = MyCB.StressCheck
                End If

                '///------Assign Capacities in Results
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), MyCB.StressCheck)
                ' Both the check's own shear ratio and the locally computed one raise the stage
                ' maximum. The larger of the two wins.
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), MyCB.StressCheckV)
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), STRP.PYpileRES(iSTRP).StressCheckV)
                Exit Sub
            ElseIf NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).SectionType = NonHelicalPileType.Timber Then
                Dim MultFact As Double = 1
                ' Timber loads are factored only when the timber code is not a service-level
                ' (allowable stress) code.
                If Not TimberCodes(DS.TimberCodeIndex).IsService And DS.Stages(MyN).UseWallFS Then
                    MultFact = DS.Stages(MyN).FS_STR_Wall
                    MultiplyBeamLoadsByFactor(LoadB, MultFact)
                    MyXL.Add_SimpleEqual("Multiply loads by load factor LF", "user", Round(MultFact, 3), " since design code is LRFD")
                End If

                ' Diameter and bearing area follow the same taper rule as steel. The bearing area
                ' also depends on whether the pile tip is plugged.
                Dim D As Single
                Dim Ab As Single
                If SP.Li(LiIndex).IsTampered Then
                    ' Calculate the position within the current range
                    Dim PPosition As Double = (PP - SP.Li(LiIndex).Li) / SP.Li(LiIndex).dL
                    D = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).getD(PPosition, SP.Li(LiIndex).PreviousSection, True)
                    Ab = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).getAbearing(SP.PileTipIsPlugged, PPosition, SP.Li(LiIndex).PreviousSection, True)
                Else
                    D = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).getD()
                    Ab = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).getAbearing(SP.PileTipIsPlugged)
                End If
                Dim MyCB As New Beam_Check
                PassBeamCheckOptions(MyCB, MyN, DS, RES)
                Dim MyTimberID As Integer = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).TimberId
                ' The stage's unbraced length is passed as both length arguments, and the section
                ' is analysed as circular with diameter D.
                Dim Riebe As Single = RES.Lunbraced(MyN)

                Dim Timber_ASD_checked As New TimberPileSTRdesign
                Timber_ASD_checked.Analyze(STRP.MyXML(iSTRP), D, Ab, Riebe, LoadB, MyCB, DS.ProjectInfo, P3.Timber(MyTimberID), TimberCodes(DS.TimberCodeIndex), D, NonHelicalPileType.Circular, Riebe, True, False, False, 0, 0)

                STRP.PYpileRES(iSTRP).McapXX = Math.Abs(MyCB.MaX)
                STRP.PYpileRES(iSTRP).McapYY = Math.Abs(MyCB.MaY)
                STRP.PYpileRES(iSTRP).Pcap = MyCB.Pa
                STRP.PYpileRES(iSTRP).VcapXX = MyCB.VcapXX
                ' Both shear directions take MyCB.VcapXX, matching the circular shape passed to
                ' the analysis.
                STRP.PYpileRES(iSTRP).VcapYY = MyCB.VcapXX

                STRP.PYpileRES(iSTRP).VcapTOP = MyCB.VcapXX
                STRP.PYpileRES(iSTRP).VcapBOT = MyCB.VcapXX

                ' Same reduction by the load factor as for steel. The YY top and bottom shear
                ' fields are not written in this branch.
                If MultFact <> 1 Then
                    STRP.PYpileRES(iSTRP).McapXX *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).McapYY *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).Pcap *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapXX *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapYY *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapBOT *= 1 / MultFact
                    STRP.PYpileRES(iSTRP).VcapTOP *= 1 / MultFact
                End If
                ' Only the combined ratio from the timber check raises the stage maximum here; no
                ' separate shear ratio is computed.
                STRP.PYpileRES(iSTRP).StressCheck = MyCB.StressCheck
                '///------Assign Capacities in Results
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), MyCB.StressCheck)
                Exit Sub
            Else
                Dim MultFact As Double = 1
                ' Concrete loads are not multiplied here. The factor is passed into GetChecks, and
                ' the shear capacity is divided by it afterwards.
                If DS.Stages(MyN).UseWallFS Then
                    MultFact = DS.Stages(MyN).FS_STR_Wall
                    MyXL.Add_SimpleEqual("Safety factor LF", "user", Round(MultFact, 3), " since using concrete design code)")
                End If

                Dim MyConcC(0) As Concrete_Check
                Dim MyConcC_YY(0) As Concrete_Check
                Dim AllLoads(0) As BeamLoad
                Dim AllLoads_YY(0) As BeamLoad
                AllLoads(0) = LoadB
                ' Concrete shear demand is the larger absolute value of the top and bottom shears
                ' of the element.
                AllLoads(0).Vx = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).VTOP_XX), Math.Abs(STRP.PYpileRES(iSTRP).VBOT_XX))
                AllLoads(0).Vy = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).VTOP_YY), Math.Abs(STRP.PYpileRES(iSTRP).VBOT_YY))
                ' Moments are rounded to the project's moment precision before checking, so very
                ' small values count as zero later.
                AllLoads(0).Mx = Round(AllLoads(0).Mx, Project3D.GeneralInfo.RoundM)
                MyConcC = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).GetChecks(AllLoads, MultFact)

                ' The weak-axis check reuses the XX routine by swapping moments and shears, so Mx
                ' of the YY load holds the original weak-axis moment.
                AllLoads_YY(0) = AllLoads(0)
                SwapValues(AllLoads_YY(0).Mx, AllLoads_YY(0).Myy)
                SwapValues(AllLoads_YY(0).Vx, AllLoads_YY(0).Vy)
                AllLoads_YY(0).Mx = Round(AllLoads_YY(0).Mx, Project3D.GeneralInfo.RoundM)
                AllLoads_YY(0).Myy = Round(AllLoads_YY(0).Myy, Project3D.GeneralInfo.RoundM)

                ' A zero shear in the swapped load is replaced by 0.001, so the check never
                ' receives exactly zero shear.
                If AllLoads_YY(0).Vx = 0 Then AllLoads_YY(0).Vx = 0.001
                Dim Set_Conc_Details As Boolean = False
                ' For a detailed section (type 4) with no polygons and with MyRB either absent or
                ' holding at most one item, the YY load goes through GetChecks. Every other
                ' section uses GetChecksYY.
                If CType(NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).getConcreteSection, ConcreteSection).Type = 4 Then
                    Dim Detailed_Section As ConcreteDetailedSection = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).getDetailedSection
                    If Detailed_Section.PolyBeams.Count = 0 And Detailed_Section.MyRB Is Nothing Then
                        Set_Conc_Details = True
                    ElseIf Detailed_Section.PolyBeams.Count = 0 Then
                        If Detailed_Section.MyRB Is Nothing Then
                            Set_Conc_Details = True
                        ElseIf Detailed_Section.MyRB.Count <= 1 Then
                            Set_Conc_Details = True
                        End If
                    End If
                End If

                If Set_Conc_Details Then
                    MyConcC_YY = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).GetChecks(AllLoads_YY, MultFact)
                Else
                    MyConcC_YY = NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex).GetChecksYY(AllLoads_YY, MultFact)
                End If

                '///------Assign Capacities in Results
                STRP.PYpileRES(iSTRP).McapXX = Math.Abs(Math.Min(MyConcC(0).McapXbot, MyConcC(0).McapXtop))
                ' Moment capacity per axis is the smaller absolute value of the bottom and top
                ' capacities.
                STRP.PYpileRES(iSTRP).McapYY = Math.Abs(Math.Min(MyConcC_YY(0).McapXbot, MyConcC_YY(0).McapXtop))
                STRP.PYpileRES(iSTRP).Pcap = Math.Abs(MyConcC(0).Pcap)
                Dim MyXLx As New MyXML_Result
                ' Shear capacity is calculated once from the XX load, divided by the factor, and
                ' copied to YY and to top and bottom.
                STRP.PYpileRES(iSTRP).VcapXX = CalcShearCap(NonHelicalSections(SP.Li(LiIndex).NonHelicalIndex), ConcreteCodes(DS.ConcCodeIndex), AllLoads(0), MyXLx, True, DS.ProjectInfo, OptRecalcMPLS, MPLwithoutConcrete(SP.Li(LiIndex).NonHelicalIndex), MPLwithConc(SP.Li(LiIndex).NonHelicalIndex), False, False)
                STRP.PYpileRES(iSTRP).VcapXX *= 1 / MultFact

                STRP.PYpileRES(iSTRP).VcapBOT = STRP.PYpileRES(iSTRP).VcapXX
                STRP.PYpileRES(iSTRP).VcapYY = STRP.PYpileRES(iSTRP).VcapXX

                STRP.PYpileRES(iSTRP).VcapBOTYY = STRP.PYpileRES(iSTRP).VcapYY
                STRP.PYpileRES(iSTRP).VcapTOP = STRP.PYpileRES(iSTRP).VcapBOT
                STRP.PYpileRES(iSTRP).VcapTOPYY = STRP.PYpileRES(iSTRP).VcapBOTYY

                ' Demand shears here are not divided by MultFact, unlike the steel path, and zero
                ' capacity again gives the failure value 100.
                If STRP.PYpileRES(iSTRP).VcapXX <> 0 Then
                    STRP.PYpileRES(iSTRP).StressCheckV = Math.Abs(AllLoads(0).Vx) / STRP.PYpileRES(iSTRP).VcapXX
                Else
                    STRP.PYpileRES(iSTRP).StressCheckV = 100
                End If
                If STRP.PYpileRES(iSTRP).VcapYY <> 0 Then
                    STRP.PYpileRES(iSTRP).StressCheckV = Math.Max(STRP.PYpileRES(iSTRP).StressCheckV, Math.Abs(AllLoads(0).Vy) / STRP.PYpileRES(iSTRP).VcapYY)
                Else
                    STRP.PYpileRES(iSTRP).StressCheckV = 100
                End If
                ' If both moments round to zero, the larger axial-dominated ratio is kept. If only
                ' the weak-axis moment is zero, the XX ratio is used. With biaxial moments the two
                ' ratios combine as a square root of the sum of squares (0.6 and 0.8 give 1.0),
                ' and the result never falls below the YY ratio.
                If Round(AllLoads(0).Mx, 1) = 0 And Round(AllLoads_YY(0).Mx, 0) = 0 Then
                    STRP.PYpileRES(iSTRP).StressCheck = Math.Max(MyConcC(0).StressCheck, MyConcC_YY(0).StressCheck)
                ElseIf Round(AllLoads_YY(0).Mx, 1) = 0 Then
                    STRP.PYpileRES(iSTRP).StressCheck = MyConcC(0).StressCheck
                Else
                    'Since concrete is symetric we need to account for
                    If AllLoads(0).Myy <> 0 Then
                        STRP.PYpileRES(iSTRP).StressCheck = Math.Sqrt(Math.Pow(MyConcC(0).StressCheck, 2) + Math.Pow(MyConcC_YY(0).StressCheck, 2))
                    End If
                    STRP.PYpileRES(iSTRP).StressCheck = Math.Max(STRP.PYpileRES(iSTRP).StressCheck, MyConcC_YY(0).StressCheck)
                End If
                If MyConcC(0).StressCheck > 1 Then
                    iSTRP = iSTRP
                End If
                If Double.IsNaN(MyConcC(0).StressCheck) Then
                    iSTRP = iSTRP
                End If
                ' Every moment and shear ratio from both axes, and the combined values stored
                ' above, can raise the stage maximum.
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), MyConcC(0).StressCheck)
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), MyConcC(0).StressCheckV)
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), MyConcC_YY(0).StressCheck)
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), MyConcC_YY(0).StressCheckV)
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), STRP.PYpileRES(iSTRP).StressCheck)
                RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), STRP.PYpileRES(iSTRP).StressCheckV)
                If Double.IsNaN(RES.StressCheckSTR(MyN)) Then
                    iSTRP = iSTRP
                End If
                If RES.StressCheckSTR(MyN) > 1 Then
                    iSTRP = iSTRP
                End If
            End If


        End Sub

    End Class

End Module
