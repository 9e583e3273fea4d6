' Reworks end-bearing and uplift capacities already stored in a pile's results. For an open driven
' section, the tip's ultimate capacity is turned into a pressure and split between the steel ring
' and the soil plug. The two parts are recombined by one of three plug methods, using the plug's
' inner shaft resistance; that resistance comes from rebuilding the stress points inside the plug
' and running the non-helical shaft routine on them. Piecewise curves of the section dimension
' supply the reduction factors, and angle-based table lookups supply Meyerhof-type uplift
' coefficients. A separate routine caps the top helical plate's uplift capacity by a
' Meyerhoff-Adams result while keeping its ratio of ultimate to allowable. Both writers read and
' overwrite the same result arrays, so they must run after the stresses and the original
' capacities are stored.
Option Strict Off
Option Explicit On
Imports System.Math

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Replaces the tip's ultimate capacity for stage MyN with a plug-adjusted value, starting
        ''' from the CAPGEOULT(MyN) already stored. A second call for the same stage would therefore
        ''' start from the adjusted value. It leaves results unchanged when there is no soil area
        ''' inside the section, when the section type is not handled, or when the method and shape
        ''' give no value.
        ''' </summary>
        Sub AdjustTipResistanceForDrivenOpenPilesAuto(ByRef P3 As Project3D_Deep, ByVal MyN As Integer, ByVal MyB As Boring, ByVal nF As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS1 As DesignSection, ByRef UseSoilBonds As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef STRP As StressPoint, ByRef MyXL As MyXML_Result, ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef HRES As HelicalPileResults, ByVal OptionLimitSVEtoTopOfPile As Boolean)
            'now that the Effective and Total stresses are calculated adjust the Tip Resistance
            Dim iIndex As Integer = HP.Li(HP.Li.Count - 1).NonHelicalIndex
            ' Gross bearing area of the last non-helical segment, which depends on the plugged
            ' flag, scaled by ConvDX squared; the next line gives the soil area inside it.
            Dim Abearing As Double = (MOD_3D_Project.NonHelicalSections(iIndex).getAbearing(HP.PileTipIsPlugged) * MOD_3D_Project.GeneralInfo.ConvDX ^ 2)
            Dim AbearingSoil As Double = (MOD_3D_Project.NonHelicalSections(iIndex).getAbearingSoil(True) * MOD_3D_Project.GeneralInfo.ConvDX ^ 2)
            ' A zero soil area means there is no plug to model, so the tip value stays as
            ' computed.
            If AbearingSoil > 0 Then
                Dim SectionEtoD As ConcreteSection = MOD_3D_Project.NonHelicalSections(iIndex).GetConcreteSection

                'Store the properties of the Section (Diam or width.length,htot,SteelSection Factor)
                'Store the outer end bearing area
                'For H
                Dim Htot As Double = 0.0#
                ' Declared Integer and later set from the beam type enum; rectangular concrete
                ' keeps this initial 1 and so takes the pipe branch under method 0.
                Dim SteelSectionFactor As Integer = 1.0#
                Dim InnerBoxWidth As Double = 0.0#
                Dim InnerBoxHeight As Double = 0.0#
                If SectionEtoD.Type = ConcreteSection_Type.SteelSection Then
                    ' With no beam record there is no dimension to work from.
                    If SectionEtoD.SteelBMS.Count = 0 Then
                        Exit Sub
                    End If
                    With SectionEtoD.SteelBMS(0)
                        Htot = .BM.D * DS1.ProjectInfo.ConvDX
                        Select Case .BM.Type
                            Case steeljoistChordType.HSS_sections
                                ' For HSS boxes and unequal angles the governing size is the
                                ' diagonal, e.g. bf 0.3 and D 0.4 give 0.5, and both sides are
                                ' kept for the box factor; Circular_HSS keeps the plain D.
                                Htot = Math.Sqrt((.BM.bf) ^ 2 + (.BM.D) ^ 2) * DS1.ProjectInfo.ConvDX
                                InnerBoxWidth = .BM.bf * DS1.ProjectInfo.ConvDX
                                InnerBoxHeight = .BM.D * DS1.ProjectInfo.ConvDX
                            Case steeljoistChordType.Unequal_legs_Angle
                                Htot = Math.Sqrt((.BM.bf) ^ 2 + (.BM.D) ^ 2) * DS1.ProjectInfo.ConvDX
                                InnerBoxWidth = .BM.bf * DS1.ProjectInfo.ConvDX
                                InnerBoxHeight = .BM.D * DS1.ProjectInfo.ConvDX
                            Case steeljoistChordType.Circular_HSS
                        End Select
                        SteelSectionFactor = .BM.Type
                    End With
                    'For Concrete
                ElseIf SectionEtoD.Type = ConcreteSection_Type.Rectangular Then
                    'Rectangular section
                    Htot = SectionEtoD.H * DS1.ProjectInfo.ConvDX
                Else
                    Exit Sub
                End If

                Dim D As Double = Htot
                ' When UnitSystem is 1, sizes are scaled by ft_m so the dimension curves below
                ' receive them in the length unit they take.
                If DS1.ProjectInfo.UnitSystem = 1 Then
                    D = D * ft_m
                    InnerBoxWidth = InnerBoxWidth * ft_m
                    InnerBoxHeight = InnerBoxHeight * ft_m
                End If
                ' Ring area of the steel annulus: gross area minus soil area.
                Dim DiffAb As Double = (Abearing - AbearingSoil)
                ' -1 means no result; any method or shape not handled below leaves it negative, so
                ' the check after the Select skips the write.
                Dim QbPlugULT As Double = -1.0#
                ' Kept so CAPGEO can be capped by the unadjusted ultimate at the end.
                Dim QbULTorig As Double = HRES.MyTipPlate.CAPGEOULT(MyN)
                Select Case HA.PlugAnalysisMethod
                    Case 0 'German Standard by Hermann Fellenius
                        Select Case SteelSectionFactor
                            Case 1 'Pipe Section
                                Dim PI_inner As Double = CalculatePlugInnerResistance(P3, MyN, MyB, nF, MySoils, tempUserCode, DS1, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, MyXL, HP, HA, HRES, OptionLimitSVEtoTopOfPile)
                                ' The current ultimate tip capacity spread over Ah as a pressure,
                                ' then re-applied separately to the plug and ring areas.
                                Dim Qbr As Double = HRES.MyTipPlate.CAPGEOULT(MyN) / HP.MyTipPlate.Ah 'as pressure on the end of the ring 
                                Dim n1 As Double = 2.25 * Exp(-1.85 * (D)) ' equation 12.11 page 195 Basics of Foundation Design Bengt. H. Fellenius
                                Dim n2 As Double = Exp(-0.85 * D)
                                Dim QbPlug As Double = Qbr * AbearingSoil
                                Dim QbRing As Double = Qbr * DiffAb
                                'total resisitance
                                Dim NRF As Double = QbPlug * n1
                                Dim Qb_Soil As Double = PI_inner
                                ' The ring keeps full pressure, plug bearing is reduced by n1 and
                                ' weighted by PSI, and inner shaft resistance is weighted by X. At
                                ' D = 1.0, n1 ≈ 0.354, PSI = 0.5 and X = 0.63, giving QbRing +
                                ' 0.177·QbPlug + 0.63·PI_inner.
                                QbPlugULT = QbRing + GermanInnerfactorPSIforPlug(D) * NRF + GermanInnerfactorXforPlug(D) * Qb_Soil
                            Case 2, 10 'box-shapes
                                Dim PI_inner As Double = CalculatePlugInnerResistance(P3, MyN, MyB, nF, MySoils, tempUserCode, DS1, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, MyXL, HP, HA, HRES, OptionLimitSVEtoTopOfPile)
                                Dim Qbr As Double = HRES.MyTipPlate.CAPGEOULT(MyN) / HP.MyTipPlate.Ah 'as pressure on the end of the ring 
                                ' Clamping both sides bounds Ra between about 0.22 (1.0 × 0.5) and
                                ' 0.54 (0.3 × 0.29); e.g. 0.5 × 0.4 gives Ra ≈ 0.419.
                                InnerBoxHeight = max(InnerBoxHeight, 0.3)
                                InnerBoxHeight = min(InnerBoxHeight, 1.0)
                                InnerBoxWidth = max(InnerBoxWidth, 0.29)
                                InnerBoxWidth = min(InnerBoxWidth, 0.5)
                                Dim Ra As Double = 0.65 * Exp(-2.2 * (InnerBoxHeight * InnerBoxWidth)) ' equation 12.14 page 201 Basics of Foundation Design Bengt. H. Fellenius
                                Dim Qbplug As Double = Qbr * AbearingSoil
                                Dim Qbring As Double = Qbr * DiffAb
                                'total resisitance
                                Dim ToolQ As Double = Qbplug * Ra
                                Dim QbTip As Double = PI_inner
                                ' The plug contributes the smaller of reduced plug bearing and
                                ' inner shaft resistance.
                                QbPlugULT = Qbring + Math.Min(ToolQ, QbTip)
                        End Select

                    Case 1 'CPT Methods
                        Dim PI_inner As Double = CalculatePlugInnerResistance(P3, MyN, MyB, nF, MySoils, tempUserCode, DS1, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, MyXL, HP, HA, HRES, OptionLimitSVEtoTopOfPile)
                        Dim Qbr As Double = HRES.MyTipPlate.CAPGEOULT(MyN) / HP.MyTipPlate.Ah 'as pressure on the end of the ring 
                        Dim Qbplug As Double = Qbr * AbearingSoil
                        Dim Qbring As Double = Qbr * DiffAb
                        ' With Ra fixed at 1, the plug term is simply min(full plug bearing, inner
                        ' shaft resistance).
                        Dim Ra As Integer = 1
                        Dim ToolQ As Double = Qbplug * Ra
                        Dim QbTip As Double = PI_inner
                        QbPlugULT = Qbring + Math.Min(((Ra) * ToolQ), QbTip)

                    Case 2 'The German National Annex to EN 1997 2005 
                        Dim PI_inner As Double = CalculatePlugInnerResistance(P3, MyN, MyB, nF, MySoils, tempUserCode, DS1, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, STRP, MyXL, HP, HA, HRES, OptionLimitSVEtoTopOfPile)
                        Dim Qbr As Double = HRES.MyTipPlate.CAPGEOULT(MyN) / HP.MyTipPlate.Ah 'as pressure on the end of the ring 
                        ' At D = 1.0, Nb ≈ 0.286 and Ns ≈ 0.586, so the result is about
                        ' 0.586·Qbring + 0.286·min(Qbplug, PI_inner).
                        Dim Nb As Double = LuekingPlug_Nb(D)
                        Dim Ns As Double = LuekingPlug_Ns(D)

                        Dim Qbplug As Double = Qbr * AbearingSoil
                        Dim Qbring As Double = Qbr * DiffAb
                        Dim Ra As Double = GermanInnerfactorPSIforPlug(D)
                        Dim Rb As Double = GermanInnerfactorXforPlug(D)
                        'total resisitance
                        QbPlugULT = Qbring * Ns + Math.Min(Qbplug, PI_inner) * Nb
                End Select
                ' Only a negative total blocks the write; a positive total replaces the ultimate
                ' even when it exceeds the original.
                If QbPlugULT < 0 Then Exit Sub
                HRES.MyTipPlate.CAPGEOULT(MyN) = QbPlugULT
                Dim FS As Double = QbPlugULT / QbULTorig
                ' CAPGEO takes the smaller of the new and original ultimate, so a raised ultimate
                ' never lifts CAPGEO above the original ultimate.
                HRES.MyTipPlate.CAPGEO(MyN) = min(QbPlugULT, QbULTorig)
            End If
            'exit the procedure
            Exit Sub
        End Sub
        ''' <summary>
        ''' Computes shaft resistance of the soil column inside the pile on a modified copy of the
        ''' stress points, returning -1 when the copy has no depth array. It runs the down-drag
        ''' stress update on that copy with a fresh MyXL1, so the caller's MyXL is not passed in. It
        ''' then strips strength above the plug node, scales lateral coefficients below it, and
        ''' returns Return_ShaftGEoNH for the copy.
        ''' </summary>
        Function CalculatePlugInnerResistance(ByRef P3 As Project3D_Deep, ByVal MyN As Integer, ByVal MyB As Boring, ByVal nF As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseSoilBonds As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef STRP As StressPoint, ByRef MyXL As MyXML_Result, ByRef HP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef HRES As HelicalPileResults, ByVal OptionLimitSVEtoTopOfPile As Boolean)
            Dim iPLUG1 As Integer = 0
            Dim StrpN As StressPoint = SetInnerPlugStressPoints(MyN, DS.Stages(MyN), STRP, HP, iPLUG1, DS.ProjectInfo)
            If StrpN.Z Is Nothing Then
                Return -1
            Else
                '::=========================================================================================================
                '::	Create a new 3D insance of the PILE FOR A STATIC CALCULATION 
                '::=========================================================================================================
                Dim MyXL1 As New MyXML_Result
                '::= CALCULATE THE NEW STRESS POINTS ACCOUNTING FOR THE EFFECT OF DOWN-DRAG FORCES
                '::= THIS METHOD UPDATES THE NEW NORMAL AND SHEAR STRESSES IN THE STRESSPOINT 
                CalculateStressPointDesignShearNH(P3, MyN, MyB, nF, MySoils, tempUserCode, DS, UseSoilBonds, UseCustomLineMode, UseSlopeCodeB, tempECHO, StrpN, MyXL1, HP, HA, HRES, OptionLimitSVEtoTopOfPile, True, True)
                ' Methods 0 and 2 keep 1.25; only the CPT method takes the user's HA.PlugKfactor.
                Dim PlugKfactor As Double = 1.25
                Select Case HA.PlugAnalysisMethod
                    Case 1 'CPT Method
                        PlugKfactor = HA.PlugKfactor
                    Case 0 'German DIN
                        'auto
                    Case 2 'EC7
                        'auto
                End Select
                'REVERSE ANY DOWN DRAG CALCULATIONS
                For iPLUG = 0 To iPLUG1
                    ' Nodes 0 through iPLUG1 inclusive lose shaft stress, lateral coefficient,
                    ' cohesion and friction, so only soil below the plug node resists.
                    StrpN.tf_shaft(iPLUG) = 0.0#
                    StrpN.KhLat(iPLUG) = 0.0#
                    StrpN.c(iPLUG) = 0.0#
                    StrpN.fr(iPLUG) = 0.0#
                Next
                ' Node iPLUG1 is already zero, so in effect only deeper nodes are scaled; e.g.
                ' KhLat 0.8 becomes 1.0 with the 1.25 factor.
                For iPLUG = iPLUG1 To StrpN.Z.GetUpperBound(0)
                    StrpN.KhLat(iPLUG) *= PlugKfactor
                Next
                Return Return_ShaftGEoNH(DS, StrpN, HP)
            End If
        End Function
        ''' <summary>
        ''' Returns a copy of STRP whose stresses restart at the plug bottom, and reports that node
        ''' index through iPLUG1.
        ''' </summary>
        Function SetInnerPlugStressPoints(ByRef MyN As Integer, ByRef ST As Stage, ByRef STRP As StressPoint, ByRef SP As Helical_Pile, ByRef iPLUG1 As Integer, ByRef MyI As ProjectInformation) As StressPoint
            ' The default plug depth is 20% of the first shaft dimension, e.g. 0.6 with ConvDX 1
            ' gives 0.12; user mode substitutes PlugDepthUser without ConvDX scaling.
            Dim PlugDpth As Double = STRP.D_Shaft(0) * 0.2 * MyI.ConvDX
            If ST.HelicalSettings.PlugDepthMode = pileTipPlugDepthMode.SpecifyPlugDepth Then PlugDpth = ST.HelicalSettings.PlugDepthUser
            Dim StrpN As StressPoint = New StressPoint()
            Dim iAboveGWT As Integer = 0
            ' iAboveGWT becomes the node just before the first node from 1 with positive effective
            ' stress, and stays 0 if there is none.
            For i As Integer = 1 To STRP.Z.GetUpperBound(0) Step 1
                If STRP.SVeff(i) > 0 Then
                    iAboveGWT = i - 1 ' getStressPoint of the Depth where SigmaVeff>0
                    Exit For
                End If
            Next
            Dim iPLUG1_ As Integer = 0
            ' Finds the first node lying at least PlugDpth beyond iAboveGWT; if none reaches it,
            ' iPLUG1_ stays 0.
            For i As Integer = (iAboveGWT + 1) To STRP.Z.GetUpperBound(0) Step 1
                If StressPointDistanceFromNodes(iAboveGWT, i, STRP) >= PlugDpth Then
                    iPLUG1_ = i
                    Exit For
                End If
            Next
            ' Total stress gained over the plug length, later removed from every deeper node.
            Dim DiffInterfaceSVTOT As Double = STRP.SVtot(iPLUG1_) - STRP.SVtot(iAboveGWT)
            CopyStressPoint(STRP, StrpN)
            With StrpN
                ' Down to the plug node, soil carries only pore pressure: no effective stress,
                ' cohesion or friction.
                For i As Integer = 0 To iPLUG1_ Step 1
                    'for conditions above the interface point
                    .SVeff(i) = 0.0#
                    .SVtot(i) = .U(i)
                    .SL(i).c = 0.0#
                    .SL(i).FR = 0.0#
                Next
                ' Example: a drop of 6, with a node at SVtot 40 and U 10, gives SVtot 34 and SVeff
                ' 24; both values are floored at 0.
                For i As Integer = (iPLUG1_ + 1) To STRP.Z.GetUpperBound(0) Step 1
                    .SVtot(i) += -DiffInterfaceSVTOT
                    .SVtot(i) = Math.Max(.SVtot(i), 0)
                    .SVeff(i) = .SVtot(i) - .U(i)
                    .SVeff(i) = Math.Max(.SVeff(i), 0)
                Next
            End With
            iPLUG1 = iPLUG1_
            Return StrpN
        End Function
        ''' <summary>
        ''' PSI is 1 up to 0.5, 0 from 1.5, and linear between, e.g. 0.8 gives 0.7.
        ''' </summary>
        Function GermanInnerfactorPSIforPlug(ByRef dMeters As Double) As Double
            Dim PSIf As Double
            If dMeters <= 0.5 Then
                PSIf = 1.0
            ElseIf dMeters >= 1.5 Then
                PSIf = 0.0
            Else
                PSIf = 1.5 - dMeters
            End If
            Return PSIf
        End Function
        ''' <summary>
        ''' X is 0 up to 0.5 and 1 from 1.5; the quadratic meets both ends (0.5 gives 0.0, 1.5 gives
        ''' 1.0) and gives about 0.409 at 0.8.
        ''' </summary>
        Function GermanInnerfactorXforPlug(ByRef dMeters As Double) As Double
            Dim Xf As Double
            If dMeters <= 0.5 Then
                Xf = 0.0
            ElseIf dMeters >= 1.5 Then
                Xf = 1.0
            Else
                Xf = -0.52 * dMeters ^ 2 + 2.04 * dMeters - 0.89 'From These resutls found that quandratic function
            End If
            Return Xf
        End Function
        ''' <summary>
        ''' Nb is 1 below 0.3, then the exponential runs from 0.663 at 0.3 to 0.139 at 1.6, then the
        ''' line runs from 0.134 to 0.12 at 3; above 3 no branch assigns it, so it returns 0.
        ''' </summary>
        Function LuekingPlug_Nb(ByRef dMeters As Double) As Double
            Dim Nb As Double
            If dMeters < 0.3 Then
                Nb = 1.0
            ElseIf dMeters <= 1.6 Then
                Nb = 0.95 * Exp(-1.2 * dMeters)
            ElseIf dMeters <= 3 Then
                Nb = -0.01 * (dMeters) + 0.15
            End If
            Return Nb
        End Function
        ''' <summary>
        ''' Ns is 1 below 0.3, then the exponential runs from 0.911 at 0.3 to about 0.401 at 1.6,
        ''' meeting the constant 0.4 used up to 3; above 3 it returns 1.0.
        ''' </summary>
        Function LuekingPlug_Ns(ByRef dMeters As Double) As Double
            Dim Ns As Double
            If dMeters < 0.3 Then
                Ns = 1.0
            ElseIf dMeters <= 1.6 Then
                Ns = 1.1 * Exp(-0.63 * dMeters)
            ElseIf dMeters <= 3 Then
                Ns = 0.4
            Else
                Ns = 1.0
            End If
            Return Ns
        End Function
        ''' <summary>
        ''' The angle is used in degrees, after DEG conversion when IsRAD; from 41° Ku is fixed at
        ''' 0.97, and below that Find_VALatX reads it from the paired table into Ku.
        ''' </summary>
        Shared Function Meyrhoff_Ku(ByRef FR As Double, ByRef IsRAD As Boolean) As Double
            Dim FR_ As Double = FR
            If IsRAD Then FR_ = DEG(FR)
            If FR_ >= 41 Then
                Return 0.97
            Else
                Dim xs() As Double = {0, 4, 14, 20, 30, 41}
                Dim ys() As Double = {0.65, 0.68, 0.8, 0.84, 0.92, 0.97}
                Dim Ku As Double
                Find_VALatX(xs, ys, FR_, Ku)
                Return Ku
            End If
        End Function
        ''' <summary>
        ''' Same pattern on an angle grid ending at 48°, where m reaches its cap of 0.6.
        ''' </summary>
        Shared Function Meyerhoff_m(ByRef FR As Double, ByRef IsRAD As Boolean) As Double
            Dim FR_ As Double = FR
            If IsRAD Then FR_ = DEG(FR)
            If FR_ >= 48 Then
                Return 0.6
            Else
                Dim xs() As Double = {0, 20, 25, 30, 35, 40, 45, 48}
                Dim ys() As Double = {0, 0.05, 0.1, 0.15, 0.25, 0.35, 0.5, 0.6}
                Dim m As Double
                Find_VALatX(xs, ys, FR_, m)
                Return m
            End If
        End Function
        ''' <summary>
        ''' Same angle grid as m, with the cap value 7.6 returned from 48° upward.
        ''' </summary>
        Shared Function Meyerhoff_maxS(ByRef FR As Double, ByRef IsRAD As Boolean) As Double
            Dim FR_ As Double = FR
            If IsRAD Then FR_ = DEG(FR)
            If FR_ >= 48 Then
                Return 7.6
            Else
                Dim xs() As Double = {0, 20, 25, 30, 35, 40, 45, 48}
                Dim ys() As Double = {1, 1.12, 1.3, 1.6, 2.25, 3.45, 5.5, 7.6}
                Dim Smax As Double
                Find_VALatX(xs, ys, FR_, Smax)
                Return Smax
            End If
        End Function
        ''' <summary>
        ''' The angle is capped at 48 and the exponential is floored at 1: 30° gives about 4.04, 48°
        ''' about 10.6, and the floor governs below about 4°.
        ''' </summary>
        Shared Function Meyerhoff_H_by_Diam(ByRef FR As Double, ByRef IsRAD As Boolean) As Double
            Dim FR_ As Double = FR
            If IsRAD Then FR_ = DEG(FR)
            FR_ = Min(FR_, 48)
            Dim HbyDiam As Double = 0.8091 * Exp(0.0536 * FR_)
            Return max(HbyDiam, 1.0)
        End Function
        ''' <summary>
        ''' For helical piles under the RIL code, it lowers the uplift capacity of the plate at the
        ''' highest index when a Meyerhoff-Adams uplift from that index's stress node is smaller. It
        ''' does nothing when external RC data is both requested and present.
        ''' </summary>
        Shared Sub UpliftResistance_RIL_Code_Helicals(ByRef SP As Helical_Pile, ByRef HRES As HelicalPileResults, ByRef HA As Helical_Analysis_Settings, ByRef MyN As Integer, ByRef H As Helical_Anchor, ByRef MyI As ProjectInformation, ByVal OptUseExternalRC As Boolean, ByRef MyXML As MyXML_Result)
            If SP.IsHelical = False Then Exit Sub
            If Not HA.BearingCapEquation = PileBearingCapMeth.RILCode Then Exit Sub
            If OptUseExternalRC = True And H.HasExternalRC = True Then Exit Sub 'use the RC coming from Another RC Data
            Dim iTopPlate As Integer = SP.MyPlates.GetUpperBound(0)
            Dim iTIP As Integer = H.MyPlates.GetUpperBound(0)
            Dim MyPL As Helical_Plate = H.MyPlates(iTIP)
            Dim TopUpliftDiffZsp As Double = Math.Sqrt((SP.X - SP.MyPlates(iTopPlate).X) ^ 2 + (SP.MyPlates(iTopPlate).Y - SP.Y) ^ 2 + (SP.MyPlates(iTopPlate).Z - SP.Z) ^ 2)
            Dim iSTRPtop As Integer = 0

            ' Both distances are rounded to 4 decimals so that tiny floating differences cannot
            ' skip the matching node; if no node reaches the plate, iSTRPtop stays 0.
            For i As Integer = 1 To HRES.StressPoints(MyN).Z.GetUpperBound(0) Step 1
                If Math.Round(StressPointDistanceFromPileStart(SP, HRES.StressPoints(MyN), i), 4) >= Math.Round(TopUpliftDiffZsp, 4) Then
                    iSTRPtop = i
                    Exit For
                End If
            Next
            Dim UpliftResOfPileAnchor = HRES.MyPlates(iTopPlate).CAPGEOULT_TENS(MyN)
            ' n1 is the ultimate-to-allowable ratio already stored for this plate, reused below to
            ' derive the new allowable.
            Dim n1 As Double = HRES.MyPlates(iTopPlate).CAPGEOULT_TENS(MyN) / HRES.MyPlates(iTopPlate).CAPGEO_TENS(MyN) 'This is the FS from MAIN ANALYSIS
            Dim n2 As Double = UpliftResistanceMeyerhoffAdams(SP, HRES.StressPoints(MyN), iSTRPtop, MyN, MyPL, MyI, MyXML)
            'if n2> n1 this means the RC is greater than uplift pile
            'So we can apply the benefit in compression by addiing shaft anchors wich will be carried by the pile
            If n2 < UpliftResOfPileAnchor Then
                HRES.MyPlates(iTopPlate).CAPGEOULT_TENS(MyN) = n2
                HRES.MyPlates(iTopPlate).CAPGEO_TENS(MyN) = n2 / n1
            End If
        End Sub


    End Class
End Module
