''' <summary>
''' Evaluates FHWA GEC 8 CPT curves for shaft friction and tip resistance by blending a lower and an
''' upper curve. The constructor fills CapMethodsFS and TipMethodsFS through CPT_PileMethod, and the
''' public constants are read as positions in those lists. Each result is a straight-line blend of
''' two curve values at qC, weighted by a percentage toward the upper curve.
''' </summary>
Module MOD_CPT_FHWA_GEC8_Method
    Public Class CPT_FHWA_GE8
        Public CapMethodsFS As New List(Of CPT_PileMethod)
        Public TipMethodsFS As New List(Of CPT_PileMethod)
        Public PercentToUpperLimit As Double
        Public Const FHWA_GEC8_BaseLine = 0
        Public Const FHWA_GEC8_UpperLimit = 1
        Public Const FHWA_GEC8_Bustamante = 2
        Public Const FHWA_GEC8_NEN_6743 = 3
        Public Const TIP_CFA_BaseLine = 0
        Public Const TIP_CFA_UpperLimit = 1
        Public Const TIP_Bustamante = 2
        Public Const TIP_DDpilesLow = 3
        Public Const TIP_DDpilesAve = 4
        Public Const TIP_DDpilesUpper = 5
        Sub New()
            Call SetSideMethods()
            Call SetUpTipMethods()
        End Sub
        Sub SetSideMethods()
            Dim CAP As New CPT_PileMethod()
            Call CAP.SetSideMethods_FHWA_GEC8(CapMethodsFS)
        End Sub
        Sub SetUpTipMethods()
            Dim TIP As New CPT_PileMethod()
            Call TIP.SetTipMethods_FHWA_GEC8(TipMethodsFS)
        End Sub
        Public Function Return_fsBase_FHWA(ByRef qC As Double, ByRef SOIL_TYPE As Integer, ByRef MyI As ProjectInformation, ByRef PercentP As Double) As Double
            Dim fsLow As Double
            Dim fsHigh As Double
            Dim fsBase As Double

            ' Blend example: fsLow 40, fsHigh 60 and PercentP 25 give 40 + 0.25 × 20 = 45.
            ' PercentP 0 returns the baseline, 100 returns the upper limit, and values outside 0
            ' to 100 extrapolate.
            fsLow = CapMethodsFS.Item(FHWA_GEC8_BaseLine).CapMethods.Item(0).ReturnVal(qC, MyI)
            fsHigh = CapMethodsFS.Item(FHWA_GEC8_UpperLimit).CapMethods.Item(0).ReturnVal(qC, MyI)
            fsBase = fsLow + (PercentP / 100) * (fsHigh - fsLow)

            Return fsBase
        End Function
        Public Function Return_qUlt(ByRef PILEINSTALL As Integer, ByRef qC As Double, ByRef MyI As ProjectInformation, ByRef PERCENTp As Double) As Double
            Dim qLow As Double
            Dim qUP As Double
            Dim Qult As Double


            Dim INCONTEXT_LOW As Integer = TIP_CFA_BaseLine
            Dim INCONTEXT_UP As Integer = TIP_CFA_UpperLimit
            ' Circular displacement concrete piles switch to the low and upper DD curves at
            ' positions 3 and 5; every other install type uses the CFA pair at 0 and 1.
            If PILEINSTALL = PileType.DISPLACEMENT_CONC_CIRCULAR Then
                INCONTEXT_LOW = TIP_DDpilesLow
                INCONTEXT_UP = TIP_DDpilesUpper
            End If
            qLow = TipMethodsFS.Item(INCONTEXT_LOW).CapMethods.Item(0).ReturnVal(qC, MyI)
            qUP = TipMethodsFS.Item(INCONTEXT_UP).CapMethods.Item(0).ReturnVal(qC, MyI)
            ' Same blend as for the shaft: qLow 2000, qUP 3000 and PERCENTp 50 give 2500.
            Qult = qLow + (qUP - qLow) * PERCENTp / 100

            Return Qult
        End Function

    End Class



End Module
