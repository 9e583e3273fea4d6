' Holds pile-level helpers of Helical_Pile that read the segment list Li and the shared
' MOD_3D_Project collections (NonHelicalSections, HelicalAnchors, GeneralInfo). It builds a
' description table per segment and finds the section under a stress point. It derives
' analysis-method settings from the install method, which RecommendedNHmethods computes and the
' compare and apply routines both consume. It computes structural utilization, diameters, length
' and axial stiffness E·A/L for helical and non-helical shafts. It also translates integer codes
' for bottom clean-out, concrete placement and construction method into short codes, descriptions
' and foundation-type tags, with inverse lookups for two of them.
Partial Module MOD_Helical


    Partial Public Class Helical_Pile

        ''' <summary>
        ''' Builds a two-column string table with three rows per segment of Li, copying rows 0–2 of
        ''' each section's getSectionDescription. Column 0 gets a depth-range prefix and column 1 is
        ''' copied unchanged. With two segments the array is 6x2 and segment 2 fills rows 3–5. An
        ''' empty Li gives an upper bound of -1, so the table has no rows.
        ''' </summary>
        Public Function GetPileDescriptionTable() 'As Object
            Dim MyStr(3 * Li.Count - 1, 1) As String
            For i01 = 1 To Li.Count
                'details of the segment i
                Dim MyNS = MOD_3D_Project.NonHelicalSections(Li(i01 - 1).NonHelicalIndex).getSectionDescription
                ' Example: Li=0, Lf=3 and UnitL "m" give "0m - 3m " followed by the description's
                ' label; the same range prefix repeats on all three rows of the segment.
                MyStr(3 * (i01 - 1), 0) = Li(i01 - 1).Li & MOD_3D_Project.GeneralInfo.UnitL & " - " & Li(i01 - 1).Lf & MOD_3D_Project.GeneralInfo.UnitL & " " & MyNS(0, 0)
                MyStr(3 * (i01 - 1), 1) = MyNS(0, 1)
                MyStr(3 * (i01 - 1) + 1, 0) = Li(i01 - 1).Li & MOD_3D_Project.GeneralInfo.UnitL & " - " & Li(i01 - 1).Lf & MOD_3D_Project.GeneralInfo.UnitL & " " & MyNS(1, 0)
                MyStr(3 * (i01 - 1) + 1, 1) = MyNS(1, 1)
                MyStr(3 * (i01 - 1) + 2, 0) = Li(i01 - 1).Li & MOD_3D_Project.GeneralInfo.UnitL & " - " & Li(i01 - 1).Lf & MOD_3D_Project.GeneralInfo.UnitL & " " & MyNS(2, 0)
                MyStr(3 * (i01 - 1) + 2, 1) = MyNS(2, 1)
            Next
            Return MyStr
        End Function
        ''' <summary>
        ''' Returns the section object of the segment that contains the stress point. The point's
        ''' distance from the pile start is matched against each segment's range, and that segment's
        ''' section is returned as a steel section or as a concrete section.
        ''' </summary>
        Public Function GetPropertiesForSP(ByRef SP As MOD_HelicalPileResults.StressPoint, ByRef isp As Integer) 'As Object
            Dim MySect
            If Me.IsHelical = True Then
                ' The distance along the pile comes from the settlement module, so SP and isp must
                ' refer to the same point indexing that StressPointDistanceFromStart uses.
                Dim Zsp As Double = MOD_PileSettlementAnalysis.StressPointDistanceFromStart(isp, SP)
                Dim isection As Integer
                ' The first segment whose range contains Zsp wins; if none matches, isection keeps
                ' its default of 0 and the first segment is used.
                For i01 = 1 To Li.Count
                    If Li(i01 - 1).isWithIn(Zsp) Then
                        isection = i01 - 1
                        Exit For
                    End If
                Next
                ' Section type 3 is read as a steel section; every other type is read through
                ' getConcreteSection.
                If MOD_3D_Project.NonHelicalSections(Li(isection).NonHelicalIndex).sectiontype = 3 Then
                    MySect = MOD_3D_Project.NonHelicalSections(Li(isection).NonHelicalIndex).getSteelSection
                Else
                    MySect = MOD_3D_Project.NonHelicalSections(Li(isection).NonHelicalIndex).getConcreteSection
                End If
            End If
            Return MySect
        End Function

        Function RecommendedNHmethodsAreSame(ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings) As Boolean
            ' The result starts as True and any single mismatch below switches it to False; no
            ' later check sets it back to True.
            RecommendedNHmethodsAreSame = True

            Dim BCF As Integer, cmet As Integer, SHmet As Integer, SPT_EQ As Integer
            Dim BestEST As Boolean, DCfrac As Double

            Dim Norland_Adjust_Method As Integer = 0
            RecommendedNHmethods(BCF, cmet, SHmet, SPT_EQ, BestEST, DCfrac, Norland_Adjust_Method)
            ' Compares the recommended values from RecommendedNHmethods with the settings in H,
            ' one field at a time.
            If BCF <> H.BearingCapacityFormulation Then RecommendedNHmethodsAreSame = False
            If SHmet <> H.Shaft_Friction_Method Then RecommendedNHmethodsAreSame = False
            If cmet <> H.MyTB.Adhesion_Mode Then RecommendedNHmethodsAreSame = False
            ' This check is one-sided: only a recommended True against a False setting counts as a
            ' mismatch, so an enabled OCR estimate is accepted even when none is recommended.
            If BestEST = True And H.Soil_EstimateOCR_FromSPT = False Then RecommendedNHmethodsAreSame = False
            ' SPT_EQ = -1 is the "no recommendation" sentinel, so the SPT friction setting is
            ' compared only when a value was recommended.
            If SPT_EQ >= 0 Then
                If SPT_EQ <> H.SoilFrictionFromSPT Then RecommendedNHmethodsAreSame = False
            End If
            ' DCfrac stays at -1 unless a value was recommended, so DFRC is compared only for
            ' positive recommendations.
            If DCfrac > 0 Then
                If H.DFRC <> DCfrac Then RecommendedNHmethodsAreSame = False
            End If
            ' Although this is a comparison, it also writes the recommended Norlund adjustment
            ' method into H, so calling it changes the settings object.
            H.NorlandAdjustmentMethod = Norland_Adjust_Method
        End Function

        ''' <summary>
        ''' Writes the recommended methods into H. The three main methods and the Norlund method are
        ''' always overwritten. The optional values are written only when RecommendedNHmethods gave
        ''' one, so existing settings survive otherwise.
        ''' </summary>
        Sub ApplyRecommendedNHmethods(ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            Dim BCF As Integer, cmet As Integer, SHmet As Integer, SPT_EQ As Integer
            Dim BestEST As Boolean, DCfrac As Double
            Dim Norland_Adjust_Method As Integer = 0
            RecommendedNHmethods(BCF, cmet, SHmet, SPT_EQ, BestEST, DCfrac, Norland_Adjust_Method)
            H.BearingCapacityFormulation = BCF
            H.Shaft_Friction_Method = SHmet
            H.MyTB.Adhesion_Mode = cmet
            H.NorlandAdjustmentMethod = Norland_Adjust_Method
            ' Skips the sentinel -1 so an existing SPT friction choice is not replaced by "no
            ' recommendation".
            If SPT_EQ >= 0 Then
                H.SoilFrictionFromSPT = SPT_EQ
            End If
            ' The OCR estimate is only ever switched on here, never off, which matches the
            ' one-sided check in RecommendedNHmethodsAreSame.
            If BestEST = True Then
                H.Soil_EstimateOCR_FromSPT = True
            End If
            If DCfrac > 0 Then
                H.DFRC = DCfrac
            End If
        End Sub

        ''' <summary>
        ''' Fills all outputs through ByRef. SPT_EQ and DFRconc start at -1 to mean "none", and the
        ''' Norlund method is fixed at 2. For non-helical piles the three method numbers depend on
        ''' PileInstallMethod; helical piles get 0, 0, 1. An install method not listed leaves
        ''' BCform, Cmethod and SHmethod as the caller passed them, which is 0 for the two callers
        ''' here. Example: Bored gives 4, 4, 3, SPT_EQ 3, OCR estimate True and DFRconc 100.
        ''' </summary>
        Sub RecommendedNHmethods(ByRef BCform As Integer, ByRef Cmethod As Integer, ByRef SHmethod As Integer, ByRef SPT_EQ As Integer, ByRef OptEstimateOCRKoSPT As Boolean, ByRef DFRconc As Double, ByRef NorlundAdjustMethod As Integer)
            SPT_EQ = -1
            DFRconc = -1
            NorlundAdjustMethod = 2
            If IsHelical() = False Then
                Select Case PileInstallMethod
                    Case [Enum].VibDrivMethod.ACP
                        BCform = 5 'di nuovo
                        Cmethod = 11
                        SHmethod = 4
                    Case [Enum].VibDrivMethod.Bored
                        BCform = 4 'di nuovo
                        Cmethod = 4
                        SHmethod = 3
                        SPT_EQ = 3
                        ' This is the only branch that sets the OCR flag; other cases leave the
                        ' caller's value, which is False in both callers.
                        OptEstimateOCRKoSPT = True

                        DFRconc = 100 'in Teoria, dovrebbe essere Zero

                    Case [Enum].VibDrivMethod.Jack
                        BCform = 3
                        Cmethod = 3
                        SHmethod = 2
                        DFRconc = 100 'in Teoria, dovrebbe essere Zero
                    Case [Enum].VibDrivMethod.Micropiles_and_Mini
                        BCform = 3
                        Cmethod = 3
                        SHmethod = 6
                        DFRconc = 100 'in Teoria, dovrebbe essere Zero

                    ' Both vibrated install methods share one set of values and set no optional
                    ' recommendation, so SPT_EQ and DFRconc stay at -1.
                    Case [Enum].VibDrivMethod.Driven_and_Vib_Hammer, [Enum].VibDrivMethod.Vibrated
                        BCform = 4
                        Cmethod = 4
                        SHmethod = 3

                End Select
            Else
                BCform = 0
                Cmethod = 0
                SHmethod = 1
            End If

        End Sub

        ''' <summary>
        ''' Computes each PY result's axial utilization and returns the largest one. It writes each
        ''' value into StressCheckP and reports the capacity of the governing entry through
        ''' PcapCRIT.
        ''' </summary>
        Function PerformSTRcheckMOBILIZED(ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef PcapCRIT As Double) As Double
            PerformSTRcheckMOBILIZED = 0
            Dim Uc As Double, Uc2 As Double
            PcapCRIT = 0
            ' Utilization is the larger of |Paxial/Pcap| and |PaxialBot/Pcap|. Example: Pcap 200,
            ' Paxial 50 and PaxialBot -80 give max(0.25, 0.4) = 0.4.
            For i01 = 0 To STRP.PYpileRES.GetUpperBound(0)
                If STRP.PYpileRES(i01).Pcap > 0 Then
                    'Axial Only
                    Uc = Math.Abs(STRP.PYpileRES(i01).Paxial / STRP.PYpileRES(i01).Pcap)
                    'Axial Only
                    Uc2 = Math.Abs(STRP.PYpileRES(i01).PaxialBot / STRP.PYpileRES(i01).Pcap)
                    STRP.PYpileRES(i01).StressCheckP = Math.Max(Uc, Uc2)

                Else
                    ' A non-positive capacity cannot divide, so the entry gets utilization 100,
                    ' which exceeds any ratio a sound section would give.
                    STRP.PYpileRES(i01).StressCheckP = 1 * 10 ^ 2
                End If
                ' This runs before the running maximum is raised; the comparison therefore uses
                ' the previous maximum. Because it is a strict greater-than, a tie keeps the
                ' earlier entry's Pcap. A zero-capacity entry that governs sets PcapCRIT to 0.
                If STRP.PYpileRES(i01).StressCheckP > PerformSTRcheckMOBILIZED Then
                    PcapCRIT = STRP.PYpileRES(i01).Pcap
                End If
                PerformSTRcheckMOBILIZED = Math.Max(PerformSTRcheckMOBILIZED, STRP.PYpileRES(i01).StressCheckP)
            Next

        End Function

        Function GetDiameterBasic(ByRef iSec As Integer, ByRef P3 As Project3D_Deep) As Double
            ' Unpacks the project object so the other overload can work from explicit collections.
            Return GetDiameterBasic(iSec, P3.GeneralInfo, P3.HelicalAnchors, P3.NonHelicalSections)
        End Function
        ''' <summary>
        ''' Returns the shaft diameter of segment iSec in analysis units. For helical piles this is
        ''' the anchor shaft, replaced by the external pipe diameter and then by the external RC
        ''' height, so RC wins when both are present. Non-helical segments use the section side
        ''' dimension; the stone-column case uses its D without ConvDX. Any other type returns the
        ''' Double default of 0.
        ''' </summary>
        Function GetDiameterBasic(ByRef iSec As Integer, ByRef MyI As ProjectInformation, ByRef HEL() As Helical_Anchor, ByRef NH As List(Of Object)) As Double
            'iSec isthe index of the LI list
            Select Case Me.GeneralType
                Case PileGeneralTypes.Helical 'Helical
                    ' Helical anchors are indexed by the pile's own Index, not by iSec, so every
                    ' segment of a helical pile gets the same diameter.
                    Dim DIAM1 As Double = HEL(Me.Index).Dp
                    If HEL(Me.Index).HasExternalPipe Then DIAM1 = HEL(Me.Index).ExternalPipe.Dp
                    If HEL(Me.Index).HasExternalRC Then DIAM1 = HEL(Me.Index).RC.H
                    GetDiameterBasic = DIAM1 * MyI.ConvDX
                Case PileGeneralTypes.NonHelical
                    GetDiameterBasic = NH(Li(iSec).NonHelicalIndex).getDside * MyI.ConvDX
                Case 2  'stone Column
                    GetDiameterBasic = MOD_3D_Project.Project3D.StoneColumnSections(Li(iSec).NonHelicalIndex).D
                Case Else 'Something else...
            End Select



        End Function

        ''' <summary>
        ''' Same diameter rules as GetDiameterBasic, but for end bearing. It reads the global
        ''' HelicalAnchors and NonHelicalSections instead of passed collections.
        ''' </summary>
        Function GetBearingDiameterBasic(ByRef iSec As Integer, ByRef MyI As ProjectInformation) As Double
            'iSec isthe index of the LI list
            Select Case Me.GeneralType
                Case PileGeneralTypes.Helical 'Helical
                    Dim DIAM1 As Double = MOD_3D_Project.HelicalAnchors(Index).Dp
                    If MOD_3D_Project.HelicalAnchors(Index).HasExternalPipe Then DIAM1 = MOD_3D_Project.HelicalAnchors(Index).ExternalPipe.Dp
                    If MOD_3D_Project.HelicalAnchors(Index).HasExternalRC Then DIAM1 = MOD_3D_Project.HelicalAnchors(Index).RC.H
                    ' Takes the largest of the shaft diameter and every plate diameter Dh.
                    ' Example: pipe Dp 0.1 with plates 0.30 and 0.35 gives 0.35, then times
                    ' ConvDX.
                    If MOD_3D_Project.HelicalAnchors(Index).MyPlates IsNot Nothing Then
                        For i01 As Integer = 0 To MOD_3D_Project.HelicalAnchors(Index).MyPlates.GetUpperBound(0)
                            DIAM1 = Math.Max(DIAM1, MOD_3D_Project.HelicalAnchors(Index).MyPlates(i01).Dh)
                        Next
                    End If
                    GetBearingDiameterBasic = DIAM1 * MyI.ConvDX
                Case PileGeneralTypes.NonHelical
                    Dim DIAM1 As Double = MOD_3D_Project.NonHelicalSections(Li(iSec).NonHelicalIndex).getDside * MyI.ConvDX
                    ' BelledDiam is compared with a diameter already multiplied by ConvDX, so
                    ' BelledDiam is taken as already in analysis units.
                    If UseBelledCaisson = True Then DIAM1 = Math.Max(DIAM1, BelledDiam)
                    GetBearingDiameterBasic = DIAM1
                Case 2  'stone Column
                    GetBearingDiameterBasic = MOD_3D_Project.Project3D.StoneColumnSections(Li(iSec).NonHelicalIndex).D
                Case Else 'Something else...
            End Select



        End Function
        ''' <summary>
        ''' Returns total pile length. For helical piles it is the free length plus the fixed
        ''' length. Non-helical piles sum every segment's dL and round to 5 decimals, so dL 1.2 +
        ''' 3.4 gives exactly 4.6. Stone columns sum without rounding. Any other type returns 0.
        ''' </summary>
        Function GetLength() As Double
            Dim HL As Double
            Select Case Me.GeneralType
                Case PileGeneralTypes.Helical 'Helical
                    Return Lfree + Lfix

                Case PileGeneralTypes.NonHelical
                    ' Li(0) is read before the count check, so this branch expects at least one
                    ' segment.
                    Dim Lbuf As Double = Li(0).dL
                    If Li.Count > 1 Then
                        For i1 = 1 To Li.Count - 1
                            Lbuf += Li(i1).dL
                        Next
                    End If
                    Return Math.Round(Lbuf, 5)

                Case 2  'stone Column
                    For i1 = 0 To Li.Count - 1
                        HL += Li(i1).dL
                    Next
                    Return HL

                Case Else 'Something else...
            End Select
            Return (0)

        End Function

        ''' <summary>
        ''' Computes the axial spring stiffness E·A/L of a helical shaft piece of length L at
        ''' position Lpos, as a steel-equivalent area. It starts from the steel area H.A. Within
        ''' Lexternal it adds an external pipe or an RC jacket, transformed to steel through modulus
        ''' ratios. The section-type branches then reduce area for corrosion, apply the
        ''' effective-area factor and add interior grout. Returns 0 when L is not positive.
        ''' </summary>
        Public Function Kaxial_Shaft(ByRef MyN As Integer, ByRef H As Helical_Anchor, ByRef L As Double, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef MyI As ProjectInformation, ByRef OptIncludeCorrosion As Boolean, ByRef OptIncludeAeff As Boolean, ByRef Lpos As Double, ByRef MyRES As MOD_HelicalPileResults.HelicalPileResults) As Double
            Dim Ap As Double = H.A
            Dim Dp As Double
            Dim tp As Double
            Kaxial_Shaft = H.A
            If L > 0 Then
                If H.HasExternalPipe = True AndAlso Lpos <= Lexternal Then
                    Kaxial_Shaft = H.ExternalPipe.A + H.A
                    ' Grout fills the pipe interior, taken as π/4·(Dp−Tp)² less the shaft area.
                    ' Multiplying by Ec/E turns it into steel-equivalent area before it is added.
                    Dim A_Grout As Double = Math.PI / 4 * (H.ExternalPipe.Dp - H.ExternalPipe.Tp) ^ 2 - H.A
                    A_Grout *= H.Ec / H.E
                    Kaxial_Shaft += A_Grout
                    If OptIncludeAeff = True Then
                        ' Settlement_Aeffect is a percentage; the 0.001 floor keeps the stiffness
                        ' positive. Example: 80 gives 0.8, while 0 or a negative value gives
                        ' 0.001.
                        Kaxial_Shaft *= Math.Max((HA.Settlement_Aeffect / 100), 0.001)
                    End If
                Else
                    If H.HasExternalRC = True AndAlso Lpos <= Lexternal Then
                        Dim RC As Double
                        Dim LongBarsTot As Double
                        Dim A_Grout As Double = H.RC.A - H.A
                        ' Within the RC-only length the steel core is dropped, so stiffness comes
                        ' only from the full RC area and its bars.
                        If Lpos < LrcONLY And LrcONLY > 0 Then
                            Kaxial_Shaft = 0
                            A_Grout = H.RC.A
                        End If
                        LongBarsTot = H.RC.ReturnTotalLongBarArea()
                        ' Concrete and longitudinal bars are weighted by their own moduli, then
                        ' divided by H.E, so the sum can be added to the steel area.
                        RC = A_Grout * MOD_3D_Project.Concrete(H.RC.ConcMatIndex).E + LongBarsTot * MOD_3D_Project.RebarSteel(H.RC.RebarMatIndex).E
                        RC /= H.E
                        Kaxial_Shaft += RC

                        ' The effective-area factor is applied here only for section types that
                        ' the branches below do not scale, so no area is scaled twice.
                        If OptIncludeAeff = True AndAlso H.SectionType <> 0 AndAlso H.SectionType <> HelicalSectionType.RoundBar AndAlso H.SectionType <> HelicalSectionType.L2x2Steel Then
                            Kaxial_Shaft *= Math.Max((HA.Settlement_Aeffect / 100), 0.001)
                        End If


                    End If
                    ' Pipe section. With corrosion on, the diameter drops by half the steel loss
                    ' and the wall by the full loss. The area then scales by the ratio of corroded
                    ' to original pipe area from PipeA. A wall worn to zero or less gives zero
                    ' stiffness.
                    If H.SectionType = 0 Then
                        Dp = H.Dp
                        tp = H.Tp
                        If HA.ExamineDesignLife = True And OptIncludeCorrosion = True Then

                            Dp -= MyRES.TlossSteel(MyN) / 2
                            tp -= MyRES.TlossSteel(MyN)

                            If tp <= 0 Then
                                Kaxial_Shaft = 0
                            Else
                                Dim Ap2 As Double = PipeA(Dp, tp, 6)
                                Dim Av As Double = PipeA(H.Dp, H.Tp, 6)
                                Kaxial_Shaft = H.A * Ap2 / Av
                            End If

                        End If

                        If OptIncludeAeff = True Then
                            Kaxial_Shaft *= Math.Max((HA.Settlement_Aeffect / 100), 0.001)
                        End If
                        'Grouted Shaft
                        If ShaftIsGrouted = True Then
                            ' The grout is added after the effective-area factor, so it is not
                            ' reduced by it. It is sized from the nominal diameter and wall, not
                            ' the corroded ones.
                            Dim A_Grout As Double = Math.PI / 4 * (H.Dp - H.Tp) ^ 2
                            A_Grout *= H.Ec / H.E
                            Kaxial_Shaft += A_Grout
                        End If

                    ElseIf H.SectionType = HelicalSectionType.RoundBar Then
                        If HA.ExamineDesignLife = True And OptIncludeCorrosion = True Then
                            ' The round bar loses TlossSteel on each side, so its diameter drops
                            ' by twice the loss, clamped at 0. Area scales with the diameter
                            ' squared. Example: Dp 40 and loss 1 give 38²/40² = 0.9025 of H.A.
                            Dp = H.Dp - 2 * MyRES.TlossSteel(MyN)
                            Dp = Math.Max(Dp, 0)
                            Dim Av As Double = Dp ^ 2
                            Dim Aorig As Double = H.Dp ^ 2

                            Kaxial_Shaft = H.A * Av / Aorig
                        End If
                        If OptIncludeAeff = True Then
                            Kaxial_Shaft *= Math.Max((HA.Settlement_Aeffect / 100), 0.001)
                        End If

                    ElseIf H.SectionType = HelicalSectionType.L2x2Steel Then
                        'misura considerata è il Ds 
                        If HA.ExamineDesignLife = True And OptIncludeCorrosion = True Then
                            Dp = H.Dp - MyRES.TlossSteel(MyN)
                            Dp = Math.Max(Dp, 0)
                            ' The outer size shrinks by the loss and the inner size grows by it,
                            ' using squares of Dp and Dp−Tp. Example: Dp 50, Tp 5 and loss 1 give
                            ' Aorig 2500−2025 = 475 and Av 49²−46² = 285, so the ratio is 0.6. The
                            ' ratio is clamped at 0 when the loss exceeds the thickness.
                            Dim Av As Double = Dp ^ 2 - (H.Dp - H.Tp + MyRES.TlossSteel(MyN)) ^ 2
                            Dim Aorig As Double = H.Dp ^ 2 - (H.Dp - H.Tp) ^ 2
                            Kaxial_Shaft = H.A * Math.Max(Av / Aorig, 0)
                        End If
                        If OptIncludeAeff = True Then
                            Kaxial_Shaft *= Math.Max((HA.Settlement_Aeffect / 100), 0.001)
                        End If

                    End If
                End If

                ' Multiplies the steel-equivalent area by the steel modulus and divides by the
                ' length. ConvFY and ConvLD convert the result into the project's force and length
                ' units.
                Kaxial_Shaft = Kaxial_Shaft * H.E * MyI.ConvFY / (L * MyI.ConvLD)
            Else
                Kaxial_Shaft = 0

            End If
        End Function

        ''' <summary>
        ''' Non-helical stiffness uses only the section's area from getA(False) and its modulus from
        ''' getE, divided by L with the same unit factors as Kaxial_Shaft. A non-positive L returns
        ''' 0.
        ''' </summary>
        Function Kaxial_ShaftNH(ByRef MyN As Integer, ByRef L As Double, sectionId As Integer, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef MyI As ProjectInformation, ByRef OptIncludeCorrosion As Boolean, ByRef OptIncludeAeff As Boolean, ByRef Lpos As Double) As Double
            Dim Ap As Double
            Ap = MOD_3D_Project.NonHelicalSections(sectionId).getA(False)

            If L > 0 Then
                Kaxial_ShaftNH = Ap * MOD_3D_Project.NonHelicalSections(sectionId).getE() * MyI.ConvFY / (L * MyI.ConvLD)
            Else
                Kaxial_ShaftNH = 0

            End If

        End Function
        ''' <summary>
        ''' Takes EA from the concrete section of NH, which is late-bound as Object. The section is
        ''' rescaled when nonprismatic is set, and the load type is passed on to GetEA. The result
        ''' is divided by tempL in converted length units.
        ''' </summary>
        Function Kaxial_NH(ByRef NH As Object, ByRef P3 As Project3D_Deep, ByRef tempL As Double, ByRef MyI As ProjectInformation, ByRef LoadType As Integer, Optional nonprismatic As Boolean = False, Optional rescalefactor As Single = 1) As Double
            Dim MySection As New ConcreteSection(1)

            If nonprismatic = True Then
                MySection = NH.getConcreteSection(True, rescalefactor)
            Else
                MySection = NH.getConcreteSection
            End If
            Kaxial_NH = MySection.GetEA(MyI, LoadType, P3) / (tempL * MyI.ConvLD)

        End Function

        Public Function calculateCost() As Double
            If Me.IsHelical = False Then
                Me.calculateCostNH()
            End If
        End Function
        Function calculateCostNH() As Double
            For i01 = 0 To Li.Count - 1

            Next

        End Function

        Public Function CalculatesinglepileCostGradient() As Double(,)


        End Function

        ''' <summary>
        ''' Maps clean-out constants 0–6 to short codes. Any other value returns the word "Unknown"
        ''' rather than the code "UNK", which GetBottomCleanOutConstant turns into 0, not 6.
        ''' </summary>
        Public Overloads Shared Function BottomCleanOutCode(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0
                    BottomCleanOutCode = "Not Defined"
                Case 1
                    BottomCleanOutCode = "ALP"
                Case 2
                    BottomCleanOutCode = "COB"
                Case 3
                    BottomCleanOutCode = "HC"
                Case 4
                    BottomCleanOutCode = "HP"
                Case 5
                    BottomCleanOutCode = "NC"
                Case 6
                    BottomCleanOutCode = "UNK"
                Case Else
                    BottomCleanOutCode = "Unknown"
            End Select
        End Function

        ''' <summary>
        ''' Constants 6 and out-of-range values both read "Unknown", so the description alone cannot
        ''' tell them apart.
        ''' </summary>
        Public Overloads Shared Function BottomCleanOutDescription(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0
                    BottomCleanOutDescription = "Not Defined"
                Case 1
                    BottomCleanOutDescription = "Air-Lift Pump"
                Case 2
                    BottomCleanOutDescription = "Clean-out Bucket"
                Case 3
                    BottomCleanOutDescription = "Hand Cleaned"
                Case 4
                    BottomCleanOutDescription = "Hydraulic Pump"
                Case 5
                    BottomCleanOutDescription = "Not Cleaned"
                Case 6
                    BottomCleanOutDescription = "Unknown"
                Case Else
                    BottomCleanOutDescription = "Unknown"
            End Select
        End Function

        ''' <summary>
        ''' Returns the constant boring code, given a string like "COB"
        ''' </summary>
        Public Overloads Shared Function GetBottomCleanOutConstant(ByVal cleanOutCode As String) As Integer
            ' Checks for Nothing first because calling Trim on Nothing would throw.
            If cleanOutCode Is Nothing Then
                GetBottomCleanOutConstant = 0
            Else
                ' Matching ignores case and surrounding spaces. Example: " cob " gives 2, and an
                ' unrecognized code falls back to 0, the same as an empty string.
                Select Case cleanOutCode.Trim.ToUpper()
                    Case ""
                        GetBottomCleanOutConstant = 0
                    Case "ALP"
                        GetBottomCleanOutConstant = 1
                    Case "COB"
                        GetBottomCleanOutConstant = 2
                    Case "HC"
                        GetBottomCleanOutConstant = 3
                    Case "HP"
                        GetBottomCleanOutConstant = 4
                    Case "NC"
                        GetBottomCleanOutConstant = 5
                    Case "UNK"
                        GetBottomCleanOutConstant = 6

                    Case Else
                        GetBottomCleanOutConstant = 0
                End Select

            End If
        End Function

        ''' <summary>
        ''' Placement constants are 0, 1 and 2; any other value, including -1 from
        ''' GetConcretePlacementConstant, prints as "UNK".
        ''' </summary>
        Public Overloads Shared Function ConcretePlacementCode(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0
                    ConcretePlacementCode = "UNK"
                Case 1
                    ConcretePlacementCode = "FF"
                Case 2
                    ConcretePlacementCode = "T"
                Case Else
                    ConcretePlacementCode = "UNK"
            End Select
        End Function

        Public Overloads Shared Function ConcretePlacementDescription(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0
                    ConcretePlacementDescription = "Unknown"
                Case 1
                    ConcretePlacementDescription = "Free fall"
                Case 2
                    ConcretePlacementDescription = "Tremi"
                Case Else
                    ConcretePlacementDescription = "Unknown"
            End Select
        End Function

        ''' <summary>
        ''' Returns the constant value corresponding to the input Concrete Placement code string
        ''' </summary>

        Public Overloads Shared Function GetConcretePlacementConstant(ByVal placementCode As String) As Integer
            ' Unlike the clean-out lookup, an unrecognized code returns -1 instead of 0. Example:
            ' "ff" gives 1, "UNK" or "" gives 0, and "X" gives -1.
            If placementCode Is Nothing Then
                GetConcretePlacementConstant = 0
            Else
                Select Case placementCode.Trim.ToUpper()
                    Case ""
                        GetConcretePlacementConstant = 0
                    Case "UNK"
                        GetConcretePlacementConstant = 0

                    Case "FF"
                        GetConcretePlacementConstant = 1
                    Case "T"
                        GetConcretePlacementConstant = 2
                    Case Else
                        GetConcretePlacementConstant = -1  'unidentified constant

                End Select
            End If
        End Function
        ''' <summary>
        ''' Covers constants 0–23. The matching description and foundation-type functions use the
        ''' same numbering, so one constant selects a code, a description and a tag. Example: 7
        ''' gives "DSWB", "Drilled Shaft Wet with Bentonite" and "BC".
        ''' </summary>
        Public Overloads Shared Function ConstructionMethodCode(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0
                    ConstructionMethodCode = "UNK"
                Case 1
                    ConstructionMethodCode = "ACNP"
                Case 2
                    ConstructionMethodCode = "DS"
                Case 3
                    ConstructionMethodCode = "DSD"
                Case 4
                    ConstructionMethodCode = "DSOSC"
                Case 5
                    ConstructionMethodCode = "DSRC"
                Case 6
                    ConstructionMethodCode = "DSRO"
                Case 7
                    ConstructionMethodCode = "DSWB"
                Case 8
                    ConstructionMethodCode = "DSWBC"
                Case 9
                    ConstructionMethodCode = "DSWP"
                Case 10
                    ConstructionMethodCode = "DSWPC"
                Case 11
                    ConstructionMethodCode = "DSWW"
                Case 12
                    ConstructionMethodCode = "DSWWC"
                Case 13
                    ConstructionMethodCode = "FCC"
                Case 14
                    ConstructionMethodCode = "ID"
                Case 15
                    ConstructionMethodCode = "JACK"
                Case 16
                    ConstructionMethodCode = "JET"
                Case 17
                    ConstructionMethodCode = "JETID"
                Case 18
                    ConstructionMethodCode = "MDC"
                Case 19
                    ConstructionMethodCode = "MIP"
                Case 20
                    ConstructionMethodCode = "SP"
                Case 21
                    ConstructionMethodCode = "VD"
                Case 22
                    ConstructionMethodCode = "VDID"
                Case 23
                    ConstructionMethodCode = "HEL"
                Case Else
                    ConstructionMethodCode = "UNK"
            End Select
        End Function

        ''' <summary>
        ''' Descriptions cover constants 1–22; any value without a case, and 0, returns "Unknown".
        ''' </summary>
        Public Overloads Shared Function ConstructionMethodDescription(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0
                    ConstructionMethodDescription = "Unknown"
                Case 1
                    ConstructionMethodDescription = "Auger Cast Pile Construction"
                Case 2
                    ConstructionMethodDescription = "Drilled Shaft"
                Case 3
                    ConstructionMethodDescription = "Drilled Shaft Dry"
                Case 4
                    ConstructionMethodDescription = "Drilled Shaft Oscillator"
                Case 5
                    ConstructionMethodDescription = "Drilled Shaft Reverse Circulation"
                Case 6
                    ConstructionMethodDescription = "Drilled Shaft Rotator"
                Case 7
                    ConstructionMethodDescription = "Drilled Shaft Wet with Bentonite"
                Case 8
                    ConstructionMethodDescription = "Drilled Shaft Wet with Bentonite (Temp Casing)"
                Case 9
                    ConstructionMethodDescription = "Drilled Shaft Wet with Polymer Slurry"
                Case 10
                    ConstructionMethodDescription = "Drilled Shaft Wet with Polymer Slurry (Temp Casing)"
                Case 11
                    ConstructionMethodDescription = "Drilled Shaft Wet with Water"
                Case 12
                    ConstructionMethodDescription = "Drilled Shaft Wet with Water (Temp Casing)"
                Case 13
                    ConstructionMethodDescription = "Franki Pile Construction"
                Case 14
                    ConstructionMethodDescription = "Impact Driven Only"
                Case 15
                    ConstructionMethodDescription = "Jacked"
                Case 16
                    ConstructionMethodDescription = "Jetted"
                Case 17
                    ConstructionMethodDescription = "Jetted and Impact Driven"
                Case 18
                    ConstructionMethodDescription = "Mandrel Driven Concrete Filled"
                Case 19
                    ConstructionMethodDescription = "Micro Pile Construction"
                Case 20
                    ConstructionMethodDescription = "Screw Piles"
                Case 21
                    ConstructionMethodDescription = "Vibrated Only"
                Case 22
                    ConstructionMethodDescription = "Vibrated and Impact Driven"
                Case Else
                    ConstructionMethodDescription = "Unknown"
            End Select
        End Function
        ''' <summary>
        ''' Groups construction methods into foundation-type tags. Constants 3–12 all map to "BC",
        ''' while 2 keeps its own "BCLegacy" tag. Methods without a tag, and unknown values, return
        ''' the empty string.
        ''' </summary>
        Public Overloads Shared Function ConstructionMethodFoundationType(ByVal codeValue As Integer) As String
            Select Case codeValue
                Case 0
                    ConstructionMethodFoundationType = ""
                Case 1
                    ConstructionMethodFoundationType = "AC" ' ACNP 
                Case 2
                    ConstructionMethodFoundationType = "BCLegacy"
                Case 3
                    ConstructionMethodFoundationType = "BC"
                Case 4
                    ConstructionMethodFoundationType = "BC"
                Case 5
                    ConstructionMethodFoundationType = "BC"
                Case 6
                    ConstructionMethodFoundationType = "BC"
                Case 7
                    ConstructionMethodFoundationType = "BC"
                Case 8
                    ConstructionMethodFoundationType = "BC"
                Case 9
                    ConstructionMethodFoundationType = "BC"
                Case 10
                    ConstructionMethodFoundationType = "BC"
                Case 11
                    ConstructionMethodFoundationType = "BC"
                Case 12
                    ConstructionMethodFoundationType = "BC"
                Case 13
                    ConstructionMethodFoundationType = "FC"
                Case 14
                    ConstructionMethodFoundationType = ""
                Case 15
                    ConstructionMethodFoundationType = ""
                Case 16
                    ConstructionMethodFoundationType = ""
                Case 17
                    ConstructionMethodFoundationType = "ST"
                Case 18
                    ConstructionMethodFoundationType = "MDC"
                Case 19
                    ConstructionMethodFoundationType = "MI"
                Case 20
                    ConstructionMethodFoundationType = "SP"
                Case 21
                    ConstructionMethodFoundationType = ""
                Case 22
                    ConstructionMethodFoundationType = ""
                Case 23
                    ConstructionMethodFoundationType = ""
                Case Else
                    ConstructionMethodFoundationType = ""
            End Select
        End Function

    End Class

End Module
