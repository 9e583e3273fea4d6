''' <summary>
''' Selects and evaluates LCPC 1982 CPT curves for shaft friction and tip resistance. The
''' constructor fills CapMethodsFS with side curves and TipMethodsFS with tip curves through
''' CPT_PileMethod. Return_fs and Return_Qult each turn the pile type, plus the exterior material
''' for the shaft, into a group. That group and the soil type give a list index through
''' SelectSideCurve or SelectTipCurve, and the first entry of that curve's CapMethods is evaluated
''' at qC. The index constants are used only as list positions, so they must match the order in
''' which the lists are filled.
''' </summary>
Module MOD_CPT_LCPC_Method_1983

    Public Class CPT_LCPC_Method_1982
        ''' <summary>
        ''' These values are what SelectTipCurve matches as Case 0 and Case 1.
        ''' </summary>
        Public Const TIP_GROUP_1 = 0
        Public Const TIP_GROUP_2 = 1
        ''' <summary>
        ''' These values match the Case 0 to Case 3 branches in SelectSideCurve.
        ''' </summary>
        Public Const SideGroup_IA = 0
        Public Const SideGroup_IB = 1
        Public Const SideGroup_IIA = 2
        Public Const SideGroup_IIB = 3

        ''' <summary>
        ''' Both lists start empty and are filled by the constructor before any lookup indexes them.
        ''' </summary>
        Public CapMethodsFS As New List(Of CPT_PileMethod)
        Public TipMethodsFS As New List(Of CPT_PileMethod)
        ''' <summary>
        ''' Tip index = 4 × tip group + soil column (clay, silt, sand/gravel, IGM), so the second
        ''' group's entries run from 4 to 7.
        ''' </summary>
        Public Const TIP_GR1_CLAY = 0
        Public Const TIP_GR1_SILT = 1
        Public Const TIP_GR1_SAND_GRAVEL = 2
        Public Const TIP_GR1_IGM = 3
        Public Const TIP_GR2_CLAY = 4
        Public Const TIP_GR2_SILT = 5
        Public Const TIP_GR2_SAND_GRAVEL = 6
        Public Const TIP_GR2_IGM = 7

        ''' <summary>
        ''' Side index = 4 × soil column + side group; for example, silt in group IIA is 4 + 2 = 6.
        ''' </summary>
        Public Const SIDE_CLAY_IA = 0
        Public Const SIDE_CLAY_IB = 1
        Public Const SIDE_CLAY_IIA = 2
        Public Const SIDE_CLAY_IIB = 3
        Public Const SIDE_SILT_IA = 4
        Public Const SIDE_SILT_IB = 5
        Public Const SIDE_SILT_IIA = 6
        Public Const SIDE_SILT_IIB = 7
        Public Const SIDE_SANDGRAVEL_IA = 8
        Public Const SIDE_SANDGRAVEL_IB = 9
        Public Const SIDE_SANDGRAVEL_IIA = 10
        Public Const SIDE_SANDGRAVEL_IIB = 11
        Public Const SIDE_CHALK_IA = 12
        Public Const SIDE_CHALK_IB = 13
        Public Const SIDE_CHALK_IIA = 14
        Public Const SIDE_CHALK_IIB = 15

        Sub New()
            Call SetUpSideMethods()
            Call SetUpTipMethods()
        End Sub
        Sub SetUpSideMethods()
            Dim SideCaq As New CPT_PileMethod()
            Call SideCaq.SetSideMethods_LCPC_1982(CapMethodsFS)
        End Sub
        Sub SetUpTipMethods()
            Dim TIP As New CPT_PileMethod()
            Call TIP.SetTipMethods_LCPC_1982(TipMethodsFS)
        End Sub
        ''' <summary>
        ''' Any pile type outside the three displacement types falls to the first group, value 0.
        ''' </summary>
        Public Function ReturnPileGroupTIP(ByRef PILE_TYPE As Integer) As Integer

            Dim Val As Integer = TIP_GROUP_1 '  Default 
            Select Case PILE_TYPE
                Case PileType.DISPLACEMENT_CONC_SQUARE, PileType.DISPLACEMENT_CONC_CIRCULAR, PileType.DISPLACEMENT_STEEL_PLATE
                    Val = TIP_GROUP_2
            End Select
            Return Val
        End Function
        ''' <summary>
        ''' Returns 0 (IA), 1 (IB) or 2 (IIA). Driven cast-in-place piles are IB. Drilled shafts are
        ''' IB with PILEMAT_EXT 2 and IA otherwise. Steel plate displacement piles are IIA with
        ''' PILEMAT_EXT 2 and IB otherwise. All other types stay IA.
        ''' </summary>
        Public Function ReturnPileGroupSIDE(ByRef PILE_TYPE As Integer, ByRef PILEMAT_EXT As Integer, ByVal DIAM As Double, ByRef MyI As ProjectInformation) As Integer
            Dim Val As Integer = 0 '  Default 
            Select Case PILE_TYPE
                Case PileType.DRIVEN_CAST_IN_PLACE
                    Val = SideGroup_IB
                Case PileType.DRILLED_SHAFT
                    If PILEMAT_EXT = 2 Then ' Steel Casing
                        Val = SideGroup_IB
                    End If
                Case PileType.DISPLACEMENT_STEEL_PLATE
                    Val = SideGroup_IIA
                    If PILEMAT_EXT <> 2 Then
                        Val = SideGroup_IB
                    End If
            End Select
            Return Val
        End Function
        ''' <summary>
        ''' A soil type matched by no Case leaves INCONTEXT at its default 0, the first tip curve.
        ''' Example: a square displacement concrete pile in gravel is in tip group value 1 and gets
        ''' TIP_GR2_SAND_GRAVEL = 6.
        ''' </summary>
        Function SelectTipCurve(ByRef SOILTYPE As Integer, ByRef PILE_TYPE As Integer) As Integer
            Dim INCONTEXT As Integer
            Dim GROUP As Integer
            GROUP = ReturnPileGroupTIP(PILE_TYPE)
            Select Case GROUP
                Case 0
                    Select Case SOILTYPE
                        Case soil_type_call.soil_type_SAND_CS
                            INCONTEXT = CPT_LCPC_Method_1982.TIP_GR1_CLAY
                        Case soil_type_call.soil_type_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.TIP_GR1_SILT
                        ' Both coarse soil codes share one sand/gravel curve in each group.
                        Case soil_type_call.soil_type_gravel_CS, soil_type_call.soil_type_SAND_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.TIP_GR1_SAND_GRAVEL
                        Case soil_type_call.soil_type_IGM
                            INCONTEXT = CPT_LCPC_Method_1982.TIP_GR1_IGM
                    End Select
                Case 1
                    Select Case SOILTYPE
                        Case soil_type_call.soil_type_SAND_CS
                            INCONTEXT = CPT_LCPC_Method_1982.TIP_GR2_CLAY
                        Case soil_type_call.soil_type_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.TIP_GR2_SILT
                        Case soil_type_call.soil_type_gravel_CS, soil_type_call.soil_type_SAND_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.TIP_GR2_SAND_GRAVEL
                        Case soil_type_call.soil_type_IGM
                            INCONTEXT = CPT_LCPC_Method_1982.TIP_GR2_IGM
                    End Select
            End Select

            Return INCONTEXT
        End Function
        ''' <summary>
        ''' An unmatched soil type falls back to index 0 here as well. Example: a steel plate
        ''' displacement pile with PILEMAT_EXT 2 in SILT_CS gives group 2 and SIDE_SILT_IIA = 6.
        ''' </summary>
        Function SelectSideCurve(ByRef SOILTYPE As Integer, ByRef PILE_TYPE As Integer, ByRef PILEMAT_EXT As Integer, ByRef DIAM As Double, ByRef MyI As ProjectInformation) As Integer
            Dim INCONTEXT As Integer
            Dim GROUP As Integer
            GROUP = ReturnPileGroupSIDE(PILE_TYPE, PILEMAT_EXT, DIAM, MyI)
            Select Case GROUP
                Case 0
                    Select Case SOILTYPE
                        Case soil_type_call.soil_type_SAND_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_CLAY_IA
                        Case soil_type_call.soil_type_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_SILT_IA
                        Case soil_type_call.soil_type_gravel_CS, soil_type_call.soil_type_SAND_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_SANDGRAVEL_IA
                        Case soil_type_call.soil_type_IGM
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_CHALK_IA
                    End Select
                Case 1
                    Select Case SOILTYPE
                        Case soil_type_call.soil_type_SAND_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_CLAY_IB
                        Case soil_type_call.soil_type_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_SILT_IB
                        Case soil_type_call.soil_type_gravel_CS, soil_type_call.soil_type_SAND_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_SANDGRAVEL_IB
                        Case soil_type_call.soil_type_IGM
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_CHALK_IB
                    End Select
                Case 2
                    Select Case SOILTYPE
                        Case soil_type_call.soil_type_SAND_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_CLAY_IIA
                        Case soil_type_call.soil_type_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_SILT_IIA
                        Case soil_type_call.soil_type_gravel_CS, soil_type_call.soil_type_SAND_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_SANDGRAVEL_IIA
                        Case soil_type_call.soil_type_IGM
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_CHALK_IIA
                    End Select
                Case 3
                    Select Case SOILTYPE
                        Case soil_type_call.soil_type_SAND_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_CLAY_IIB
                        Case soil_type_call.soil_type_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_SILT_IIB
                        Case soil_type_call.soil_type_gravel_CS, soil_type_call.soil_type_SAND_SILT_CS
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_SANDGRAVEL_IIB
                        Case soil_type_call.soil_type_IGM
                            INCONTEXT = CPT_LCPC_Method_1982.SIDE_CHALK_IIB
                    End Select
            End Select
            Return INCONTEXT
        End Function
        Public Function Return_fs(ByRef PILETYPE As Integer, ByRef PILEMAT_EXT As Integer, ByRef DIAM As Double, ByRef qC As Double, ByRef SOILTYPE As Integer, ByRef MyI As ProjectInformation) As Double
            Dim Fs As Double
            Dim INCONTEXT As Integer
            ' DIAM and MyI only pass through to the group selection; the soil and group alone fix
            ' the curve.
            INCONTEXT = SelectSideCurve(SOILTYPE, PILETYPE, PILEMAT_EXT, DIAM, MyI)
            ' Only the first method stored on the chosen curve is evaluated.
            Fs = CapMethodsFS.Item(INCONTEXT).CapMethods.Item(0).ReturnVal(qC, MyI)
            Return Fs
        End Function

        Public Function Return_Qult(ByRef PILETYPE As Integer, ByRef qC As Double, ByRef SOILTYPE As Integer, ByRef MyI As ProjectInformation) As Double

            Dim Qult As Double
            Dim INCONTEXT As Integer
            INCONTEXT = SelectTipCurve(SOILTYPE, PILETYPE)

            ' Tip resistance depends only on the pile group and the soil; no blending between
            ' curves is done.
            Qult = TipMethodsFS.Item(INCONTEXT).CapMethods.Item(0).ReturnVal(qC, MyI)


            Return Qult
        End Function
    End Class
End Module
