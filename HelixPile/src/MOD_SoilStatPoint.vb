''' <summary>
''' Stores soil statistics points. Each point carries one property value (VAL, labelled through
''' ItemType) at a 3D location and depth, along with a list of type-coded input values. Two separate
''' integer code sets, Item_* for point properties and Input_* for input values, drive shared Select
''' Case lookups that return short keys, display labels, rounding digits, unit strings and
''' conversion factors. ModifyUnits ties these together: it scales the coordinates and every stored
''' input by the factor that input's code selects. Shared helpers compute the max, min, mean and
''' standard deviation of VAL over a list of points, and Clone and CloneBasic copy a point either
''' fully or keeping only its location.
''' </summary>
Module MOD_SoilStatPoint
    ''' <summary>
    ''' A single point whose fields are all public and are read and written directly. A new instance
    ''' has SoilTypeIndex and EquationReference at -1 and an empty InputVals list. Entries stay in
    ''' the order they were added, which matters because ReturnInputValByType returns the first
    ''' entry with a matching code.
    ''' </summary>
    Public Class SoilStatPoint
        ''' <summary>
        ''' The point's value for the property coded by ItemType. The FindMax, FindMin, FindAverage
        ''' and FindStandardDeviation helpers summarize it. Clone copies it, CloneBasic does not,
        ''' and ModifyUnits leaves it unscaled.
        ''' </summary>
        Public VAL As Double
        ''' <summary>
        ''' Calculation rows for this point. Clone adds the source's MyRow entries to the copy only
        ''' when OptCopyXmlCalc is True, and CloneBasic adds none.
        ''' </summary>
        Public MyXML As New MOD_XmlResults.MyXML_Result
        'Input values
        Public InputVals As New List(Of SoilInputVal)
        'spatial coordinates and layer id
        Public x As Double
        Public y As Double
        Public z As Double
        Public depth As Double
        ''' <summary>
        ''' Starts at -1, and both Clone and CloneBasic carry it over unchanged.
        ''' </summary>
        Public SoilTypeIndex As Integer = -1
        ''' <summary>
        ''' Holds one of the Item_* codes below, and the parameterless ReturnItemType labels the
        ''' point by it. The default is 0, the same value as Item_Friction, so a CloneBasic copy
        ''' reports the friction label until ItemType is set.
        ''' </summary>
        Public ItemType As Integer
        ''' <summary>
        ''' Starts at -1. Clone copies it but CloneBasic does not, so a basic copy is back at -1.
        ''' </summary>
        Public EquationReference As Integer = -1
        ''' <summary>
        ''' Copied by both Clone and CloneBasic, and not touched by ModifyUnits.
        ''' </summary>
        Public BoringIndex As Integer
        ''' <summary>
        ''' Item_* codes for point properties run from 0 to 22 with no gaps. ReturnItemType and
        ''' ReturnItemTypeUnits switch on them.
        ''' </summary>
        Public Const Item_Friction As Integer = 0
        Public Const Item_Su As Integer = 1
        Public Const Item_Density As Integer = 2
        Public Const Item_c As Integer = 3
        Public Const Item_E As Integer = 4
        Public Const Item_DR As Integer = 5
        Public Const Item_e50 As Integer = 6
        Public Const Item_kReese As Integer = 7
        Public Const Item_OCR As Integer = 8
        Public Const Item_Bond As Integer = 9
        Public Const Item_DensityDry As Integer = 10
        Public Const Item_VoidRatio As Integer = 11
        Public Const Item_Cc As Integer = 12
        Public Const Item_Cr As Integer = 13
        Public Const Item_Cv As Integer = 14
        Public Const Item_PI As Integer = 15
        Public Const Item_LL As Integer = 16
        Public Const Item_PL As Integer = 17
        Public Const Item_Wc As Integer = 18
        Public Const Item_rEUr As Integer = 19
        Public Const Item_mExp As Integer = 20
        Public Const Item_G0 As Integer = 21
        Public Const Item_Permamility As Integer = 22
        ''' <summary>
        ''' Items_Max equals the highest code (the one for Item_Permamility), not a count. There are
        ''' 23 codes, so a loop that covers all of them runs 0 To Items_Max inclusive.
        ''' </summary>
        Public Const Items_Max As Integer = 22
        ''' <summary>
        ''' The constructor does nothing itself. The field initializers supply the defaults: -1 for
        ''' SoilTypeIndex and EquationReference, an empty InputVals list and a new MyXML.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Returns the largest VAL in the list, or NaN when the list is empty. It starts from the
        ''' first element and folds Math.Max over every element, so the first is also compared with
        ''' itself, which changes nothing. For values 3, 7, 5 the result is 7. A NaN VAL anywhere
        ''' makes Math.Max return NaN from that point on.
        ''' </summary>
        Public Shared Function FindMax(ByRef v As List(Of SoilStatPoint)) As Double
            Dim FINALVAL As Double = Double.NaN
            If v.Count < 1 Then Return FINALVAL
            FINALVAL = v.Item(0).VAL
            For i = 0 To v.Count - 1
                FINALVAL = Math.Max(FINALVAL, v.Item(i).VAL)
            Next i
            Return FINALVAL
        End Function
        ''' <summary>
        ''' Mirrors FindMax but uses Math.Min. An empty list gives NaN, otherwise the smallest VAL,
        ''' so values 3, 7, 5 give 3.
        ''' </summary>
        Public Shared Function FindMin(ByRef v As List(Of SoilStatPoint)) As Double
            Dim FINALVAL As Double = Double.NaN
            If v.Count < 1 Then Return FINALVAL
            FINALVAL = v.Item(0).VAL
            For i = 0 To v.Count - 1
                FINALVAL = Math.Min(FINALVAL, v.Item(i).VAL)
            Next i
            Return FINALVAL
        End Function
        ''' <summary>
        ''' Returns the arithmetic mean of VAL by summing every value and dividing by Count. For 3,
        ''' 7, 5 the sum is 15 and the result is 5. With an empty list the sum stays 0.0, and 0.0 /
        ''' 0 evaluates to NaN.
        ''' </summary>
        Public Shared Function FindAverage(ByRef v As List(Of SoilStatPoint)) As Double
            Dim FINALVAL As Double = Double.NaN
            If v.Count < 0 Then Return FINALVAL
            FINALVAL = 0.0
            For i = 0 To v.Count - 1
                FINALVAL += v.Item(i).VAL
            Next i
            FINALVAL = FINALVAL / v.Count
            Return FINALVAL
        End Function
        ''' <summary>
        ''' Computes the population standard deviation about the mean AVE that the caller passes in.
        ''' It sums squared deviations and divides by Count (n + 1), not by Count - 1. For 3, 7, 5
        ''' with AVE = 5 the squares are 4, 4 and 0, their sum is 8, and the result is Sqrt(8 / 3),
        ''' about 1.633. Passing a mean taken from a different list gives the root-mean-square
        ''' distance from that value instead. An empty list yields Sqrt(0 / 0), which is NaN.
        ''' </summary>
        Public Shared Function FindStandardDeviation(ByRef v As List(Of SoilStatPoint), ByRef AVE As Double) As Double
            Dim FINALVAL As Double = 0.0
            Dim i As Integer
            ' n is the last index, so the loop visits all Count items, and n + 1 turns it back
            ' into the count for the division.
            Dim n As Integer = v.Count - 1
            For i = 0 To n
                FINALVAL += Math.Pow(v.Item(i).VAL - AVE, 2.0)
            Next i
            Return Math.Sqrt(FINALVAL / (n + 1))
        End Function
        ''' <summary>
        ''' Copies every field into a new point. InputVals gets its own new list, and because
        ''' SoilInputVal is a Structure each entry is copied by value. Later edits to the copy's
        ''' inputs, including ModifyUnits, therefore leave the source's inputs unchanged.
        ''' </summary>
        Public Function Clone(ByVal OptCopyXmlCalc As Boolean) As SoilStatPoint
            Dim myVal As New SoilStatPoint
            myVal.VAL = Me.VAL
            myVal.x = Me.x
            myVal.y = Me.y
            myVal.z = Me.z
            myVal.depth = Me.depth
            myVal.SoilTypeIndex = Me.SoilTypeIndex
            myVal.ItemType = Me.ItemType
            myVal.EquationReference = Me.EquationReference
            myVal.BoringIndex = Me.BoringIndex
            For Each v In Me.InputVals
                myVal.InputVals.Add(v)
            Next
            ' MyRow entries are added to the copy's own MyXML only when requested; otherwise
            ' nothing is added to the copy's calculation rows.
            If OptCopyXmlCalc = True Then
                For Each V2 In Me.MyXML.MyRow
                    myVal.MyXML.MyRow.Add(V2)
                Next
            End If
            Return myVal
        End Function
        ''' <summary>
        ''' Makes a location-only copy that keeps x, y, z, depth, SoilTypeIndex and BoringIndex. In
        ''' the result VAL is 0, ItemType is 0, EquationReference is -1 and InputVals is empty.
        ''' </summary>
        Public Function CloneBasic() As SoilStatPoint
            Dim myVal As New SoilStatPoint
            myVal.x = Me.x
            myVal.y = Me.y
            myVal.z = Me.z
            myVal.depth = Me.depth
            myVal.SoilTypeIndex = Me.SoilTypeIndex
            myVal.BoringIndex = Me.BoringIndex
            Return myVal
        End Function
        ''' <summary>
        ''' Input_* codes, stored in SoilInputVal.Type, run from 0 to 45 with no gaps. They form a
        ''' separate code set from Item_*, so the same integer means different things in each. For
        ''' example, 15 is INPUT_CPT_Qt here but Item_PI above.
        ''' </summary>
        Public Const Input_SPT As Integer = 0
        Public Const Input_SPT_Corrected As Integer = 1
        Public Const Input_CPT As Integer = 2
        Public Const Input_DR As Integer = 3
        Public Const Input_SVT As Integer = 4
        Public Const Input_SVE As Integer = 5
        Public Const Input_Depth As Integer = 6
        Public Const Input_PI As Integer = 7
        Public Const Input_LL As Integer = 8
        Public Const Input_SPT_N60 As Integer = 9
        Public Const Input_SPT_N1_60 As Integer = 10
        Public Const Input_FRICTION As Integer = 11
        Public Const Input_PRESSL As Integer = 12
        Public Const Input_PL As Integer = 13
        Public Const Input_OCR As Integer = 14
        Public Const INPUT_CPT_Qt As Integer = 15
        Public Const Input_SU As Integer = 16
        Public Const Input_ConfiningPressure As Integer = 17
        Public Const Input_CompressiveStrength As Integer = 18
        Public Const Input_eF_StrainAtFailure As Integer = 19
        Public Const Input_eF_Peak As Integer = 20
        Public Const Input_SU_peak As Integer = 21
        Public Const Input_GAMMA_DRY As Integer = 22
        Public Const Input_GAMMA_BULK As Integer = 23
        Public Const Input_GAMMA_TOTAL As Integer = 24
        Public Const Input_MOISTURE_PERCENT As Integer = 25
        Public Const Input_Specific_Gravity As Integer = 26
        Public Const Input_Percent_Gravel As Integer = 27
        Public Const Input_Percent_Sand As Integer = 28
        Public Const Input_Percent_Fines As Integer = 29
        Public Const Input_Percent_Gravel_Coarse As Integer = 30
        Public Const Input_Percent_Gravel_Fine As Integer = 31
        Public Const Input_Percent_Sand_Coarse As Integer = 32
        Public Const Input_Percent_Sand_Medium As Integer = 33
        Public Const Input_Percent_Sand_Fine As Integer = 34
        Public Const Input_Percent_Silt As Integer = 35
        Public Const Input_Percent_Clay As Integer = 36
        Public Const Input_Percent_Organics As Integer = 37
        Public Const Input_CASANGRANDE_CUP_BLOWS As Integer = 38
        Public Const Input_Cone_Penetration_Initial As Integer = 39
        Public Const Input_Cone_Penetration_Final As Integer = 40
        Public Const Input_Pmax As Integer = 41
        Public Const Input_VoidRatio As Integer = 42
        Public Const Input_CompressionRatio As Integer = 43
        Public Const Input_RecompressionRatio As Integer = 44
        Public Const Input_Cv As Integer = 45
        ''' <summary>
        ''' Like Items_Max, this is the highest code rather than a count: there are 46 input codes,
        ''' 0 to 45 inclusive.
        ''' </summary>
        Public Const InputTypesNumber As Integer = 45
        ''' <summary>
        ''' Maps an input code to its short key text, and each listed case returns directly. A code
        ''' with no case reaches End Function without a Return, so the function yields Nothing
        ''' rather than an empty string. That includes any value outside 0 to 45.
        ''' </summary>
        Public Shared Function ReturnInputDBname(ByRef InputType As Integer) As String
            Select Case InputType
                Case Input_SPT : Return "Nspt"
                Case Input_SPT_Corrected : Return "Nspt.cor"
                Case Input_CPT : Return "CPT"
                Case Input_DR : Return "DR"
                Case Input_SVT : Return "s.vt"
                Case Input_SVE : Return "s.ve"
                ' The depth key keeps a trailing colon and space, unlike the other keys.
                Case Input_Depth : Return "Depth: "
                Case Input_PI : Return "PI"
                Case Input_LL : Return "LL"
                Case Input_SPT_N60 : Return "N60"
                Case Input_SPT_N1_60 : Return "(N1)60"
                Case Input_FRICTION : Return "PHI"
                Case Input_PRESSL : Return "Plim"
                Case Input_PL : Return "PL"
                Case Input_OCR : Return "OCR"
                Case INPUT_CPT_Qt : Return "qt"
                Case Input_SU : Return "Su"
                Case Input_ConfiningPressure : Return "ConfPressure"
                Case Input_CompressiveStrength : Return "Qu"
                Case Input_eF_StrainAtFailure : Return "eF"
                Case Input_eF_Peak : Return "eFpeak"
                Case Input_SU_peak : Return "Su.peak"
                Case Input_GAMMA_DRY : Return "g.Dry"
                Case Input_GAMMA_BULK : Return "g.Bulk"
                Case Input_GAMMA_TOTAL : Return "g.Total"
                Case Input_MOISTURE_PERCENT : Return "Wc"
                Case Input_Percent_Gravel : Return "Gravel.p"
                Case Input_Percent_Sand : Return "Sand.p"
                Case Input_Percent_Fines : Return "Fines.p"
                Case Input_Percent_Gravel_Coarse : Return "Gravel.Coarse.p"
                Case Input_Percent_Gravel_Fine : Return "Gravel.Fine.p"
                Case Input_Percent_Sand_Coarse : Return "Sand.Coarse.p"
                Case Input_Percent_Sand_Medium : Return "Sand.Medium.p"
                Case Input_Percent_Sand_Fine : Return "Sand.Fine.p"
                Case Input_Percent_Silt : Return "Silt.p"
                Case Input_Percent_Clay : Return "Clay.p"
                Case Input_Percent_Organics : Return "Organics.p"
                Case Input_CASANGRANDE_CUP_BLOWS : Return "Casagrande.cup.N"
                Case Input_Cone_Penetration_Initial : Return "Cone.Pen.mm.i"
                Case Input_Cone_Penetration_Final : Return "Cone.Pen.mm.f"
                Case Input_Pmax : Return "Pmax"
                Case Input_VoidRatio : Return "VoidRatio"
                Case Input_CompressionRatio : Return "Cc"
                Case Input_RecompressionRatio : Return "Cr"
                Case Input_Cv : Return "Cv"
            End Select
        End Function
        ''' <summary>
        ''' Returns a display label for an input code. With OptionShort True it gives compact
        ''' symbols, and otherwise longer descriptive phrases. Several codes, such as Nspt, CPT, N60
        ''' and (N1)60, give the same text in both modes. Greek letters come from Mod_Math
        ''' constants, and an unlisted code returns an empty string in either mode.
        ''' </summary>
        Public Shared Function GetInputDescription(ByRef InputType As Integer, ByVal OptionShort As Boolean) As String
            ' The short branch ends with Return "", so control never falls through into the long
            ' list that follows.
            If OptionShort = True Then
                Select Case InputType
                    Case Input_SPT : Return "Nspt"
                    Case Input_SPT_Corrected : Return "Nspt.cor"
                    Case Input_CPT : Return "CPT"
                    Case Input_DR : Return "DR"
                    Case Input_SVT : Return Mod_Math.GREEK_Sigma & ".vt"
                    Case Input_SVE : Return Mod_Math.GREEK_Sigma & ".ve"
                    Case Input_Depth : Return "Depth: "
                    Case Input_PI : Return "PI"
                    Case Input_LL : Return "LL"
                    Case Input_SPT_N60 : Return "N60"
                    Case Input_SPT_N1_60 : Return "(N1)60"
                    Case Input_FRICTION : Return Mod_Math.GREEK_PHI
                    Case Input_PRESSL : Return "Plim"
                    Case Input_PL : Return "PL"
                    Case Input_OCR : Return "OCR"
                    Case INPUT_CPT_Qt : Return "qt"
                    Case Input_SU : Return "Su"
                    Case Input_ConfiningPressure : Return "Conf. p"
                    Case Input_CompressiveStrength : Return "Qu"
                    Case Input_eF_StrainAtFailure : Return Mod_Math.GREEK_Epsilon & ".f"
                    Case Input_eF_Peak : Return Mod_Math.GREEK_Epsilon & "f.peak"
                    Case Input_SU_peak : Return "Su.peak"
                    Case Input_GAMMA_DRY : Return Mod_Math.GREEK_GAMMA & ".dry"
                    Case Input_GAMMA_BULK : Return Mod_Math.GREEK_GAMMA & ".bulk"
                    Case Input_GAMMA_TOTAL : Return Mod_Math.GREEK_GAMMA & ".Total"
                    Case Input_MOISTURE_PERCENT : Return "Wc"
                    Case Input_Specific_Gravity : Return "gs"
                    Case Input_Percent_Gravel : Return "Gravel %"
                    Case Input_Percent_Sand : Return "Sand %"
                    Case Input_Percent_Fines : Return "Fines %"
                    Case Input_Percent_Gravel_Coarse : Return "Coarse Gravel %"
                    Case Input_Percent_Gravel_Fine : Return "Fine Gravel %"
                    Case Input_Percent_Sand_Coarse : Return "Coarse Sand %"
                    Case Input_Percent_Sand_Medium : Return "Medium Sand %"
                    Case Input_Percent_Sand_Fine : Return "Fine Sand %"
                    Case Input_Percent_Silt : Return "Silt %"
                    Case Input_Percent_Clay : Return "Clay %"
                    Case Input_Percent_Organics : Return "Organics %"
                    Case Input_CASANGRANDE_CUP_BLOWS : Return "Casagrande.cup.N"
                    Case Input_Cone_Penetration_Initial : Return "Cone.Pen.mm.i"
                    Case Input_Cone_Penetration_Final : Return "Cone.Pen.mm.f"
                    Case Input_Pmax : Return "Pc.max"
                    Case Input_VoidRatio : Return "e"
                    Case Input_CompressionRatio : Return "C." & Mod_Math.GREEK_Epsilon & "c"
                    Case Input_RecompressionRatio : Return "Cr"
                    Case Input_Cv : Return "Cv"
                End Select
                Return ""
            End If
            ' Long form, reached only when OptionShort is False.
            Select Case InputType
                Case Input_SPT : Return "Nspt"
                Case Input_SPT_Corrected : Return "Nspt.cor"
                Case Input_CPT : Return "CPT"
                Case Input_DR : Return "Relative density DR"
                Case Input_SVT : Return Mod_Math.GREEK_Sigma & ".vt"
                Case Input_SVE : Return Mod_Math.GREEK_Sigma & ".ve"
                Case Input_Depth : Return "Depth: "
                Case Input_PI : Return "Plasticity index PI"
                Case Input_LL : Return "Liquid limit LL"
                Case Input_SPT_N60 : Return "N60"
                Case Input_SPT_N1_60 : Return "(N1)60"
                Case Input_FRICTION : Return Mod_Math.GREEK_PHI
                Case Input_PRESSL : Return "Pressuremeter limit PL"
                Case Input_PL : Return "Plastic Limit PL"
                Case Input_OCR : Return "Overconsolidation ratio OCR"
                Case INPUT_CPT_Qt : Return "CPT qt"
                Case Input_SU : Return "Undrained shear strength Su"
                Case Input_ConfiningPressure : Return "Confining pressure"
                Case Input_CompressiveStrength : Return "Compressive Strength Qu"
                Case Input_eF_StrainAtFailure : Return "Strain at failure " & Mod_Math.GREEK_Epsilon & ".f"
                Case Input_eF_Peak : Return "Strain at peak strength " & Mod_Math.GREEK_Epsilon & "f.peak"
                Case Input_SU_peak : Return "Peak undrained strength Su.peak"
                Case Input_GAMMA_DRY : Return "Dry density " & Mod_Math.GREEK_GAMMA & ".dry"
                Case Input_GAMMA_BULK : Return "Bulk density " & Mod_Math.GREEK_GAMMA & ".bulk"
                Case Input_GAMMA_TOTAL : Return "Total density " & Mod_Math.GREEK_GAMMA & ".total"
                Case Input_MOISTURE_PERCENT : Return "Water content Wc"
                Case Input_Specific_Gravity : Return "Specific gravity of solids g.s"
                Case Input_Percent_Gravel : Return "Percentage of Gravel"
                Case Input_Percent_Sand : Return "Percentage of Sand"
                Case Input_Percent_Fines : Return "Percentage of Fines"
                Case Input_Percent_Gravel_Coarse : Return "Percentage of Coarse Gravel"
                Case Input_Percent_Gravel_Fine : Return "Percentage of Fine Gravel"
                Case Input_Percent_Sand_Coarse : Return "Percentage of Coarse Sand"
                Case Input_Percent_Sand_Medium : Return "Percentage of Medium Sand"
                Case Input_Percent_Sand_Fine : Return "Percentage of Fine Sand"
                Case Input_Percent_Silt : Return "Percentage of Silt"
                Case Input_Percent_Clay : Return "Percentage of Clay"
                Case Input_Percent_Organics : Return "Percentage of Organics"
                Case Input_CASANGRANDE_CUP_BLOWS : Return "Casagrande cup liquid limit blows"
                Case Input_Cone_Penetration_Initial : Return "Cone penetrometer liquid limit initial"
                Case Input_Cone_Penetration_Final : Return "Cone penetrometer liquid limit final"
                Case Input_Pmax : Return "Max. preconsolidation pressure"
                Case Input_VoidRatio : Return "Void ratio"
                Case Input_CompressionRatio : Return "Compression ratio"
                Case Input_RecompressionRatio : Return "Recompression ratio"
                Case Input_Cv : Return "Coefficient of consolidation"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Gives the number of decimals for rounding a value of the given input code. SVT, SVE, Su,
        ''' Su.peak and Pmax use the project's RoundF plus 2, and the three density codes use RoundF
        ''' itself, so all of these follow the project setting. For example, RoundF = 1 gives 3
        ''' decimals for SVT and 1 for g.Dry. Other listed codes use fixed counts.
        ''' </summary>
        Public Shared Function ReturnRoundDigits(ByRef InputType As Integer) As Integer
            Select Case InputType
                Case Input_SPT : Return 2
                Case Input_SPT_Corrected : Return 2
                Case Input_CPT : Return 2
                Case Input_DR : Return 2
                Case Input_FRICTION : Return 2
                ' RoundF is read from the shared Project3D.GeneralInfo on every call, so changing
                ' that setting changes these digit counts without editing this table.
                Case Input_SVT : Return MOD_3D_Project.Project3D.GeneralInfo.RoundF + 2
                Case Input_SVE : Return MOD_3D_Project.Project3D.GeneralInfo.RoundF + 2
                Case Input_Depth : Return 3
                Case Input_PI : Return 1
                Case Input_PL : Return 1
                Case Input_LL : Return 1
                Case Input_SPT_N60 : Return 2
                Case Input_SPT_N1_60 : Return 2
                Case Input_PRESSL : Return 3
                Case Input_OCR : Return 3
                Case INPUT_CPT_Qt : Return 2
                Case Input_SU : Return MOD_3D_Project.Project3D.GeneralInfo.RoundF + 2
                Case Input_ConfiningPressure : Return 1
                Case Input_CompressiveStrength : Return 1
                Case Input_eF_StrainAtFailure : Return 4
                Case Input_eF_Peak : Return 4
                Case Input_SU_peak : Return MOD_3D_Project.Project3D.GeneralInfo.RoundF + 2
                Case Input_GAMMA_DRY : Return MOD_3D_Project.Project3D.GeneralInfo.RoundF
                Case Input_GAMMA_BULK : Return MOD_3D_Project.Project3D.GeneralInfo.RoundF
                Case Input_GAMMA_TOTAL : Return MOD_3D_Project.Project3D.GeneralInfo.RoundF
                Case Input_MOISTURE_PERCENT : Return 2
                Case Input_Specific_Gravity : Return 3
                Case Input_CASANGRANDE_CUP_BLOWS : Return 0
                Case Input_Cone_Penetration_Initial : Return 2
                Case Input_Cone_Penetration_Final : Return 2
                Case Input_Pmax : Return MOD_3D_Project.Project3D.GeneralInfo.RoundF + 2
                Case Input_VoidRatio : Return 3
                Case Input_CompressionRatio : Return 4
                Case Input_RecompressionRatio : Return 4
                Case Input_Cv : Return 10
            End Select
            ' Applies to codes without a case, such as the grain-size percentages and any code
            ' outside 0 to 45.
            Return 10
        End Function
        ''' <summary>
        ''' Returns the unit label for an input code using the project settings in MyI. Stress,
        ''' length, strength and density labels come from MyI's unit strings, so they follow the
        ''' chosen system. Percentages, "deg", "mm" and "psi" are fixed text. Unlisted codes return
        ''' an empty string.
        ''' </summary>
        Public Shared Function ReturnUnits(ByRef InputType As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As String
            Select Case InputType
                ' All four blow-count codes share one label: "bpf" when MyI.UnitSystem is 1, and
                ' "b/30cm" for any other value.
                Case Input_SPT, Input_SPT_Corrected, Input_SPT_N60, Input_SPT_N1_60
                    If MyI.UnitSystem = 1 Then Return "bpf"
                    Return "b/30cm"
                Case Input_CPT : Return " "
                Case Input_DR : Return "%"
                Case Input_FRICTION : Return "deg"
                Case Input_SVT : Return MyI.UnitS
                Case Input_SVE : Return MyI.UnitS
                Case Input_Depth : Return MyI.UnitL
                Case Input_PI : Return "%"
                Case Input_PL : Return "%"
                Case Input_LL : Return "%"
                Case Input_PRESSL : Return MyI.UnitFy
                Case Input_OCR : Return " "
                Case INPUT_CPT_Qt : Return "qt"
                Case Input_SU : Return MyI.UnitC
                Case Input_ConfiningPressure : Return "psi"
                Case Input_CompressiveStrength : Return MyI.UnitFy
                Case Input_eF_StrainAtFailure : Return "%"
                Case Input_eF_Peak : Return "%"
                Case Input_SU_peak : Return MyI.UnitC
                Case Input_GAMMA_DRY : Return MyI.UnitDS
                Case Input_GAMMA_BULK : Return MyI.UnitDS
                Case Input_GAMMA_TOTAL : Return MyI.UnitDS
                Case Input_MOISTURE_PERCENT : Return "%"
                Case Input_Percent_Gravel : Return "%"
                Case Input_Percent_Sand : Return "%"
                Case Input_Percent_Fines : Return "%"
                Case Input_Percent_Gravel_Coarse : Return "%"
                Case Input_Percent_Gravel_Fine : Return "%"
                Case Input_Percent_Sand_Coarse : Return "%"
                Case Input_Percent_Sand_Medium : Return "%"
                Case Input_Percent_Sand_Fine : Return "%"
                Case Input_Percent_Silt : Return "%"
                Case Input_Percent_Clay : Return "%"
                Case Input_Percent_Organics : Return "%"
                Case Input_CASANGRANDE_CUP_BLOWS : Return ""
                Case Input_Cone_Penetration_Initial : Return "mm"
                Case Input_Cone_Penetration_Final : Return "mm"
                Case Input_Pmax : Return MyI.UnitS
                ' Builds the Cv label from the length unit plus "2/year", so a length unit of m
                ' gives m2/year. ReturnConversionFactor matches this by squaring the length factor
                ' for Cv.
                Case Input_Cv : Return MyI.UnitL & "2/year"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' An instance shortcut that labels this point by its own ItemType through the shared
        ''' overload further down.
        ''' </summary>
        Public Function ReturnItemType() As String
            Return ReturnItemType(Me.ItemType)
        End Function
        ''' <summary>
        ''' Returns the multiplier ModifyUnits applies to an input value of the given code. Cases
        ''' with a Return give either a factor from u (S, L, fc, c, D) or a literal 1.0. Cases with
        ''' an empty body do nothing and fall through to Return Molt, which is 1.0, so blow counts,
        ''' angles, percentages and ratios keep their values. Codes not listed at all also get 1.0.
        ''' </summary>
        Public Shared Function ReturnConversionFactor(ByRef InputType As Integer, ByRef u As ModMain.UnitConversion) As Double
            Dim Molt As Double = 1.0
            Select Case InputType
                ' Blow counts and the friction angle have an empty case, so they reach the 1.0
                ' default at the end.
                Case Input_SPT, Input_SPT_Corrected, Input_FRICTION
                Case Input_CPT : Return 1.0
                Case Input_DR : Return 1.0
                Case Input_SVT : Return u.S
                Case Input_SVE : Return u.S
                Case Input_Depth : Return u.L
                Case Input_PI
                Case Input_PL
                Case Input_LL
                Case Input_SPT_N60, Input_SPT_N1_60
                Case Input_PRESSL : Return u.fc
                Case Input_VoidRatio : Return 1.0
                Case Input_OCR : Return 1.0
                Case INPUT_CPT_Qt : Return 1.0
                Case Input_SU : Return u.c
                ' Confining pressure keeps a factor of 1.0, while compressive strength below is
                ' scaled by u.fc. ReturnUnits labels confining pressure "psi" in every unit system
                ' and compressive strength with UnitFy.
                Case Input_ConfiningPressure : Return 1.0
                Case Input_CompressiveStrength : Return u.fc
                Case Input_eF_StrainAtFailure : Return 1.0
                Case Input_eF_Peak : Return 1.0
                Case Input_SU_peak : Return u.c
                Case Input_GAMMA_DRY : Return u.D
                Case Input_GAMMA_BULK : Return u.D
                Case Input_GAMMA_TOTAL : Return u.D
                Case Input_MOISTURE_PERCENT : Return 1.0
                Case Input_Specific_Gravity
                Case Input_Percent_Gravel
                Case Input_Percent_Sand
                Case Input_Percent_Fines
                Case Input_Percent_Gravel_Coarse
                Case Input_Percent_Gravel_Fine
                Case Input_Percent_Sand_Coarse
                Case Input_Percent_Sand_Medium
                Case Input_Percent_Sand_Fine
                Case Input_Percent_Silt
                Case Input_Percent_Clay
                Case Input_Percent_Organics
                Case Input_CASANGRANDE_CUP_BLOWS
                Case Input_Cone_Penetration_Initial
                Case Input_Cone_Penetration_Final
                ' Pmax uses the same stress factor u.S as the vertical stresses SVT and SVE.
                Case Input_Pmax : Return u.S
                ' Cv is in length squared per time, so the length factor is squared. With u.L = 2,
                ' a Cv of 3 becomes 3 * 4 = 12.
                Case Input_Cv : Return u.L ^ 2
                Case Input_CompressionRatio
                Case Input_RecompressionRatio
            End Select
            ' Reached only by codes whose case has no Return, or by codes with no case at all.
            Return Molt
        End Function
        ''' <summary>
        ''' Returns the short symbol for an Item_* code, taking Greek letters from Mod_Math. Codes
        ''' outside 0 to Items_Max return an empty string.
        ''' </summary>
        Public Shared Function ReturnItemType(ByRef MyItemType As Integer) As String
            Select Case MyItemType
                Case Item_Friction : Return Mod_Math.GREEK_PHI
                Case Item_Su : Return "Su"
                Case Item_Density : Return Mod_Math.GREEK_GAMMA & ".t"
                Case Item_c : Return "c'"
                Case Item_E : Return "E"
                Case Item_DR : Return "DR"
                Case Item_e50 : Return Mod_Math.GREEK_Epsilon & "50"
                Case Item_kReese : Return "k.Reese"
                Case Item_OCR : Return "OCR"
                Case Item_Bond : Return "qBond"
                Case Item_DensityDry : Return Mod_Math.GREEK_GAMMA & ".dry"
                Case Item_VoidRatio : Return "e"
                Case Item_Cc : Return "Cc"
                Case Item_Cr : Return "Cr"
                Case Item_Cv : Return "Cv"
                Case Item_PI : Return "PI"
                Case Item_LL : Return "LL"
                Case Item_PL : Return "PL"
                Case Item_Wc : Return "Wc"
                Case Item_rEUr : Return "rEur"
                Case Item_mExp : Return "mExp"
                Case Item_G0 : Return "G0"
                Case Item_Permamility : Return "kz"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Returns the unit label for an Item_* code from the project's unit strings. Dimensionless
        ''' items return a single space rather than an empty string, while unknown codes return an
        ''' empty string.
        ''' </summary>
        Public Shared Function ReturnItemTypeUnits(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyItemType As Integer) As String
            Select Case MyItemType
                Case Item_Friction : Return "deg"
                Case Item_Su : Return MyI.UnitC
                Case Item_Density : Return MyI.UnitDS
                Case Item_c : Return MyI.UnitC
                Case Item_E : Return MyI.UnitS
                Case Item_DR : Return "%"
                Case Item_e50 : Return " "
                ' k.Reese is labelled "psi" when UnitSystem is 1, and otherwise with the stress
                ' unit UnitS.
                Case Item_kReese : If MyI.UnitSystem = 1 Then Return "psi" Else Return MyI.UnitS
                Case Item_OCR : Return " "
                Case Item_Bond : Return MyI.UnitQ
                Case Item_DensityDry : Return MyI.UnitDS
                Case Item_VoidRatio : Return " "
                Case Item_Cc : Return " "
                Case Item_Cr : Return " "
                ' Cv and permeability build their labels from the length unit: UnitL & "2/year"
                ' and UnitL & "/sec".
                Case Item_Cv : Return MyI.UnitL & "2/year"
                Case Item_PI : Return " "
                Case Item_LL : Return " "
                Case Item_PL : Return " "
                Case Item_Wc : Return "%"
                Case Item_rEUr : Return " "
                Case Item_mExp : Return " "
                Case Item_G0 : Return MyI.UnitS
                Case Item_Permamility : Return MyI.UnitL & "/sec"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Returns the first InputVals entry whose Type matches, scanning in list order, so a later
        ''' entry with the same code is never returned. When nothing matches it returns a new entry
        ''' with Type -1 and val 0, which callers detect by Type = -1 rather than by Nothing.
        ''' Because SoilInputVal is a Structure, the result is a copy, and changing it does not
        ''' change the point.
        ''' </summary>
        Public Function ReturnInputValByType(ByRef myItmType As Integer) As SoilInputVal
            Dim myV As New SoilInputVal
            ' -1 lies outside the Input_* range 0 to 45, which is what marks the not-found result.
            myV.Type = -1
            For Each inV In Me.InputVals
                If inV.Type = myItmType Then Return inV
            Next
            Return myV
        End Function
        ''' <summary>
        ''' Converts the point in place. Coordinates and depth are multiplied by u.L and optionally
        ''' rounded to u.rL decimals, and each input value is multiplied by the factor
        ''' ReturnConversionFactor picks for its Type. VAL is not scaled here. Each call multiplies
        ''' again, so two calls apply the factors twice: depth 10 with u.L = 2 becomes 20, then 40.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            Me.x *= u.L
            Me.y *= u.L
            Me.z *= u.L
            Me.depth *= u.L
            ' Rounding happens after scaling, so the decimals count in the converted units.
            If DoRound = True Then
                Me.x = Math.Round(Me.x, u.rL)
                Me.y = Math.Round(Me.y, u.rL)
                Me.z = Math.Round(Me.z, u.rL)
                Me.depth = Math.Round(Me.depth, u.rL)
            End If
            ' The List indexer returns a copy of the structure. The value is therefore read into
            ' v, changed, and written back by index; changing the copy alone would leave the list
            ' as it was.
            For i = 0 To Me.InputVals.Count - 1
                Dim v As SoilInputVal = Me.InputVals(i)
                Dim myMolt As Double = MOD_SoilStatPoint.SoilStatPoint.ReturnConversionFactor(v.Type, u)
                v.val *= myMolt
                Me.InputVals(i) = v
            Next
        End Sub
    End Class
    ''' <summary>
    ''' One input value: val is the number and Type is one of the Input_* codes. As a value type it
    ''' is copied on assignment, when added to a list and when returned by ReturnInputValByType.
    ''' </summary>
    Public Structure SoilInputVal
        Public val As Double
        Public Type As Integer
    End Structure

End Module
