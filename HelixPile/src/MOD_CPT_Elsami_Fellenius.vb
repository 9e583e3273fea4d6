''' <summary>
''' Estimates CPT pile capacity terms by classifying soil from sleeve friction fs and cone
''' resistance qe and then scaling qe by a coefficient for that class. SoilProfile rescales the
''' inputs and hands them to SoilProfiling, which returns one of the class constants. ReturnCsVal
''' maps that class to a low/average/high coefficient band resolved by PercentP. Returnfs chains
''' these steps, and its depth overload also reduces friction near the surface. Return_Qult
''' separately scales an averaged qe by a band factor and a diameter adjustment.
''' </summary>
Module MOD_CPT_Elsami_Fellenius
    Public Class CPT_Elsami_Fellenious_Method


        ''' <summary>
        ''' Shallow reduction: the factor is Min(Depth/(8*DiamL), 1). At Depth 4 and DiamL 1 this
        ''' gives 0.5, so friction is halved; from 8 diameters down the factor is 1.
        ''' </summary>
        Public Function Returnfs(ByRef fs As Double, ByRef qe As Double, ByRef MyI As ProjectInformation, ByRef PercentP As Double, ByRef Depth As Double, ByRef DiamL As Double) As Double
            '
            Dim ReturnfsVal As Double
            '
            ReturnfsVal = Math.Min(Depth / (8 * DiamL), 1) * Returnfs(fs, qe, MyI, PercentP)
            '
            Returnfs = ReturnfsVal
            '
        End Function

        ''' <summary>
        ''' These values match the Case labels in ReturnCsVal, so the two must change together.
        ''' </summary>
        Public Const CPTprofiling_CollapsiveSoil As Integer = 1

        Public Const CPTprofiling_SoftClay_softSilt As Integer = 2

        Public Const CPTprofiling_SiltyClay_StiffClay As Integer = 3

        Public Const CPTprofiling_Clay_SiltySand_SandySilt As Integer = 4

        Public Const CPTprofiling_Sand_Gravel As Integer = 5

        Public Function Returnfs(ByRef fs As Double, ByRef qe As Double, ByRef MyI As ProjectInformation, ByRef PercentP As Double) As Double
            '
            Dim ReturnfsVal As Double
            Dim SoilProf As Integer
            '
            SoilProf = SoilProfile(fs, qe, MyI)
            ' For example, class 5 with a resolved coefficient of 0.4 gives 0.4/100 × qe, that is
            ' 0.004 × qe.
            ReturnfsVal = ReturnCsVal(SoilProf, PercentP) * qe
            '
            Returnfs = ReturnfsVal
            '
        End Function
        '
        '
        Public Function ReturnCsVal(ByRef SoilProf As Integer, ByRef PercentP As Double) As Double
            Dim Cs_LowBound As Double
            Dim Cs_AveBound As Double
            Dim Cs_HighBound As Double
            '
            Select Case SoilProf
                '
                Case 1
                    Cs_LowBound = 7.37
                    Cs_HighBound = 8.64
                    Cs_AveBound = 8
                    '
                Case 2
                    Cs_LowBound = 4.62
                    Cs_HighBound = 5.56
                    Cs_AveBound = 5
                    '
                Case 3
                    Cs_LowBound = 2.06
                    Cs_HighBound = 2.8
                    Cs_AveBound = 2.5
                    '
                Case 4
                    Cs_LowBound = 0.87
                    Cs_HighBound = 1.34
                    Cs_AveBound = 1
                    '
                Case 0, 5 '-> Sand or Gravel
                    Cs_LowBound = 0.34
                    Cs_HighBound = 0.6
                    Cs_AveBound = 0.4
                    '
            End Select
            '
            ReturnCsVal = (Mod_Math.ReturnValBetweenLowAveHigh(Cs_LowBound, Cs_AveBound, Cs_HighBound, PercentP)) / 100
            '
        End Function
        '
        Public Function Return_Qult(ByRef qEgeomAve As Double, ByRef PercentP As Double, ByRef DIAM As Double, ByRef MyI As ProjectInformation) As Double
            '
            Dim qLow As Double
            Dim qHigh As Double
            Dim adjDim As Double
            '
            adjDim = 1
            qLow = 0.89
            qHigh = 0.98
            ' The diameter is converted with ConvDX, and for unit systems above 1 it is multiplied
            ' by feet per metre.
            Dim DiamL As Double = DIAM * MyI.ConvDX
            If MyI.UnitSystem > 1 Then DiamL *= 3.280839895013123
            ' Diameters above 1 scale capacity down, so DiamL 2 gives 0.5. Smaller diameters are
            ' capped at 1.
            adjDim = Math.Min(1 / DiamL, 1)
            ' qHigh is passed as both the average and the high bound.
            Return_Qult = CDbl(Mod_Math.ReturnValBetweenLowAveHigh(qLow, qHigh, qHigh, PercentP)) * adjDim * qEgeomAve
            '
        End Function


        ''' <summary>
        ''' Unit system 2 only scales qe by 0.001. Other systems rescale both values by the ratio of
        ''' their UnitConvert S entry (index UnitSystem-1) to entry 1.
        ''' </summary>
        Public Function SoilProfile(fs As Double, ByRef qe As Double, ByRef MyI As ProjectInformation) As Integer

            Dim fsTSF_TSF As Double
            Dim qeTSF_mPa As Double
            '
            fsTSF_TSF = fs
            qeTSF_mPa = qe
            '
            If MyI.UnitSystem <> 2 Then
                '
                fsTSF_TSF *= ModMain.UnitConvert(MyI.UnitSystem - 1).S / ModMain.UnitConvert(1).S
                qeTSF_mPa *= 0.001 * ModMain.UnitConvert(MyI.UnitSystem - 1).S / ModMain.UnitConvert(1).S
                '
            Else
                '
                qeTSF_mPa *= 0.001
                '
            End If
            '
            SoilProfile = SoilProfiling(fsTSF_TSF, qeTSF_mPa)
            '
        End Function



        ''' <summary>
        ''' The tests run in order and the first match wins. For fs 100 and qe 10, 1 - 0.49358×2 =
        ''' 0.013 &gt; 0, which gives Sand_Gravel. For qe 5, the next test gives 0.699 - 0.912 +
        ''' 0.3879 = 0.175 &gt; 0, which gives class 4.
        ''' </summary>
        Private Function SoilProfiling(ByVal fs, ByVal qe) As Integer
            '
            If fs <= 19.904 And qe <= 1 Then
                '
                SoilProfiling = CPTprofiling_CollapsiveSoil
                '
            ElseIf Math.Log10(qe) - 0.49358 * Math.Log10(fs) > 0 Then
                '
                SoilProfiling = CPTprofiling_Sand_Gravel
                '
            ElseIf Math.Log10(qe) - 0.456 * Math.Log10(fs) + 0.3879 > 0 Then
                '
                SoilProfiling = CPTprofiling_Clay_SiltySand_SandySilt
                '
            ElseIf Math.Log10(qe) - 0.2816 * Math.Log10(fs) + 0.3757 > 0 Then
                '
                SoilProfiling = CPTprofiling_SiltyClay_StiffClay
                '
            Else
                '
                SoilProfiling = CPTprofiling_SoftClay_softSilt
                '
            End If
            '
        End Function

    End Class
End Module
