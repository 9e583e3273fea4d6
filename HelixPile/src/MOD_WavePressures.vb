' Holds the input options and wave data for a wave-pressure analysis in one settings class.
' Integer option fields, each paired with named constant codes, select the design method, the
' design-height rule, the period used for wave length, the wave side and the runup, transmission,
' damage, rundown and reflection equations, alongside numeric heights, periods and coefficients.
' The Return* functions turn the chosen codes into display text, and ReturnHDesign also calls
' Return_Hinc with the project's general info to get the numeric design height it prints.
' ModifyUnits rescales the length fields, Clone copies the fields named in its initializer, and
' WriteToXml writes those same fields as child elements under one ID-tagged element.
Imports System.Math


Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports DeepEx
Imports System.Xml
Imports Quarovan.DeepEx.Functions
Imports Quarovan.DeepEx
Imports MathNet.Numerics
Imports HelixPile.NumericalAnalysis
Partial Module MOD_WavePressures


    ''' <summary>
    ''' Module-level switch, so it is shared by all code in the module rather than held per settings
    ''' instance; it starts as True.
    ''' </summary>
    Public EnableQuayModule As Boolean = True
    Partial Public Class WaveAnalysisSettings


        ''' <summary>
        ''' Holds one of the DesignMethod_* codes 0 to 15. ReturnDesignMethod has no case for codes
        ''' 13, 14 and 15, so for those it returns an empty string.
        ''' </summary>
        Public DesignMethod As Integer


        ''' <summary>
        ''' Defaults to 1, which is DesignMethod_Seaward_SainFlouMcConnell, not the code 0 named
        ''' Default.
        ''' </summary>
        Public DesignMethod_Seaward As Integer = 1

        Public Const DesignMethod_Ignored As Integer = 0
        Public Const DesignMethod_SainFlou As Integer = 1
        Public Const DesignMethod_Leidraad_Kustwerken_2003 As Integer = 2
        Public Const DesignMethod_CEM_2002 As Integer = 3
        Public Const DesignMethod_SainFlou_Simplified As Integer = 4
        Public Const DesignMethod_Miche As Integer = 5
        Public Const DesignMethod_Goda As Integer = 6
        Public Const DesignMethod_ModifiedGoda As Integer = 7
        Public Const DesignMethod_Allsop As Integer = 8
        Public Const DesignMethod_PROVERBS As Integer = 9
        Public Const DesignMethod_Cuomo_2010 As Integer = 10
        Public Const DesignMethod_ASCE_7_16 As Integer = 11
        Public Const DesignMethod_ASCE_7_22 As Integer = 12
        Public Const DesignMethod_WaveRunup As Integer = 13
        Public Const DesignMethod_Blackmore As Integer = 14
        Public Const DesignMethod_Camfield As Integer = 15

        Public Const DesignMethod_Seaward_Default As Integer = 0
        Public Const DesignMethod_Seaward_SainFlouMcConnell As Integer = 1

        ''' <summary>
        ''' Not set by Clone or written by WriteToXml, so a copy or a saved file keeps the declared
        ''' default of 0.
        ''' </summary>
        Public AngleWaveDEG As Double = 0

        ''' <summary>
        ''' Both uplift flags are copied by Clone and written to XML as "True" or "False" text by
        ''' CStr.
        ''' </summary>
        Public LowWaveBaseAssumeUplift As Boolean
        ' ASCE 7-22 has the special instructions
        Public LowWaveBaseUplift_UseLandwardValue As Boolean

        Public BETA As Double

        ' ASCE 7-16 chapter 19 . Other guidelines could bring the same type of constants
        Public Hdesign As Double
        ''' <summary>
        ''' Defaults to the Leidraad rule (code 1). ReturnHDesign uses this code only to choose its
        ''' label; the number it prints comes from Return_Hinc, not from the Hdesign field.
        ''' </summary>
        Public Hdesign_Option As Integer = Hdesign_Leidraad

        Public Const Hdesign_User As Integer = 0
        Public Const Hdesign_Leidraad As Integer = 1
        Public Const Hdesign_Goda As Integer = 2
        Public Const Hdesign_Hs As Integer = 3
        Public Const Hdesign_ASCE722 As Integer = 4

        ''' <summary>
        ''' Hs and Hsi share the same default of 3 and are both rescaled and rounded by ModifyUnits
        ''' as lengths.
        ''' </summary>
        Public Hs As Double = 3           ' (m) significant wave height (average of the 1/3 heighest waves). Hs is often reported 
        Public Hsi As Double = 3           ' (m) significant wave height (average of the 1/3 heighest waves). Hs is often reported 

        Public H As Double = 3                 ' (m) average wave height 
        Public ho As Double = 1                   ' (m) offshore wave height. The extreme wave height the bar can take. - A - 
        Public H1_3 As Double                ' (m) mean wave height of 1/3 highest waves 
        Public H1_10 As Double                ' (m) mean wave height of 1/10 highest waves 

        Public Hmo As Double = 0.7           '(m) significant wave height at deep water  

        ''' <summary>
        ''' Declared as Integer, so unlike the Double fields it cannot hold a fractional value, and
        ''' WriteToXml writes it with no decimal part.
        ''' </summary>
        Public k As Integer = 1000                      'Kappa -A- design storm duration (seconds). Should be a very large number (for example k = 1000)


        ''' <summary>
        ''' The period fields are times, so ModifyUnits leaves them unchanged; only the height
        ''' fields and L are converted.
        ''' </summary>
        Public Duration As Double = 6                   '(sec) Wave duration/record length
        Public Tp As Double = 9               '(sec) peak period
        Public T1_3 As Double = 8            '(sec) average period of highest third waves (Tayc) 
        Public Tavg As Double = 7           '(sec) average wave period (ASCE7-16) 
        Public Tloc As Double = 6              '(sec) local wave period (the local period at plant or landing or quay)

        ''' <summary>
        ''' A length, so ModifyUnits multiplies it by U.L along with the wave heights.
        ''' </summary>
        Public L As Double = 100                '(m) Smooth slope length from SWL to the waterfront of the quay

        ''' <summary>
        ''' Defaults to WaveLengthMethod_User (0); codes 1 to 4 name which of the period fields
        ''' above the wave length is based on.
        ''' </summary>
        Public WaveLengthMethod As Integer = 0

        Public Const WaveLengthMethod_User As Integer = 0
        Public Const WaveLengthMethod_Tpeak As Integer = 1
        Public Const WaveLengthMethod_T1_3 As Integer = 2
        Public Const WaveLengthMethod_Tavg As Integer = 3
        Public Const WaveLengthMethod_Tloc As Integer = 4 'asceT1

#Region "wave heights relation"

        ' based on the Rayleigh the,main relations of wave heights are : 

        ' H1_10 = 1.8 x H1_3

        ' Hmo = 1.125 H1_3

        ' Hmax = 1.8 Hmo

        '    wave height relation

        ' H1_10 =  1.6 Hs
        ' H1_3= 1.27 Hs

        ' Hmo = ho 
        ' Hs = ho 
        ' note : ho is used in generalised damage formula (VanderMeer & co., 1988) in the definition of

        ' in case of shallow water waves all wave heights could be assumed equal 

#End Region


        ''' <summary>
        ''' Side holds one of the Side_* codes and defaults to Side_Auto (0).
        ''' </summary>
        Public Side As Integer = 0
        Public Const Side_Auto As Integer = 0
        Public Const Side_Left As Integer = 1
        Public Const Side_Right As Integer = 2
        Public Const Side_Both As Integer = 3

        ''' <summary>
        ''' WaveTypeLeft defaults to Higher (1) and WaveTypeRight to Lower (0), so the two sides
        ''' start with different wave types; ReturnWaveSideDescription turns either value into its
        ''' label.
        ''' </summary>
        Public WaveType As Integer = 0
        Public WaveTypeLeft As Integer = 1
        Public WaveTypeRight As Integer = 0 ' (Lower wave) 0 -> hi as higher wave 
        Public Const WaveType_Lower As Integer = 0
        Public Const WaveType_Higher As Integer = 1


        ''' <summary>
        ''' All three Goda coefficients default to 1 and are both cloned and saved.
        ''' </summary>
        Public Goda_l1 As Double = 1                ' Goda's wave length coefficient   i
        Public Goda_l2 As Double = 1              ' Goda's wave length coefficient 
        Public Goda_l3 As Double = 1               ' Goda's wave length coefficient 


        ''' <summary>
        ''' Defaults to 0, which equals BrokenTopIgnored; RubbleMoundReductions likewise starts at
        ''' its Ignored code 0.
        ''' </summary>
        Public BrokenTopOption As Integer
        Public Const BrokenTopIgnored As Integer = 0
        Public Const BrokenTop_Takahashi_Hosoyamada As Integer = 1

        Public RubbleMoundReductions As Integer = 0
        Public Const RubbleMount_Ignored As Integer = 0
        Public Const RubbleMount_Takasashi_1990 As Integer = 1

        ''' <summary>
        ''' lowWaveAdjust keeps its value of 0.5 even while UseLowWaveAdjustment is False; both are
        ''' cloned and saved.
        ''' </summary>
        Public UseLowWaveAdjustment As Boolean = False
        Public lowWaveAdjust As Double = 0.5

        Public Cr As Double = 1                   '(-) Ratio of wave pressure in 1-2-1-4
        Public EuroTopEquation As Integer = 0

        Public Const OverTop_Ignore As Integer = 0
        Public Const OverTopEQ_EurOtop As Integer = 1
        Public Const OverTopEq_6_49 As Integer = 2
        Public Const OverTopEq_6_50 As Integer = 3
        Public Const OverTopEq_6_51 As Integer = 4
        Public Const OverTopEq_6_52 As Integer = 5
        Public Const OverTopEq_6_53 As Integer = 6
        Public Const OverTopEq_6_54 As Integer = 7


        ''' <summary>
        ''' WriteToXml writes this field under the element name "InfluenceOfForeShore", with a
        ''' capital S, so anything reading the file must match that spelling.
        ''' </summary>
        Public InfluenceOfForeshore As Integer

        Public Const ForeShore_Auto As Integer = 0
        Public Const ForeShore_Include As Integer = 1
        Public Const ForeShore_Ignore As Integer = 2

        '**** ASCE 7-22 wave analysis 

        ' ASCE722 and not ASCE7-16
        Public Cp As Double = 2.8                       ' Slamming coefficient

        Public ASCE7_RISK_CATEGORY As Integer
        Public Const ASCE_WAVE_METHOD_1_BreakingWaves As Integer = 0
        Public Const ASCE_WAVE_METHOD_2_FLOODHAZARARDSTUDY As Integer = 1
        Public Const ASCE_WAVE_METHOD_3_NUMERICALMODEL As Integer = 2
        Public Const ASCE_WAVE_METHOD_4_PHYSICALMODEL As Integer = 3

        ''' <summary>
        ''' Both flags are copied by Clone and saved by WriteToXml, unlike the runup and later
        ''' option fields further down.
        ''' </summary>
        Public isASCEbreakingWave As Boolean = False
        Public FootingIncludeUplift As Boolean = True

        '**** Wave runup 
        ' Surface Roughness 
        ' roughness coefficient
        Public Surface_Rough_Describe As Integer = 0
        ''' <summary>
        ''' Default 2 matches WaveRunUp_Method_TAW_2002a among the runup method constants further
        ''' down.
        ''' </summary>
        Public WaveRunUpMethod As Integer = 2

        '0 -> TAW
        '1 -> Van Der Meer, Stan
        '2 -> Hunt's method 
        '3-> Battjes

        Public WaveRunUp_Rough_Equation As Integer = 0

        '0 -> General
        '1 -> TAW, 2002
        '2 -> user defined (explicit)

        Public RoughnessCoefficientMethod As Integer = 0
        ''' <summary>
        ''' Defaults to 1 and, like the other runup fields, is neither cloned nor written to XML.
        ''' </summary>
        Public RoughnessUser As Double = 1
        '********************************************
        'options for impact pressures 
        '********************************************
        Public WaveRunup_ImpactEquation As Integer
        ''' <summary>
        ''' These constants have no As clause, so each takes the type of its integer literal.
        ''' </summary>
        Public Const WaveRunup_Impact_Pedersen = 0
        Public Const WaveRunup_Impact_Martins_1991 = 1


        Public Const WaveRunup_MartinsMode_Impact = 0
        Public Const WaveRunup_MartinsMode_Pulsating = 1
        Public Const WaveRunup_MartinsMode_Percent = 2
        ''' <summary>
        ''' Defaults to WaveRunup_MartinsMode_Impact (0); the percent field that follows starts at
        ''' 0.
        ''' </summary>
        Public WaveRunup_MartinsMode As Integer = 0
        Public WaveRunup_MartinsMode_PulsatingPercent As Double = 0




        ''' <summary>
        ''' Surface codes 0 and 1 are separate from the Surface_Rough_* descriptions further down.
        ''' </summary>
        Public Const SlopeSurface_Smooth As Integer = 0
        Public Const SlopeSurface_Rough As Integer = 1

        '*************************************************
        'waverunup methods constants
        '************************************************
        Public Const WaveRunUp_Method_Ahrens_1981 As Integer = 0
        ''' <summary>
        ''' Codes 0 to 4; the PIANC constant's name is spelled WaverRunUp, and any code using it
        ''' must spell it the same way.
        ''' </summary>
        Public Const WaveRunUp_Method_Allsop_1985 As Integer = 1
        Public Const WaveRunUp_Method_TAW_2002a As Integer = 2
        Public Const WaveRunUp_Method_RoughSlopesExplicit As Integer = 3
        Public Const WaverRunUp_Method_ShipInduced_PIANC_1997 As Integer = 4

        'roughness method  
        Public Const WaveRunUp_Rough_TAW As Integer = 0
        ''' <summary>
        ''' Roughness method codes 0 to 3, kept apart from the runup method codes above even though
        ''' the numbers overlap.
        ''' </summary>
        Public Const WaveRunUp_Rough_VanDerMeer_Stan As Integer = 1
        Public Const WaveRunUp_RoughMethod_Hunt As Integer = 2
        Public Const WaveRunUp_Rough_Battjes As Integer = 3

        ''' <summary>
        ''' RoughnessCoefficientMethod takes one of these three codes; code 2 (User) goes with
        ''' RoughnessUser.
        ''' </summary>
        Public Const RoughnessCoefficient_General As Integer = 0
        Public Const RoughnessCoefficient_TAW_2002 As Integer = 1
        Public Const RoughnessCoefficient_User As Integer = 2

        ''' <summary>
        ''' Code 0 means the surface roughness has not been described; codes 1 to 6 name surface
        ''' types.
        ''' </summary>
        Public Const Surface_Rough_NotDefined As Integer = 0
        Public Const Surface_Rough_Concrete As Integer = 1
        Public Const Surface_Rough_PlacedStone As Integer = 2
        Public Const Surface_Rough_RockArmor_OneLayer As Integer = 3
        Public Const Surface_Rough_RockArmor_UpTwoLayers As Integer = 4
        Public Const Surface_Rough_RockArmor_ThreeLayersPLus As Integer = 5
        Public Const Surface_Rough_PorousSlopes As Integer = 6

        Public nPercentWaveRunup As Double = 0.1

        ''' <summary>
        ''' The field defaults to 0, while the armor type constants start at 1, so the default
        ''' matches none of them.
        ''' </summary>
        Public ArmorType As Integer = 0
        Public Const ArmorTypeBlock As Integer = 1
        Public Const ArmorTypeTripods As Integer = 2
        Public Const ArmorTypRocks As Integer = 3
        Public Const ArmorTypRipRap As Integer = 4
        Public Const ArmorTypQuarriedRock As Integer = 5
        Public Const ArmorTypTetrapod As Integer = 6

        '***************************************************
        '*************************************************
        ' wave transmission options 
        '**************************************
        Public WaveTranmissionMethod As Integer = 0

        ''' <summary>
        ''' These codes start at 1, while WaveTranmissionMethod defaults to 0, which matches none of
        ''' them.
        ''' </summary>
        Public Const WaveTranmissionEQ_AUTO As Integer = 1
        Public Const WaveTransmissionEQ_Simplified As Integer = 2
        Public Const WaveTransmissionEQ_SmallWavesLargeFreeboards_Ahrens_1987 As Integer = 3
        Public Const WaveTransmissionEQ_SmoothLowCrestedStructures As Integer = 4
        Public Const WaveTransmissionEQ_RubbleMound_LowCrestedStructures As Integer = 5

        '***************************************
        'Wave flow through|overtop  options
        '***************************************

        Public WaveFlowThroughMethod As Integer = 0
        ''' <summary>
        ''' WaveFlowThroughMethod defaults to Ignore (0); the adjust factor keeps its 0.7 default
        ''' either way.
        ''' </summary>
        Public Const WaveFlowThrough_Ignore As Integer = 0
        Public Const WaveFlowThrough_RockManual As Integer = 1
        Public WaveFlowThroughAdjustFactor As Double = 0.7


        Public WaveDamageAssesment As Integer = 0

        ''' <summary>
        ''' Damage method codes start at 1, while WaveDamageAssesment defaults to 0.
        ''' </summary>
        Public Const WaveDamageAssessment_Automatic As Integer = 1
        Public Const WaveDamageAssesment_Hudson_1969 As Integer = 2
        Public Const WaveDamageAssesment_VanDerMeer_1988b As Integer = 3
        Public Const WaveDamageAssesment_VanDerMeer_1998b_DeepWater As Integer = 4
        Public Const WaveDamageAssesment_VanGent_2004 As Integer = 5


        Public WaveDamageAcceptablePercent As Double = 5

        ''' <summary>
        ''' Stores an AutobooleanMode value from HelixPile.Stability as a plain Integer, so it can
        ''' be compared directly with the constant below.
        ''' </summary>
        Public WaveDamage_CPL_MODE As Integer = HelixPile.Stability.AutobooleanMode.Auto

        ''' <summary>
        ''' Mirrors AutobooleanMode.UserDefined; the user CPL and Cs values that follow sit next to
        ''' this mode.
        ''' </summary>
        Public Const WaveDamage_CPLMODE_UserDef As Integer = HelixPile.Stability.AutobooleanMode.UserDefined
        Public WaveDamage_CPLuser As Double = 8.4                                                 ' user value for CPL
        Public WaveDamage_CsUser As Double = 1.4

        ' wave run down equations 
        Public WaveRunDownEquation As Integer = 1

        '************************************* 
        'options for run down wave height 
        '********************************************
        Public Const RunDownMethod_StraightSmoothSlopes = 0
        ''' <summary>
        ''' Rundown codes 0 to 2. WaveRunDownEquation defaults to 1, which is Thompson_Shuttler.
        ''' </summary>
        Public Const RunDownMethod_Thompson_Shuttler As Integer = 1
        Public Const RunDownMethod_VanDerMeer_1988b As Integer = 2

        '************************************* 
        'options for wave reflection
        '********************************************
        Public WaveReflectionEquation As Integer = 0
        ''' <summary>
        ''' Reflection codes start at 1, while WaveReflectionEquation defaults to 0, which matches
        ''' none of them.
        ''' </summary>
        Public Const WaveReflection_Postma = 1
        Public Const WaveReflection_SeeligAhrens = 2
        Public Const WaveReflection_Batje = 3

        ''' <summary>
        ''' Export the design method as string 
        ''' </summary>
        ''' <returns></returns>
        Function ReturnDesignMethod() As String
            ' Maps the stored code to a fixed label. The two ASCE branches also append the
            ' risk-category text, and any unlisted code returns an empty string.
            Select Case DesignMethod

                Case DesignMethod_Ignored
                    Return "Ignored"
                Case DesignMethod_SainFlou
                    Return "Sainflou"
                Case DesignMethod_Leidraad_Kustwerken_2003
                    Return "Leidraad (2003)"
                Case DesignMethod_CEM_2002
                    Return "CEM 2002"
                Case DesignMethod_SainFlou_Simplified
                    Return "Sainflou alt Eq."
                Case DesignMethod_Miche
                    Return "Miche"
                Case DesignMethod_Goda
                    Return "Goda"
                Case DesignMethod_ModifiedGoda
                    Return "Modified Goda (1994)"
                Case DesignMethod_Allsop
                    Return "Allsop (impact waves)"
                Case DesignMethod_PROVERBS
                    Return "PROVERBS (auto select)"

                Case DesignMethod_Cuomo_2010
                    Return "Cuomo 2010 (impact waves)"

                Case DesignMethod_ASCE_7_16
                    ' For example, with DesignMethod 11 and ASCE7_RISK_CATEGORY 2 the result is
                    ' "ASCE 7-16, Cat. III".
                    Return "ASCE 7-16, " + ReturnASCE7CAT()
                Case DesignMethod_ASCE_7_22
                    Return "ASCE 7-22, " + ReturnASCE7CAT()
                Case Else
                    Return ""
            End Select

        End Function

        ''' <summary>
        ''' Same pattern as ReturnDesignMethod, but only for the two seaward codes; any other value
        ''' gives an empty string.
        ''' </summary>
        Function ReturnDesignMethod_Seaward() As String
            Select Case DesignMethod_Seaward

                Case DesignMethod_Seaward_Default
                    Return "Default"
                Case DesignMethod_Seaward_SainFlouMcConnell
                    Return "SainFlou (McConnell)"

                Case Else
                    Return ""
            End Select

        End Function

        ''' <summary>
        ''' Return the design height 
        ''' </summary>
        ''' <returns></returns>
        Function ReturnHDesign() As String

            ' Return_Hinc is called with Nothing as its first argument and the project's general
            ' info. The number shown therefore comes from that call, not from the Hdesign field.
            Dim myHdesignValue As Double = Return_Hinc(Nothing, MOD_3D_Project.GeneralInfo())
            Dim myText As String
            ' If Hdesign_Option is outside 0 to 4, myText is never assigned and stays Nothing;
            ' string + then treats it as empty, so only the number is returned.
            Select Case Hdesign_Option

                Case Hdesign_User
                    myText = "User ="
                Case Hdesign_Leidraad
                    myText = "Leidraad 2.2 Hs= "
                Case Hdesign_Goda
                    myText = "Goda 1.8 H1_3= "
                Case Hdesign_Hs
                    myText = "Use Hs= "
                Case Hdesign_ASCE722
                    myText = "ASCE7-22 1.5 Hs"
            End Select
            ' Rounds to 3 decimals; for example, with the Goda option and a value of 5.4321 the
            ' text is "Goda 1.8 H1_3= 5.432".
            Return myText + CStr(Math.Round(myHdesignValue, 3))

        End Function

        ''' <summary>
        ''' Returns only the category label, not the "ASCE" prefix; ReturnDesignMethod adds that
        ''' prefix. A value of 4 yields the slamming coefficient instead, and values outside 0 to 4
        ''' give an empty string.
        ''' </summary>
        Function ReturnASCE7CAT() As String
            Select Case ASCE7_RISK_CATEGORY
                Case 0
                    Return "Cat. I"
                Case 1
                    Return "Cat. II"
                Case 2
                    Return "Cat. III"
                Case 3
                    Return "Cat. IV"
                Case 4
                    ' Cp is rounded to 3 decimals, so the default 2.8 prints as ", Cp= 2.8".
                    Return ", Cp= " + CStr(Math.Round(Cp, 3))
                Case Else
                    Return ""
            End Select

        End Function

        ''' <summary>
        ''' Returns the wave side 
        ''' </summary>
        ''' <param name="MySide"></param>
        ''' <returns></returns>
        Function ReturnWaveSideDescription(ByRef MySide As Integer) As String
            ' The argument is passed ByRef but only read. 0 gives the Lower label and 1 the Higher
            ' label, matching the WaveType_* codes; any other value gives an empty string.
            Select Case MySide
                Case WaveType_Lower
                    Return "Lower wave (reduce u)"
                Case WaveType_Higher
                    Return "Higher wave"
                Case Else
                    Return ""
            End Select

        End Function

        ''' <summary>
        ''' Multiplies every height field and L by the length factor U.L. Periods, k and the
        ''' coefficients are left as they are. Each call multiplies again, so calling it twice
        ''' applies the conversion twice.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)

            Hdesign *= U.L
            H *= U.L
            ho *= U.L
            H1_10 *= U.L
            H1_3 *= U.L
            Hs *= U.L
            Hsi *= U.L
            Hmo *= U.L

            L *= U.L


            ' Rounding comes after the multiplication so that the converted values are rounded to
            ' U.rL decimal places; for example, 3 m times 3.28084 is 9.84252, which becomes 9.84
            ' when rL is 2.
            If DoRound = True Then

                Hdesign = Math.Round(Hdesign, U.rL)
                H = Math.Round(H, U.rL)

                ho = Math.Round(ho, U.rL)
                H1_10 = Math.Round(H1_10, U.rL)
                H1_3 = Math.Round(H1_3, U.rL)
                Hs = Math.Round(Hs, U.rL)
                Hsi = Math.Round(Hsi, U.rL)
                Hmo = Math.Round(Hmo, U.rL)

                L = Math.Round(L, U.rL)


            End If
        End Sub

        ''' <summary>
        ''' Builds a new instance from an object initializer. Fields not listed there, including
        ''' AngleWaveDEG and all the runup, transmission, flow, damage, rundown and reflection
        ''' options, keep their declared defaults in the copy.
        ''' </summary>
        Public Function Clone() As WaveAnalysisSettings


            ' Members other than the first few are named without Me, but inside this instance
            ' method they still read the source object's fields.
            Return New WaveAnalysisSettings With
                {.DesignMethod = Me.DesignMethod, .DesignMethod_Seaward = Me.DesignMethod_Seaward, .LowWaveBaseAssumeUplift = Me.LowWaveBaseAssumeUplift, .LowWaveBaseUplift_UseLandwardValue = Me.LowWaveBaseUplift_UseLandwardValue, .BETA = Me.BETA, .Hdesign = Me.Hdesign, .Hdesign_Option = Me.Hdesign_Option,
                .Hs = Hs, .H = H, .ho = ho, .H1_3 = H1_3, .H1_10 = H1_10, .Hsi = Hsi, .k = k, .Duration = Duration, .Hmo = Hmo, .Tp = Tp, .T1_3 = T1_3, .Tavg = Tavg,
                .Tloc = Tloc, .L = L, .WaveLengthMethod = WaveLengthMethod, .Side = Side, .WaveType = WaveType, .WaveTypeLeft = WaveTypeLeft,
                .WaveTypeRight = WaveTypeRight, .Goda_l1 = Goda_l1, .Goda_l2 = Goda_l2, .Goda_l3 = Goda_l3, .BrokenTopOption = BrokenTopOption,
                .RubbleMoundReductions = RubbleMoundReductions, .UseLowWaveAdjustment = UseLowWaveAdjustment, .lowWaveAdjust = lowWaveAdjust, .Cr = Cr,
                .EuroTopEquation = EuroTopEquation, .InfluenceOfForeshore = InfluenceOfForeshore, .Cp = Cp, .ASCE7_RISK_CATEGORY = ASCE7_RISK_CATEGORY,
                .isASCEbreakingWave = isASCEbreakingWave, .FootingIncludeUplift = FootingIncludeUplift}

        End Function

        ''' <summary>
        ''' Writes one element, named WaveAnalysisSettings and carrying the given ID attribute, at
        ''' the writer's current position. Its children hold the same fields that Clone copies.
        ''' Numbers are converted with CStr, which uses the current culture, so the decimal
        ''' separator in the file depends on the culture at the time of writing.
        ''' </summary>
        Public Sub WriteToXml(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("WaveAnalysisSettings")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("DesignMethod", CStr(DesignMethod))
            w.WriteElementString("DesignMethod_Seaward", CStr(DesignMethod_Seaward))
            w.WriteElementString("LowWaveBaseAssumeUplift", CStr(LowWaveBaseAssumeUplift))
            w.WriteElementString("LowWaveBaseUplift_UseLandwardValue", CStr(LowWaveBaseUplift_UseLandwardValue))

            w.WriteElementString("BETA", CStr(BETA))

            w.WriteElementString("Hdesign", CStr(Hdesign))
            w.WriteElementString("Hdesign_Option", CStr(Hdesign_Option))

            w.WriteElementString("Hs", CStr(Hs))
            w.WriteElementString("Hsi", CStr(Hsi))
            w.WriteElementString("H", CStr(H))
            w.WriteElementString("ho", CStr(ho))

            w.WriteElementString("H1_3", CStr(H1_3))
            w.WriteElementString("H1_10", CStr(H1_10))
            w.WriteElementString("Hmo", CStr(Hmo))

            w.WriteElementString("k", CStr(k))

            w.WriteElementString("Duration", CStr(Duration))
            w.WriteElementString("Tp", CStr(Tp))
            w.WriteElementString("T1_3", CStr(T1_3))
            w.WriteElementString("Tavg", CStr(Tavg))
            w.WriteElementString("Tloc", CStr(Tloc))
            w.WriteElementString("L", CStr(L))
            w.WriteElementString("WaveLengthMethod", CStr(WaveLengthMethod))


            ' Each option code is written as its integer text, so a reader has to map the number
            ' back to the matching constant.
            w.WriteElementString("Side", CStr(Side)) ' use the wave type 
            w.WriteElementString("WaveType", CStr(WaveType))
            w.WriteElementString("WaveTypeLeft", CStr(WaveTypeLeft))
            w.WriteElementString("WaveTypeRight", CStr(WaveTypeRight))

            w.WriteElementString("Goda_l1", CStr(Goda_l1))
            w.WriteElementString("Goda_l2", CStr(Goda_l2))
            w.WriteElementString("Goda_l3", CStr(Goda_l3))
            w.WriteElementString("BrokenTopOption", CStr(BrokenTopOption))

            w.WriteElementString("RubbleMoundReductions", CStr(RubbleMoundReductions))
            w.WriteElementString("UseLowWaveAdjustment", CStr(UseLowWaveAdjustment))
            w.WriteElementString("lowWaveAdjust", CStr(lowWaveAdjust))

            w.WriteElementString("Cr", CStr(Cr))
            w.WriteElementString("EuroTopEquation", CStr(EuroTopEquation))
            w.WriteElementString("InfluenceOfForeShore", CStr(InfluenceOfForeshore))

            w.WriteElementString("Cp", CStr(Cp))
            w.WriteElementString("ASCE7_RISK_CATEGORY", CStr(ASCE7_RISK_CATEGORY))
            w.WriteElementString("isASCEbreakingWave", CStr(isASCEbreakingWave))

            w.WriteElementString("FootingIncludeUplift", CStr(FootingIncludeUplift))


            ' Closes the WaveAnalysisSettings element; without this call, anything the caller
            ' writes next would end up nested inside it.
            w.WriteEndElement()

        End Sub
    End Class





End Module
