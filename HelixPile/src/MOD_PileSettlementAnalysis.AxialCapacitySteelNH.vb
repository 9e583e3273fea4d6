' Computes the structural axial capacity of pile sections, maps it onto the stress points along
' the pile, and then compares the mobilized axial force with that capacity. The steel routine adds
' steel area times design yield stress to optional internal and external concrete terms, and
' writes each step to the XML report. CalculatePcapOnStressPoints fills Pcap on each stress point
' by choosing a capacity route for its non-helical section. PerformSTRcheckMOBILIZED reads those
' Pcap values together with axial forces already set on PYpileRES, so it must run after them. The
' NH_ULT and NH_DES routines return the weakest section capacity.
Imports HelixPile.MOD_SectionEngine
Imports HelixPile.MOD_Sections
Imports HelixPile.MOD_Sections.SectionsProperties
Imports HelixPile.MOD_1Dpile
Imports Clipper2Lib
Imports System.Numerics
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Returns FyDes_St*Ast*ConvFY, and for a nonnegative LoadType adds the internal and
        ''' external concrete terms. Example: Ast=1000, design stress 300, ConvFY=0.001 gives a
        ''' steel term of 300; internal concrete of 20000 at 20 adds 400, for R=700. Ace and R rely
        ''' on the language's zero default for Double, so a skipped term adds nothing.
        ''' </summary>
        Public Function AxialCapacityWithPileSTRcodeSteel(ByRef SP As Helical_Pile,
                                                          ByRef LoadType As Integer,
                                                          ByRef C As PileResistanceSTR,
                                                          ByRef MyI As ProjectInformation,
                                                          ByRef BM As SteelBeam,
                                                          ByRef OptBeamIsInt As Boolean,
                                                          ByRef MyXML As MyXML_Result,
                                                          ByVal A_Conc_Int As Double,
                                                          ByVal A_Conc_Ext As Double,
                                                          ByVal Fc As Double,
                                                          ByRef IsConfinedInRockB As Boolean) As Double
            Dim R As Double
            Dim FyDes_St As Double
            Dim FyDes_E As Double
            Dim FyDes_I As Double
            Dim Ast As Double
            Dim Aci As Double
            Dim Ace As Double
            'Capacity steel ---------------------------------
            Dim MAI As Integer
            ' MAI is the material option passed to ReturnDesignFy_Material: 1 when the beam is
            ' internal, otherwise 2.
            MAI = 2
            If OptBeamIsInt Then MAI = 1
            MyXML.Add_SimpleText("Calculate axial structural pile capacity per " & C.Decribe)
            Dim D As Double = BM.D
            FyDes_St = C.ReturnDesignFy_Material(LoadType, MyI, BM.Fy, SP, D, MAI, False, "f", "y.ext", MyXML)
            Ast = BM.A
            ' R starts at zero, so after this line it holds only the steel term.
            R += FyDes_St * Ast * MyI.ConvFY
            MyXML.Add_SimpleEqual("Steel area A", "st", Math.Round(Ast, MyI.RoundA), MyI.UnitA)
            MyXML.Add_SimpleEqual("Design steel stress f", "y.des", Math.Round(FyDes_St, MyI.RoundF), MyI.UnitFy)
            'Concrete
            '------------------------------------------------------------
            If LoadType >= 0 Then
                ' Only a nonnegative LoadType reaches here, and the report labels this case
                ' compression, so concrete is added on top of steel.
                MyXML.Add_TwoParameterMultiply("Steel section capacity R", "STR.STL", "A", "st", "f", "y.des", Math.Round(R, MyI.RoundF), MyI.UnitF)
                ' External concrete uses option 8 by default and 7 when it is confined in rock;
                ' ReturnPileConcreteType uses the same codes.
                Dim OptionExtConc As Integer = 8

                If IsConfinedInRockB Then
                    MyXML.Add_SimpleText("External concrete is confined by rock.")
                    OptionExtConc = 7
                End If

                ' Internal concrete always uses option 6, whether or not it is confined in rock.
                FyDes_I = C.ReturnDesignFy_Material(LoadType, MyI, Fc, SP, D, 6, False, "f", "c.int", MyXML)
                FyDes_E = C.ReturnDesignFy_Material(LoadType, MyI, Fc, SP, D, OptionExtConc, False, "f", "c.ext", MyXML)
                Aci = A_Conc_Int * FyDes_I * MyI.ConvFY
                MyXML.Add_SimpleEqual("Internal concrete A", "conc.int", Math.Round(A_Conc_Int, MyI.RoundA), MyI.UnitA)
                MyXML.Add_SimpleEqual("Design conc. stress f", "c.des.int", Math.Round(FyDes_I, MyI.RoundF), MyI.UnitFy)
                MyXML.Add_TwoParameterMultiply("Concrete area capacity R", "STR.CONC.INT", "A", "conc.int", "f", "c.des.int", Math.Round(Aci, MyI.RoundF), MyI.UnitF)

                ' A negative external area skips this block and leaves Ace at zero; a zero area
                ' still enters and contributes zero.
                If A_Conc_Ext >= 0 Then
                    Ace = A_Conc_Ext * FyDes_E * MyI.ConvFY
                    MyXML.Add_SimpleEqual("External concrete A", "conc.ext", Math.Round(A_Conc_Ext, MyI.RoundA), MyI.UnitA)
                    MyXML.Add_SimpleEqual("Design conc. stress f", "c.ext", Math.Round(FyDes_E, MyI.RoundF), MyI.UnitFy)
                    MyXML.Add_TwoParameterMultiply("Concrete area capacity R", "STR.CONC.EXT", "A", "conc.ext", "f", "c.des.ext", Math.Round(Ace, MyI.RoundF), MyI.UnitF)
                End If

                Dim TotalConcCap As Double

                ' When the external block was skipped, this total equals Aci alone.
                TotalConcCap = Ace + Aci
                MyXML.Add_TwoParameterAdd("Total concrete capacity R", "STR.CONC", "R", "STR.CONC.INT", "R", "STR.CONC.EXT", Math.Round(TotalConcCap, MyI.RoundF), MyI.UnitF & " total compression.")
                R = R + TotalConcCap
                MyXML.Add_TwoParameterAdd("Total section capacity R", "STR.TOT", "R", "STR.CONC", "R", "STR.STL", Math.Round(R, MyI.RoundF), MyI.UnitF & " total compression.")

            Else
                ' On the tension path concrete is ignored and R is the steel term only.
                MyXML.Add_TwoParameterMultiply("Steel section capacity R", "STR.STL", "A", "st", "f", "y.des", Math.Round(R, MyI.RoundF), MyI.UnitF & " steel only, tension.")
            End If

            Return R
        End Function
        ''' <summary>
        ''' Evaluates every segment in SP.Li with OptUseFS False and FS 1.0, then returns the
        ''' minimum. Example: 500, 320 and 410 give 320. SP.Li must be non-empty, otherwise rint(0)
        ''' throws.
        ''' </summary>
        Public Function AxialCapacityWithPileSTRcode_NH_ULT(ByRef SP As Helical_Pile,
                                                        ByRef LoadType As Integer,
                                                        ByRef C As ConcreteCode,
                                                        ByRef S As Steel_Code,
                                                        ByRef MyI As ProjectInformation,
                                                        ByRef TD As TimberDesignCode,
                                                        ByRef P3 As Project3D_Deep) As Double
            Dim R As Double
            Dim rint As New List(Of Double)
            For i = 1 To SP.Li.Count
                rint.Add(AxialCapacityUltStructuralCodes(SP, P3.NonHelicalSections(SP.Li(i - 1).NonHelicalIndex), LoadType, P3, C, S, MyI, TD, False, 1.0, False, 0, 0.0F))
            Next
            R = rint(0)
            For i = 2 To rint.Count
                R = Math.Min(R, rint(i - 1))
            Next
            Return R
        End Function
        ''' <summary>
        ''' Same minimum over all segments as the ULT variant, but passes the caller's OptUseFS and
        ''' FS so a safety factor can be applied.
        ''' </summary>
        Public Function AxialCapacityWithPileSTRcode_NH_DES(ByRef SP As Helical_Pile,
                                                        ByRef LoadType As Integer,
                                                        ByRef C As ConcreteCode,
                                                        ByRef S As Steel_Code,
                                                        ByRef MyI As ProjectInformation,
                                                        ByRef TD As TimberDesignCode,
                                                        ByRef OptUseFS As Boolean,
                                                        ByRef FS As Double,
                                                        ByRef P3 As Project3D_Deep) As Double
            Dim R As Double
            Dim rint As New List(Of Double)
            For i = 1 To SP.Li.Count
                rint.Add(AxialCapacityUltStructuralCodes(SP, P3.NonHelicalSections(SP.Li(i - 1).NonHelicalIndex), LoadType, P3, C, S, MyI, TD, OptUseFS, FS, False, 0, 0.0F))
            Next
            R = rint(0)
            For i = 2 To rint.Count
                R = Math.Min(R, rint(i - 1))
            Next
            Return R
        End Function
        ''' <summary>
        ''' NH is late-bound, so its members are resolved at run time. Section types 3 and 4 return
        ''' -1 as a no-ratio marker; any other type returns 100*As/Ag. Example: As=2000 and
        ''' Ag=100000 give 2.
        ''' </summary>
        Public Shared Function ReturnReinforcementPercent(ByRef NH As Object) As Double
            If NH.SectionType = 3 Then Return -1
            If NH.SectionType = 4 Then Return -1
            Dim TOT_LongAs As Double
            Dim GROSS_A As Double
            Dim CSEC As New ConcreteSection(1) 'Place holder
            CSEC = NH.getConcreteSection
            TOT_LongAs = CSEC.ReturnTotalLongBarArea
            ' The bar area is passed in so the gross area is derived from it.
            GROSS_A = CSEC.ReturnGrossConcreteArea(TOT_LongAs)
            Return 100 * TOT_LongAs / GROSS_A 'Return percentage
        End Function
        ''' <summary>
        ''' Maps the installation method to the concrete option code. Method 2 uses
        ''' PrecastTypeDriven (0 gives 4, 1 gives 5). Methods 1, 3 and 4 return 7 in rock, else 6
        ''' with an external casing, else 8. Methods 5 and 6 return 8, and anything unmatched
        ''' returns 0.
        ''' </summary>
        Public Function ReturnPileConcreteType(ByRef IsConfinedByRock As Boolean,
                                               ByRef CSEC As ConcreteSection,
                                               ByRef SP As Helical_Pile) As Integer
            Dim OptionExtConc As Integer = 0
            Select Case SP.PileInstallMethod
                Case = 2
                    Select Case SP.PrecastTypeDriven
                        Case = 0
                            OptionExtConc = 4
                        Case = 1
                            'Helical piers with spun cast pile - confined in EI
                            OptionExtConc = 5
                    End Select
                Case = 1
                    ' Rock confinement is tested first, so a cased section in rock still gets 7.
                    If IsConfinedByRock Then
                        OptionExtConc = 7
                    Else
                        OptionExtConc = 8
                        If CSEC.HasExternalCasing Then
                            OptionExtConc = 6
                        End If
                    End If
                Case = 4
                    If IsConfinedByRock Then
                        OptionExtConc = 7
                    Else
                        OptionExtConc = 8
                        If CSEC.HasExternalCasing Then
                            OptionExtConc = 6
                        End If
                    End If
                Case = 3
                    If IsConfinedByRock Then
                        OptionExtConc = 7
                    Else
                        OptionExtConc = 8
                        If CSEC.HasExternalCasing Then
                            OptionExtConc = 6
                        End If
                    End If
                Case 5, 6
                    OptionExtConc = 8
            End Select
            Return OptionExtConc
        End Function
        ''' <summary>
        ''' Returns the smallest and largest stress-point indices whose distance from the start lies
        ''' strictly between L1 and l2. Points exactly at a bound are excluded. If no point
        ''' qualifies, index1 stays at the upper bound and index2 at 0, so index1 &gt; index2.
        ''' </summary>
        Public Sub GetNodeIndexes(ByRef index1 As Integer, ByRef index2 As Integer, ByRef STRP As StressPoint,
                                  ByVal L1 As Single, ByVal l2 As Single)
            'Sub used to find the index of the start of the current non-helical section.
            'Initialization
            Dim eBPdist As Single
            Dim i4 As Integer
            ' index1 starts high and index2 starts low so that Min and Max can narrow them onto
            ' the matching range.
            index1 = STRP.Z.GetUpperBound(0)
            index2 = 0
            For i4 = 0 To STRP.Z.GetUpperBound(0)
                eBPdist = StressPointDistanceFromStart(i4, STRP)
                If eBPdist > L1 And eBPdist < l2 Then
                    index1 = Math.Min(index1, i4)
                    index2 = Math.Max(index2, i4)
                End If
            Next i4
        End Sub
        ''' <summary>
        ''' For each stress point, finds the first SP.Li segment whose NonHelicalIndex matches the
        ''' point's NHsectionID. Tapered segments compute Pcap from their geometry at that point;
        ''' untapered segments copy capVal at the segment's position in SP.Li.
        ''' </summary>
        Public Sub CalculatePcapOnStressPoints(ByRef STRP As StressPoint,
                                               capVal As List(Of Double),
                                               ByRef LoadType As Integer,
                                               ByRef C As PileResistanceSTR,
                                               ByRef MyI As ProjectInformation,
                                               ByRef MyXML As MyXML_Result,
                                               ByRef SP As Helical_Pile,
                                               ByRef HA As Helical_Analysis_Settings,
                                               ByRef P3 As Project3D_Deep)
            Dim i1, i3 As Integer
            Dim eBPdist As Single
            Dim Abearing As Object
            Dim Capacity As Double
            Dim IsConfinedInRockT As Boolean
            ' This local variable hides the IsConfinedInRock function inside this method.
            Dim IsConfinedInRock As Boolean
            'scan each element K on stress point
            For i1 = 1 To STRP.X.GetUpperBound(0) - 1
                For i3 = 1 To SP.Li.Count
                    ' Exit For after each assignment means only the first matching segment is
                    ' used.
                    If SP.Li.Item(i3 - 1).NonHelicalIndex = STRP.NHsectionID(i1 - 1) Then
                        'Stress point element K in non-helical section J
                        eBPdist = (StressPointDistanceFromStart(i1 - 1, STRP) - SP.Li.Item(i3 - 1).Li) / -SP.Li.Item(i3 - 1).dL
                        If SP.Li.Item(i3 - 1).IsTampered Then
                            ' Type 4 sections take the concrete/timber route, with soil type 5 at
                            ' this point treated as rock confinement.
                            If MOD_3D_Project.NonHelicalSections(SP.Li.Item(i3 - 1).NonHelicalIndex).SectionType = 4 Then
                                Abearing = MOD_3D_Project.NonHelicalSections(SP.Li.Item(i3 - 1).NonHelicalIndex).getAbearing(SP.PileTipIsPlugged(), eBPdist, SP.Li.Item(i3 - 1).PreviousSection, True)
                                IsConfinedInRockT = (STRP.SL(i1 - 1).SoilType = 5)
                                Capacity = AxialCapacityWithPileSTRcodeConcTimb(P3, HA, SP, LoadType, C, MyI,
                                                                                P3.NonHelicalSections(SP.Li.Item(i3 - 1).NonHelicalIndex).getConcreteSection,
                                                                                MyXML, IsConfinedInRockT, Abearing)
                                STRP.PYpileRES(i1 - 1).Pcap = Capacity
                                Exit For
                            End If
                            ' A tapered section that is neither type 3 nor type 4 leaves the loop
                            ' without assigning Pcap.
                            If Not MOD_3D_Project.NonHelicalSections(SP.Li.Item(i3 - 1).NonHelicalIndex).SectionType = 3 Then
                                Exit For
                            End If
                            Dim CSEC As ConcreteSection = P3.NonHelicalSections(SP.Li.Item(i3 - 1).NonHelicalIndex).getConcreteSection
                            ' A steel section carrying concrete uses the overload with the
                            ' internal and external areas and Fc; rock confinement is decided from
                            ' this point's soil type alone.
                            If CSEC.SteelSecHasConc Then
                                IsConfinedInRock = (STRP.SL(i1 - 1).SoilType = 5)
                                Dim A2 As Double = CSEC.SteelSection_ExternalConcreteArea
                                Dim A1 As Double = CSEC.SteelSection_InternalConcreteArea
                                Capacity = AxialCapacityWithPileSTRcodeSteel(SP, LoadType, C, MyI, P3.NonHelicalSections(SP.Li.Item(i3 - 1).NonHelicalIndex).getSteelSection,
                                                                             P3.NonHelicalSections(SP.Li.Item(i3 - 1).NonHelicalIndex).isInternal, MyXML, A1, A2, CSEC.Fc, IsConfinedInRock)
                                STRP.PYpileRES(i1 - 1).Pcap = Capacity
                                Exit For
                            End If
                            ' Bare steel asks for the steel section at eBPdist and passes no
                            ' concrete arguments.
                            Capacity = AxialCapacityWithPileSTRcodeSteel(SP, LoadType, C, MyI, P3.NonHelicalSections(SP.Li.Item(i3 - 1).NonHelicalIndex).getSteelSection(eBPdist, SP.Li.Item(i3 - 1).PreviousSection, True),
                                                                         P3.NonHelicalSections(SP.Li.Item(i3 - 1).NonHelicalIndex).isInternal, MyXML)
                            STRP.PYpileRES(i1 - 1).Pcap = Capacity
                            Exit For
                        End If
                        'Pcap is provided for each element directly on stress point.
                        STRP.PYpileRES(i1 - 1).Pcap = capVal(i3 - 1)
                        Exit For
                    End If
                Next i3
            Next i1
        End Sub
        ''' <summary>
        ''' Returns True only if every point from i1 to i2 inclusive has soil type 5. If i1 &gt; i2
        ''' the loop does not run and the result is True.
        ''' </summary>
        Public Function IsConfinedInRock(ByRef STRP As StressPoint, ByVal i1 As Integer, ByVal i2 As Integer) As Boolean
            IsConfinedInRock = True
            For i4 = i1 To i2
                If STRP.SL(i4).SoilType <> 5 Then
                    IsConfinedInRock = False
                    Exit For
                End If
            Next i4
        End Function
        ''' <summary>
        ''' Sets StressCheckP on every point to the larger of |Paxial/Pcap| and |PaxialBot/Pcap| and
        ''' returns the maximum over the pile. Example: Pcap 200, Paxial -150, PaxialBot 90 gives
        ''' ratios 0.75 and 0.45, so 0.75. PcapCRIT returns the Pcap at the governing point.
        ''' </summary>
        Public Function PerformSTRcheckMOBILIZED(ByRef STRP As StressPoint, ByRef PcapCRIT As Double) As Double
            Dim i4 As Integer
            Dim ratio1 As Double
            Dim ratio2 As Double
            ' PcapCRIT stays 0 if no point ever exceeds the running maximum, which starts at 0.
            PcapCRIT = 0
            For i4 = 0 To STRP.PYpileRES.GetUpperBound(0)
                If STRP.PYpileRES(i4).Pcap > 0 Then
                    'Potential Capacity is defined as strength of the section. 
                    'Capacity is based on material geometry inferred. Not the state of stress. 
                    ' the state of stress is inferred by the mobilized stress on the section. 
                    ratio1 = Math.Abs(STRP.PYpileRES(i4).Paxial / STRP.PYpileRES(i4).Pcap)
                    ratio2 = Math.Abs(STRP.PYpileRES(i4).PaxialBot / STRP.PYpileRES(i4).Pcap)
                    STRP.PYpileRES(i4).StressCheckP = Math.Max(ratio1, ratio2)
                Else
                    ' A negative Pcap also lands here, so it is flagged with the same ratio of
                    ' 100.
                    STRP.PYpileRES(i4).StressCheckP = 100 ' Capacity of zero can cause issues.
                End If
                ' This comparison runs before the maximum is updated, so a later point with an
                ' equal ratio does not replace PcapCRIT.
                If STRP.PYpileRES(i4).StressCheckP > PerformSTRcheckMOBILIZED Then PcapCRIT = STRP.PYpileRES(i4).Pcap
                PerformSTRcheckMOBILIZED = Math.Max(PerformSTRcheckMOBILIZED, STRP.PYpileRES(i4).StressCheckP)
            Next i4
        End Function

    End Class
End Module
