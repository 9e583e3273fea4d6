' Computes LPC CPT shaft friction and tip resistance from cone resistance, soil type and fines
' content. Return_fs maps the concrete section to LPC pile type A, B or C. Return_fsBase then asks
' SideCurvesApplicable which side curves fit qC and the soil, evaluates each from CapMethodsFS and
' averages them when two apply. Return_qUlt chooses one of two tip curves by soil type. The
' constructor fills both curve lists through CPT_PileMethod, and the constants are positions in
' them.
Imports System.Math

Module MOD_CPT_LPC_Method
    Public Class CPT_LPC_method
        Public CapMethodsFS As New List(Of CPT_PileMethod)
        Public TipMethodsFS As New List(Of CPT_PileMethod)
        ''' <summary>
        ''' Each side constant is passed straight to CapMethodsFS.Item, so it must equal that
        ''' curve's position in the list.
        ''' </summary>
        Public Const SIDE_ClaysSilts_Curve1 = 0
        Public Const SIDE_ClaysSilts_Curve2 = 1
        Public Const SIDE_ClaysSilts_Curve3 = 3
        Public Const SIDE_SandsGravel_Curve1 = 4
        Public Const SIDE_SandsGravel_Curve2 = 5
        Public Const SIDE_SandsGravel_Curve3 = 6
        Public Const SIDE_SandsGravel_Curve4 = 7
        Public Const LPLC_PILE_TYPE_A = 0
        Public Const LPLC_PILE_TYPE_B = 1
        Public Const LPLC_PILE_TYPE_C = 2
        Public Const Tip_ClaySilts = 0
        Public Const Tip_SandGravel = 1
        Sub New()
            Call SetUpSideMethods()
            Call SetUpTipMethods()
        End Sub
        Sub SetUpSideMethods()
            Dim Caq As New CPT_PileMethod()
            Call Caq.SetSideMethods_LPCL(CapMethodsFS)
        End Sub
        Sub SetUpTipMethods()
            Dim Caq As New CPT_PileMethod()
            Call Caq.SetTipMethods_LPCL(TipMethodsFS)
        End Sub
        ''' <summary>
        ''' Square precast sections are type B, W piles are type C, and every other section is type
        ''' A.
        ''' </summary>
        Public Function ReturnLPCL_PileType(ByRef PILE_SECTION As Integer) As Integer
            Select Case PILE_SECTION
                Case PileSection.Square_Precast
                    Return LPLC_PILE_TYPE_B
                Case PileSection.WPile
                    Return LPLC_PILE_TYPE_C
                Case Else
                    Return LPLC_PILE_TYPE_A
            End Select
        End Function
        ''' <summary>
        ''' This functions verifies wich side Curves are applicable according to LPLC
        ''' </summary>
        Public Function SideCurvesApplicable(ByRef LPC_PILE_TYPE As Integer, ByRef qC As Double, ByRef SOIL_TYPE As Integer, ByRef MyI As ProjectInformation, ByRef PERCENT_FINES As Double, ByRef PlasticityIndex As Double) As List(Of Integer)
            Dim Method As New List(Of Integer)
            ' Soil types outside the two groups return an empty list.
            Select Case SOIL_TYPE
                Case soil_type_call.soil_type_SILT_CS, soil_type_call.soil_type_SAND_CS
                    Dim LowerStressLimit As Double = 700
                    Dim UpperStressLimit As Double = 1200
                    Dim SuperUpperStressLimit As Double = 2500

                    ' The three thresholds hold in UnitSystem 2 and are rescaled together for any
                    ' other system.
                    If MyI.UnitSystem <> 2 Then 'English System
                        LowerStressLimit = LowerStressLimit * (UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S)
                        UpperStressLimit = UpperStressLimit * (UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S)
                        SuperUpperStressLimit = SuperUpperStressLimit * (UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S)
                    End If

                    ' Branch order matters: the Curve3 test must come before the plain qC ≥ upper
                    ' test, or high-qC soils with 51 to 80 % fines could not reach Curve3. In
                    ' UnitSystem 2, qC 3000 with 60 % fines gives Curve3, with 90 % fines gives
                    ' Curve2, and qC 900 gives both Curve1 and Curve2.
                    If qC <= LowerStressLimit Then
                        Method.Add(SIDE_ClaysSilts_Curve1)
                    ElseIf qC >= SuperUpperStressLimit AndAlso (PERCENT_FINES >= 51 And PERCENT_FINES <= 80) Then
                        Method.Add(SIDE_ClaysSilts_Curve3)
                    ElseIf qC >= UpperStressLimit Then
                        Method.Add(SIDE_ClaysSilts_Curve2)
                    ElseIf qC > LowerStressLimit And qC < UpperStressLimit Then
                        Method.Add(SIDE_ClaysSilts_Curve1)
                        Method.Add(SIDE_ClaysSilts_Curve2)
                    End If

                Case soil_type_call.soil_type_gravel_CS, soil_type_call.soil_type_SAND_SILT_CS
                    'Limited to SANDS ONLY for the Moment
                    Dim LowerStressLimit As Double = 3500
                    Dim UpperStressLimit As Double = 7500
                    If MyI.UnitSystem <> 2 Then 'English System
                        LowerStressLimit = LowerStressLimit * (UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S)
                        UpperStressLimit = UpperStressLimit * (UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S)
                    End If
                    ' Type C piles take Curve2 for any qC above the lower limit, with no
                    ' upper-limit test; qC 9000 gives Curve3 for type A or B but Curve2 for type
                    ' C.
                    If qC <= LowerStressLimit Then
                        Method.Add(SIDE_SandsGravel_Curve1)
                    ElseIf LPC_PILE_TYPE = LPLC_PILE_TYPE_C Then
                        Method.Add(SIDE_SandsGravel_Curve2)
                    ElseIf qC <= UpperStressLimit Then
                        Method.Add(SIDE_SandsGravel_Curve2)
                    Else
                        Method.Add(SIDE_SandsGravel_Curve3)
                    End If

            End Select

            Return Method
        End Function
        ''' <summary>
        ''' Soil type, fines percentage and plasticity index are read from the soil record, so
        ''' callers supply only the section type and qC.
        ''' </summary>
        Public Function Return_fs(ByRef CONC_SECTION_TYPE As Integer, ByRef qC As Double, ByRef SL As MODsoils.Soil, ByRef MyI As ProjectInformation) As Double

            Dim PileType As Integer

            PileType = ReturnLPCL_PileType(CONC_SECTION_TYPE)
            Return Return_fsBase(PileType, qC, SL.SoilType, MyI, SL.PercentFines, SL.PIindex)

        End Function
        ''' <summary>
        ''' With two curves the result is their plain mean, so 30 and 50 give 40; with one curve it
        ''' is that curve's value, and with none it is 0.
        ''' </summary>
        Public Function Return_fsBase(ByRef LPC_PILE_TYPE As Integer, ByRef qC As Double, ByRef SOIL_TYPE As Integer, ByRef MyI As ProjectInformation, ByRef PERCENT_FINES As Double, ByRef PlasticityIndex As Double) As Double
            Dim method As New List(Of Integer)
            Dim fsM As Double
            Dim fsBase As Double
            Dim fss As New List(Of Double)
            method = SideCurvesApplicable(LPC_PILE_TYPE, qC, SOIL_TYPE, MyI, PERCENT_FINES, PlasticityIndex)
            'Only for the case of both type curves (a,b) are usable
            If method.Count > 1 Then
                For ik = 0 To method.Count - 1
                    fsM = CapMethodsFS.Item(method.Item(ik)).CapMethods.Item(0).ReturnVal(qC, MyI)
                    fss.Add(fsM)
                    fsBase = fsBase + fsM
                Next
                fsBase = fsBase / method.Count 'PONDERATE
            ElseIf method.Count = 1 Then
                'GIVEN THE QC USE THE ONE EQUATED FOR IT
                fsBase = CapMethodsFS.Item(method.Item(0)).CapMethods.Item(0).ReturnVal(qC, MyI)
            End If
            Return fsBase
        End Function
        Public Function Return_qUlt(ByRef qC As Double, ByRef SOIL_TYPE As Integer, ByRef MyI As ProjectInformation) As Double
            Dim Qult As Double
            ' Starting at −1 lets soil types outside both groups skip the lookup and return 0.
            Dim INCONTEXT As Integer = -1
            'CS FOR THIS APPROACH IS CYCLIC STATIC
            Select Case SOIL_TYPE
                Case soil_type_call.soil_type_SILT_CS, soil_type_call.soil_type_SAND_CS
                    INCONTEXT = Tip_ClaySilts
                Case soil_type_call.soil_type_gravel_CS, soil_type_call.soil_type_SAND_SILT_CS
                    INCONTEXT = Tip_SandGravel
            End Select
            If INCONTEXT >= 0 Then

                Qult = TipMethodsFS.Item(INCONTEXT).CapMethods.Item(0).ReturnVal(qC, MyI)
            End If
            Return Qult
        End Function

    End Class
End Module
