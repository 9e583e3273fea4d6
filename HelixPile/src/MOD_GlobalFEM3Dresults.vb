Option Strict Off
Imports Elegant
Imports Elegant.Ui
Imports System.Drawing.Design
Imports NUD = Elegant.Ui.NumericUpDown
Imports RKUrom = HelixPile_RKUrom
Module MOD_GlobalFEM3Dresults
    ''' <summary>
    ''' Extremes from one FEM3D run. Every field starts at 0.0 and Reset puts it back there, so 0.0
    ''' can also mean no result has been stored yet.
    ''' </summary>
    Class GlobalFEM3Dresults
        'RESULTS OF THE FEM3D !
        Public Dxmin As Double = 0.0, Dxmax As Double = 0.0
        Public Dymin As Double = 0.0, Dymax As Double = 0.0
        Public Dzmin As Double = 0.0, Dzmax As Double = 0.0
        Public M11max As Double = 0.0, M11min As Double = 0.0
        Public M22max As Double = 0.0, M22min As Double = 0.0
        Public N11max As Double = 0.0
        Public N22max As Double = 0.0
        Public RMAX As Double = 0.0, RMIN As Double = 0.0
        Public Dxmin_WALL As Double = 0.0, Dxmax_WALL As Double = 0.0
        Public Dymin_WALL As Double = 0.0, Dymax_WALL As Double = 0.0
        ''' <summary>
        ''' Must cover every field declared above, or a field left out keeps the previous run's
        ''' extreme.
        ''' </summary>
        Public Sub Reset()
            Dxmin = 0.0 : Dxmax = 0.0
            Dymin = 0.0 : Dymax = 0.0
            Dzmin = 0.0 : Dzmax = 0.0
            M11max = 0.0 : M11min = 0.0
            M22max = 0.0 : M22min = 0.0
            N11max = 0.0
            N22max = 0.0
            Dxmin_WALL = 0.0 : Dxmax_WALL = 0.0
            Dymin_WALL = 0.0 : Dymax_WALL = 0.0
            RMAX = 0.0 : RMIN = 0.0
        End Sub
        ''' <summary>
        ''' With no As clause under Option Strict Off this returns Object. Untracked types give
        ''' Nothing, and indexes outside 0 to 14 give a boxed Integer 0. Converted to Double, both
        ''' become 0.0, so such a caller cannot tell them from a true zero extreme. The ByRef
        ''' argument is never changed.
        ''' </summary>
        Public Function getmaxSoilValue(ByRef soilFEMresults As Integer)
            Select Case soilFEMresults
                Case 0 '"Σ2 [T/m2]" 
                    Return Nothing
                Case 1 '"Σ1 [T/m2]" 
                    Return Nothing

                Case 2 '"TAU [T/m2]" 
                    Return Nothing
                Case 3 '"RQ [T/m2]" 
                    Return Nothing
                Case 4 '"TAUmoh [T/m2]" 
                    Return Nothing
                Case 5 '"Alf [ND]" 
                    Return Nothing
                ' Soil indexes 6 to 8 read the same Dx, Dy and Dz fields that the shell getters
                ' read through indexes 8 to 10.
                Case 6 '"Dx [м]" 
                    Return Dxmax
                Case 7 '"Dy [м]" 
                    Return Dymax
                Case 8 '"Dz [м]" 
                    Return Dzmax
                Case 9 '"x-compression [T/m2]"
                    Return Nothing
                Case 10 '"y-compression [T/m2]"
                    Return Nothing
                Case 11 '"z-compression [T/m2]"
                    Return Nothing
                Case 12 '"xy-tension [T/m2]"
                    Return Nothing
                Case 13 '"yz-tension [T/m2]"
                    Return Nothing
                Case 14 '"xz-tension [T/m2]"
                    Return Nothing

            End Select
            ' Reached only for an index with no Case.
            Return 0

        End Function
        ''' <summary>
        ''' Mirrors getmaxSoilValue index for index. A type added to one belongs in the other too,
        ''' so max and min stay paired.
        ''' </summary>
        Public Function getminSoilValue(ByRef soilFEMresults As Integer)
            Select Case soilFEMresults
                Case 0 '"Σ2 [T/m2]" 
                    Return Nothing
                Case 1 '"Σ1 [T/m2]" 
                    Return Nothing

                Case 2 '"TAU [T/m2]" 
                    Return Nothing
                Case 3 '"RQ [T/m2]" 
                    Return Nothing
                Case 4 '"TAUmoh [T/m2]" 
                    Return Nothing
                Case 5 '"Alf [ND]" 
                    Return Nothing
                Case 6 '"Dx [м]" 
                    Return Dxmin
                Case 7 '"Dy [м]" 
                    Return Dymin
                Case 8 '"Dz [м]" 
                    Return Dzmin
                Case 9 '"x-compression [T/m2]"
                    Return Nothing
                Case 10 '"y-compression [T/m2]"
                    Return Nothing
                Case 11 '"z-compression [T/m2]"
                    Return Nothing
                Case 12 '"xy-tension [T/m2]"
                    Return Nothing
                Case 13 '"yz-tension [T/m2]"
                    Return Nothing
                Case 14 '"xz-tension [T/m2]"
                    Return Nothing
            End Select
            Return 0

        End Function
        ''' <summary>
        ''' Uses the shell index list, which differs from the soil list, so Dx is 8 here but 6
        ''' there. Outside 0 to 13 it gives 0, and untracked types give Nothing.
        ''' </summary>
        Public Function getminValueShell(ByRef FEMresults As Integer)
            Select Case FEMresults
                Case 0  '"Q11.F11 {mm}" 
                    Return Nothing
                Case 1 '"Q22 {mm}" 
                    Return Nothing
                Case 2 '"Q12 {mm}" 
                    Return Nothing
                Case 3 '"M11 {mm}" 
                    Return M11min
                Case 4 '"M22 {mm}" 
                    Return M22min
                Case 5 '"M12 {mm}" 
                    Return Nothing
                Case 6 '"N11 {mm}" 
                    Return Nothing
                Case 7 '"N22 {mm}" 
                    Return Nothing
                Case 8 '"Dx {mm}" 
                    Return Dxmin
                Case 9 '"Dy {mm}" 
                    Return Dymin
                Case 10 '"Dz {mm}" 
                    Return Dzmin
                Case 11 '"Сумм.R {t/m2}" 
                    Return Nothing
                Case 12 '"Макс.R {t/m2}" 
                    Return Nothing
                Case 13 '"Мин.R {t/m2}" 
                    Return Nothing
            End Select
            Return 0
        End Function
        ''' <summary>
        ''' Mirrors getminValueShell index for index.
        ''' </summary>
        Public Function getmaxValueShell(ByRef FEMresults As Integer)
            Select Case FEMresults
                Case 0  '"Q11.F11 {mm}" 
                    Return Nothing
                Case 1 '"Q22 {mm}" 
                    Return Nothing
                Case 2 '"Q12 {mm}" 
                    Return Nothing
                Case 3 '"M11 {mm}" 
                    Return M11max
                Case 4 '"M22 {mm}" 
                    Return M22max
                Case 5 '"M12 {mm}" 
                    Return Nothing
                Case 6 '"N11 {mm}" 
                    Return Nothing
                Case 7 '"N22 {mm}" 
                    Return Nothing
                Case 8 '"Dx {mm}" 
                    Return Dxmax
                Case 9 '"Dy {mm}" 
                    Return Dymax
                Case 10 '"Dz {mm}" 
                    Return Dzmax
                Case 11 '"Сумм.R {t/m2}" 
                    Return Nothing
                Case 12 '"Макс.R {t/m2}" 
                    Return Nothing
                Case 13 '"Мин.R {t/m2}" 
                    Return Nothing
            End Select
            Return 0
        End Function
    End Class

End Module
