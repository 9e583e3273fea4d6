' Derives soil strength adjustments, text descriptions, JSON-ready data and list edits for Soil
' records. Anisotropy goes through SetAdjustedStrength, which either scales strengths by the
' ellipse factor from GetAnisotropicFactorEllipse or copies values from the first-matching... no,
' the last-matching angle layer, and overwrites the soil's own fields. The description functions
' map friction angle, Su, cohesion, RQD or rock strength onto fixed threshold tables, scaling the
' thresholds or the value through the unit convertors first. GenerateSoilJSON builds nested
' dictionaries and leaves out most optional sections when they are empty. The list helpers
' (ResizeList, returnIndexFromName, SimplifyLongSoilNames, LimitSuforOriginalValues) all treat
' index 0 separately or use it as a template.
Partial Module MODsoils

    Partial Class Soil
        ''' <summary>
        ''' Returns sqrt(sin²(d) + AR²·cos²(d)), where d is theta minus theta0DEG. theta is
        ''' converted to radians only when IsRAD is False, but theta0DEG is always read in degrees.
        ''' Example: AR=0.5 and theta=theta0 gives d=0 and sqrt(0+0.25)=0.5. theta 90° away gives
        ''' sqrt(1+0)=1. The factor therefore equals AR along theta0 and 1 at right angles to it.
        ''' theta is passed ByVal, so the conversion stays local.
        ''' </summary>
        Public Shared Function GetAnisotropicFactorEllipse(AnisotropyRatio As Double, theta As Double, ByRef IsRAD As Boolean, ByRef theta0DEG As Double) As Double 'Fo = sqrt(sin^2(theta-theta0) + AR^2*cos^2(theta-theta0))
            Dim myDiffANGLE As Double = theta
            If IsRAD = False Then
                theta *= (Math.PI / 180.0)
                myDiffANGLE = theta
            End If
            ' The subtraction happens in radians, so it must come after theta has been converted.
            myDiffANGLE -= Mod_Math.RAD(theta0DEG)
            Return Math.Sqrt(Math.Pow(Math.Sin(myDiffANGLE), 2) + ((Math.Pow(AnisotropyRatio, 2) * (Math.Pow(Math.Cos(myDiffANGLE), 2)))))
        End Function
        ''' <summary>
        ''' Overwrites c, Su and FR on this instance, so the result depends on the values already in
        ''' place. With model 1, a second call multiplies by f again. Model values other than 1 and
        ''' 2 leave the soil untouched.
        ''' </summary>
        Public Sub SetAdjustedStrength(theta As Double, ByRef IsRAD As Boolean, MyDrainedState As Integer)
            Select Case AnisotropyModel
                Case 1
                    ' The stored AnisotropyAngle is passed as theta0 in degrees, and IsRAD tells
                    ' the factor function which unit theta uses.
                    Dim f As Double = GetAnisotropicFactorEllipse(AnisotropyRatio, theta, IsRAD, AnisotropyAngle)
                    'just applying the ellipse correction to c, Fr, and Su
                    c *= f
                    Su *= f
                    ' Friction is scaled through its tangent rather than the angle itself.
                    ' Example: FR=30° and f=0.8 gives tan 30°≈0.577×0.8≈0.462, so FR becomes about
                    ' 24.8°.
                    Dim tp As Double = Math.Tan(Mod_Math.RAD(FR)) * f
                    FR = Mod_Math.DEG(Math.Atan(tp))
                Case 2
                    ' The layer test works in degrees, so a radian theta is converted here, while
                    ' a degree theta passes through unchanged.
                    Dim eff_theta As Double = theta
                    If IsRAD = True Then
                        eff_theta = Mod_Math.DEG(theta)
                    End If
                    ' No Exit For is used, so every matching layer is applied in turn and the last
                    ' match in list order sets the final values.
                    For Each sa In AnistropyLayers
                        If sa.AppliesToAngle(eff_theta) = True Then
                            ' Clay (SoilType 1) takes layer values only as the drained state
                            ' allows. Every other soil type takes the layer's c and FR whatever
                            ' MyDrainedState is.
                            If SoilType = 1 Then
                                'use for clay, only Undrained
                                Select Case MyDrainedState
                                    Case MODcalc.eUnDrainType.Drained
                                        c = sa.c
                                        FR = sa.FR
                                    ' In the Both state the drained copy runs first and the
                                    ' undrained assignment second. With both flags set, c ends as
                                    ' Su while FR keeps the layer's drained angle.
                                    Case MODcalc.eUnDrainType.Both
                                        If IsDrained = True Then
                                            c = sa.c
                                            FR = sa.FR
                                        End If

                                        If IsUndrained = True Then
                                            c = Su
                                        End If
                                    ' Total-stress states replace c with Su and leave FR as it
                                    ' was.
                                    Case MODcalc.eUnDrainType.Undrained, MODcalc.eUnDrainType.Long_TermCU 'total stress analysis
                                        c = Su
                                End Select
                            Else
                                c = sa.c
                                FR = sa.FR
                            End If
                        End If
                    Next
            End Select

        End Sub
        ''' <summary>
        ''' Returns True on the first soil using model 2. Unlike the other list helpers, this loop
        ''' includes index 0. An empty list returns False.
        ''' </summary>
        Public Shared Function SoilsHaveDiscreteAnisotropy(ByRef L As List(Of Soil)) As Boolean
            For Each s In L
                If s.AnisotropyModel = 2 Then Return True
            Next
            Return False
        End Function
        ''' <summary>
        ''' Builds the phrase from SoilType and then appends known-soil and organic wording. A
        ''' SoilType outside 0–5 starts from an empty string, so the result may begin with a space
        ''' or be empty.
        ''' </summary>
        Public Function GeneralDescription(ByRef MyI As ProjectInformation) As String
            GeneralDescription = ""
            Select Case SoilType
                Case 0 '= 0 for Clean Sand
                    ' Sand uses the unshifted density thresholds. The cohesion phrase is added
                    ' only for positive c.
                    GeneralDescription = ReturnStrengthDescriptionFromFrictionAngle() & " sand"
                    If c > 0 Then
                        'say sandy silt or slightly silty clay or silty sand
                        GeneralDescription &= " " & ReturnSandCohesionDesciption(MyI)
                    End If
                Case 2 '= 2 for Silt
                    ' An offset of 10 lowers every threshold by 10°, to 16/22/24/28. Example: a
                    ' silt with FR=30 matches none of them and is called "very dense", where a
                    ' sand at 30° would be "loose".
                    GeneralDescription = ReturnStrengthDescriptionFromFrictionAngle(10) & " silt"
                    If c > 0 Then
                        'say sandy silt or slightly silty clay or silty sand
                        GeneralDescription &= " " & ReturnSandCohesionDesciption(MyI)
                    End If
                Case 1 '= 1 for Undrained Clay
                    ' Su is rounded to one more decimal than the project's RoundF and followed by
                    ' the project cohesion unit label.
                    GeneralDescription = ReturnClayDesciptionFromSu(MyI) & " clay" & " Su= " & Math.Round(Me.Su, MyI.RoundF + 1) & " " & MyI.UnitC
                Case 3 '= 3 for gravel
                    ' An offset of -2 raises the thresholds to 28/34/36/40, so a gravel needs 2°
                    ' more than a sand for the same word.
                    GeneralDescription = ReturnStrengthDescriptionFromFrictionAngle(-2) & " gravel"
                Case 4 '4 = intermediate geomaterial
                    GeneralDescription = ReturnStrengthDescriptionFromFrictionAngle() & " intermediate geomaterial"
                    If c > 0 Then
                        'say sandy silt or slightly silty clay or silty sand
                        GeneralDescription &= " " & ReturnSandCohesionDesciption(MyI)
                    End If
                Case 5 ' 5 = rock
                    GeneralDescription = "rock"
                    ' The soil's own Description is appended only when a specific rock type is
                    ' set.
                    If RockExactType > 0 Then
                        GeneralDescription &= " " & Me.Description
                    End If
            End Select
            If KnownSoilType > 0 Then
                GeneralDescription &= " " & KnownSoil.ReturnDescription(KnownSoilType)
            End If
            ' The test is a case-insensitive substring search, so any description containing "org"
            ' anywhere adds "organics".
            If Me.Description.ToLower.Contains("org") = True Then
                GeneralDescription &= " organics"
            End If
        End Function
        ''' <summary>
        ''' MinusFR shifts all four boundaries down by the same amount. The comparisons mix &lt;=
        ''' and &lt;: at offset 0, 26 is "very loose", 32 is "medium dense" (not "loose"), 34 is
        ''' "medium dense" and 38 is "dense".
        ''' </summary>
        Public Function ReturnStrengthDescriptionFromFrictionAngle(Optional MinusFR As Double = 0) As String
            Dim FR2 As Double = FR
            If FR2 <= 26 - MinusFR Then Return "very loose"
            If FR2 < 32 - MinusFR Then Return "loose"
            If FR2 <= 34 - MinusFR Then Return "medium dense"
            If FR2 <= 38 - MinusFR Then Return "dense"
            Return "very dense"
        End Function
        ''' <summary>
        ''' SuDesc has one more entry than SuBoundary, and the extra last entry covers every Su at
        ''' or above the top boundary.
        ''' </summary>
        Public Function ReturnClayDesciptionFromSu(ByRef MyI As ProjectInformation) As String
            'VERY SOFT
            'SOFT
            'MEDIUM STIFF
            'STIFF
            'VERY STIFF
            'HARD
            Dim SuBoundary() As Double = {350, 500, 800, 1500, 2500}
            Dim SuDesc() As String = {"very soft", "soft", "medium stiff", "stiff", "very stiff", "hard"}
            ' The boundaries are written for unit system 1. For higher unit systems each boundary
            ' is multiplied by the cohesion convertor from 1 to the project system, so Su itself
            ' is compared unconverted.
            If MyI.UnitSystem > 1 Then
                Dim usConv As Double = DetermineUnitConvertorCohesion(1, MyI.UnitSystem)
                For i As Integer = 0 To SuBoundary.GetUpperBound(0)
                    SuBoundary(i) *= usConv
                Next
            End If
            For i As Integer = 0 To SuBoundary.GetUpperBound(0)
                ' The test is strictly less than, so Su exactly on a boundary falls into the next
                ' class. Example in system 1: Su=500 gives "medium stiff".
                If Me.Su < SuBoundary(i) Then Return SuDesc(i)
            Next
            Return SuDesc(SuDesc.GetUpperBound(0))
        End Function
        ''' <summary>
        ''' Same pattern as the clay lookup, applied to c: below 15 is cohesionless, below 100
        ''' slightly cohesive, below 200 cohesive, and 200 or more (including ≥400, through the
        ''' fallback) very cohesive.
        ''' </summary>
        Public Function ReturnSandCohesionDesciption(ByRef MyI As ProjectInformation) As String
            'cohesionless = silty sand/clayey silt
            'slightly cohesive = sheared silty sand/clayey silt
            'cohesive = cohesive sandy silt/slightly clayey sand
            Dim CBoundary() As Double = {15, 100, 200, 400}
            Dim Cdesc() As String = {"cohesionless", "slightly cohesive", "cohesive", "very cohesive"}
            If MyI.UnitSystem > 1 Then
                Dim usConv As Double = DetermineUnitConvertorCohesion(1, MyI.UnitSystem)
                For i As Integer = 0 To CBoundary.GetUpperBound(0)
                    CBoundary(i) *= usConv
                Next
            End If
            For i As Integer = 0 To CBoundary.GetUpperBound(0)
                If Me.c < CBoundary(i) Then Return Cdesc(i)
            Next
            Return Cdesc(Cdesc.GetUpperBound(0))
        End Function
        ''' <summary>
        ''' n is the wanted last index, i.e. the target count minus one. Growing clones the item at
        ''' the old last index for every new entry and appends " i" to its name. Shrinking removes
        ''' from the end backwards so the indexes still to be removed stay valid.
        ''' </summary>
        Public Shared Sub ResizeList(ByRef L As List(Of Soil), ByRef n As Integer)
            Dim oldC As Integer = L.Count - 1
            If n = oldC Then Exit Sub
            If n > oldC Then
                For i As Integer = oldC + 1 To n
                    Dim NewPile As New MODsoils.Soil(False)
                    ' Each new item is cloned from the same original last item, not from the item
                    ' added just before it. Example: growing from last index 2 to 4 adds two
                    ' clones of L(2) named "<name> 3" and "<name> 4".
                    NewPile = L(oldC).Clone(False, False)
                    NewPile.Name &= " " & i.ToString
                    L.Add(NewPile)
                Next
            Else
                ' Removal runs from the top index down to n+1. Example: last index 5 and n=3
                ' removes indexes 5 and 4.
                For i As Integer = oldC To n + 1 Step -1
                    L.RemoveAt(i)
                Next
            End If
            Exit Sub
        End Sub
        ''' <summary>
        ''' Matching skips index 0 and ignores case. A list of one item or fewer returns -1. The
        ''' exact name is tried first across the whole list. Only if nothing matches is
        ''' "name_secondary" tried, so an exact match anywhere beats a suffixed match earlier in the
        ''' list.
        ''' </summary>
        Public Shared Function returnIndexFromName(ByRef L As List(Of Soil), ByRef NameToMatch As String, Optional SecondaryMatch As String = "") As Integer
            If L Is Nothing Then Return -1
            If L.Count <= 1 Then Return -1
            For i As Integer = 1 To L.Count - 1
                If L(i).Name.ToLower = NameToMatch.ToLower Then Return i
            Next
            If SecondaryMatch <> "" Then
                For i As Integer = 1 To L.Count - 1
                    If L(i).Name.ToLower = NameToMatch.ToLower & "_" & SecondaryMatch.ToLower Then Return i
                Next
            End If

            'if not match...
            Return -1
        End Function
        ''' <summary>
        ''' Drained returns False and Undrained returns True. Both defers to the soil's IsUndrained
        ''' flag. Any other value, including Long_TermCU, returns False.
        ''' </summary>
        Public Function IsUndrainedState(UndrainedAnalysis As Integer) As Boolean
            Select Case UndrainedAnalysis
                Case MODcalc.eUnDrainType.Drained
                    Return False
                Case MODcalc.eUnDrainType.Undrained
                    Return True
                Case MODcalc.eUnDrainType.Both
                    If Me.IsUndrained = True Then Return True
                Case Else
                    Return False
            End Select
            ' This line is reached only in the Both case when IsUndrained is False. Nothing
            ' converted to Boolean is False.
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns a nested Dictionary(Of String, Object) meant for a JSON serializer. Strings,
        ''' numbers, Booleans and child dictionaries make up the tree. Many numeric entries are
        ''' written only when positive, and whole sections are dropped when they are empty, so a
        ''' reader must treat a missing key as zero or unset.
        ''' </summary>
        Public Function GenerateSoilJSON(ByRef UndrainedType As Integer) As Dictionary(Of String, Object)
            Dim Result = New Dictionary(Of String, Object)

            ' === BASIC IDENTIFICATION ===
            Result.Add("name", Me.Name.Replace("""", "'").Replace(Chr(13) & Chr(10), "").Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, ""))
            Result.Add("description", Me.Description.Replace("""", "'").Replace(Chr(13) & Chr(10), "").Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, ""))
            Result.Add("soil_type", Me.SoilType)
            Result.Add("soil_type_name", GetSoilTypeName(Me.SoilType).Replace("""", "'").Replace(Chr(13) & Chr(10), "").Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, ""))
            ' The classification codes are written only when greater than zero. A zero code is
            ' omitted rather than written as 0.
            If Me.USCS_Code > 0 Then
                Result.Add("uscs_code", Me.USCS_Code)
            End If
            If Me.ASTMcode > 0 Then
                Result.Add("astm_code", Me.ASTMcode)
            End If
            ' === STRENGTH PARAMETERS ===
            Dim SParams = New Dictionary(Of String, Object)
            SParams.Add("friction_angle", Me.FR)
            SParams.Add("dilatancy_angle", Me.yAngle)
            SParams.Add("cohesion", Me.c)
            SParams.Add("undrained_shear_strength", Me.Su)
            If Me.OCR > 0 Then SParams.Add("ocr", Me.OCR)
            If Me.DR > 0 Then SParams.Add("relative_density", Me.DR)
            ' The minimum lateral pressure values are clay-only. The Su start and slope pair is
            ' added only when UseClaySVEslope is also set.
            If Me.SoilType = 1 Then
                SParams.Add("min_lateral_pressure", Me.MinSh)
                SParams.Add("min_lateral_k", Me.MinK)
                If UseClaySVEslope Then
                    SParams.Add("su_start", Me.SuStart)
                    SParams.Add("su_slope", Me.fClaySVEslope)
                End If
            End If
            If Me.UseStrainSoftening Then
                ' Strain-softening values are all Doubles, so this child uses a typed dictionary
                ' nested inside the Object-valued strength section.
                Dim ssParams = New Dictionary(Of String, Double)
                ssParams.Add("residual_reduction_ratio", Me.RatioResidualReduce)
                ssParams.Add("peak_strain", Me.ePeak)
                ssParams.Add("residual_strain", Me.eResidual)
                SParams.Add("strain_softening", ssParams)
            End If
            Result.Add("strength_parameters", SParams)

            ' === UNIT WEIGHT ===
            Result.Add("unit_weight_total", Me.gt)
            Result.Add("unit_weight_dry", Me.gd)

            ' === ELASTICITY PARAMETERS ===
            Dim EParams = New Dictionary(Of String, Object)
            EParams.Add("model_type", Me.Model)
            EParams.Add("is_drained", Me.IsDrained)
            EParams.Add("is_undrained", Me.IsUndrained)
            EParams.Add("youngs_modulus", Me.E)
            EParams.Add("undrained_modulus", Me.Eu)
            EParams.Add("poissons_ratio", Me.v)
            EParams.Add("unloading_poissons_ratio", Me.vur)
            ' Hyperbolic values (m, Pref, Eoed) are written only for Model above 0. The
            ' small-strain group is written only when Go is positive.
            If Me.Model > 0 Then
                EParams.Add("hyperbolic_factor", Me.m)
                EParams.Add("reference_stress", Me.Pref)
                EParams.Add("oedometer_modulus", Me.Eoed)
            End If
            If Me.Go > 0 Then
                EParams.Add("initial_shear_modulus", Me.Go)
                EParams.Add("g70", Me.g70)
                EParams.Add("hardening_factor", Me.RFhs)
            End If

            Result.Add("elasticity_parameters", EParams)


            ' === CONSOLIDATION PARAMETERS ===
            Dim cParams = New Dictionary(Of String, Double)
            If Me.Cv > 0 Then
                cParams.Add("vertical_consolidation", Me.Cv)
            End If
            If Me.Ch > 0 Then

                cParams.Add("horizontal_consolidation", Me.Ch)
            End If
            If Me.Cc > 0 Then
                cParams.Add("compression_index", Me.Cc)
            End If
            If Me.Cr > 0 Then
                cParams.Add("recompression_index", Me.Cr)
            End If
            If Me.e0 > 0 Then
                cParams.Add("initial_void_ratio", Me.e0)
            End If
            If cParams.Count > 0 Then
                Result.Add("consolidation_parameters", cParams)
            End If


            ' === PERMEABILITY ===
            Dim pParams = New Dictionary(Of String, Double)
            pParams.Add("horizontal_permeability", Me.Kx)
            pParams.Add("vertical_permeability", Me.Kz)
            Result.Add("permeability", pParams)

            ' === p-y AND t-z MODELS ===
            Result.Add("py_model", Me.PYmodel)
            Result.Add("py_model_name", GetPYModelName(Me.PYmodel))

            ' === SPRING PARAMETERS ===
            Dim springParams As New Dictionary(Of String, Object)
            springParams.Add("spring_type", Me.SpringType)
            If Me.Model > 0 Then
                springParams.Add("e50", Me.e50)
            End If
            springParams.Add("k_reese", Me.kReese)
            springParams.Add("subgrade_modulus", Me.f)
            Result.Add("spring_parameters", springParams)

            ' === TEST RESULTS ===
            Dim TR = New Dictionary(Of String, Object)
            If Me.N60 > 0 Then TR.Add("n60", Me.N60)
            If Me.nSPT > 0 Then TR.Add("n_spt", Me.nSPT)
            ' The SPT limits use >= 0, unlike the other test values, so a limit of 0 is still
            ' written. Only negative values are left out.
            If Me.nSPTmin >= 0 Then TR.Add("n_spt_min", Me.nSPTmin)
            If Me.nSPTmax >= 0 Then TR.Add("n_spt_max", Me.nSPTmax)
            If Me.qC > 0 Then TR.Add("qc", Me.qC)
            If Me.qS > 0 Then TR.Add("qs", Me.qS)
            If Me.qNK > 0 Then TR.Add("qnk", Me.qNK)

            If Me.PL > 0 Then TR.Add("pressuremeter_pl", Me.PL)

            ' === GRAIN SIZE PARAMETERS ===
            Dim gsParams As New Dictionary(Of String, Object)
            If Me.D10 > 0 Then gsParams.Add("d10", Me.D10)
            If Me.D30 > 0 Then gsParams.Add("d30", Me.D30)
            If Me.D50 > 0 Then gsParams.Add("d50", Me.D50)
            If Me.D60 > 0 Then gsParams.Add("d60", Me.D60)
            If Me.Cu > 0 Then gsParams.Add("uniformity_coefficient", Me.Cu)
            If Me.Ccc > 0 Then gsParams.Add("curvature_coefficient", Me.Ccc)
            If Me.PercentFines > 0 Then gsParams.Add("percent_fines", Me.PercentFines)
            If Me.PercentGravel > 0 Then gsParams.Add("percent_gravel", Me.PercentGravel)

            ' Grain size and plasticity are nested inside test_results. Either of them alone is
            ' enough to make the test_results section appear.
            If gsParams.Count > 0 Then TR.Add("grain_size", gsParams)

            ' === PLASTICITY PARAMETERS ===
            Dim plParams As New Dictionary(Of String, Object)
            If Me.PIindex > 0 Then plParams.Add("plasticity_index", Me.PIindex)
            If Me.LLlimit > 0 Then plParams.Add("liquid_limit", Me.LLlimit)
            If Me.PLlimit > 0 Then plParams.Add("plastic_limit", Me.PLlimit)
            If Me.MC > 0 Then plParams.Add("moisture_content", Me.MC)

            If plParams.Count > 0 Then TR.Add("plasticity", plParams)

            If TR.Count > 0 Then
                Result.Add("test_results", TR)
            End If

            ' === ROCK PARAMETERS ===
            If Me.SoilType = 5 Or Me.SoilType = 4 Then 'added IGM
                Dim rParams As New Dictionary(Of String, Object)
                rParams.Add("rock_type", Me.RockExactType)
                rParams.Add("rock_type_name", GetRockTypeName(Me.RockExactType))
                rParams.Add("rock_quality", Me.RockQuality)
                rParams.Add("rqd", Me.RQD)
                rParams.Add("recovery_percent", Me.REC)
                rParams.Add("unconfined_compressive_strength", Me.RockQu)
                rParams.Add("krm", Me.Krm)
                rParams.Add("joints_open", Me.Rock_JointsOpen)
                If Me.RockJoint_Spacing > 0 Then rParams.Add("joint_spacing", Me.RockJoint_Spacing)
                If Me.RockJoint_Thickness > 0 Then rParams.Add("joint_thickness", Me.RockJoint_Thickness)
                If Me.MC > 0 Then rParams.Add("moisture_percent", Me.MC)


                ' The Hoek-Brown group is included only when a rock strength model above 0 is
                ' selected.
                If Me.RockStrengthModel > 0 Then
                    Dim hbParams As New Dictionary(Of String, Object)
                    hbParams.Add("model_type", Me.RockStrengthModel)
                    hbParams.Add("gsi", Me.GSI)
                    hbParams.Add("disturbance_factor", Me.Dhb)
                    hbParams.Add("intact_compressive_strength", Me.sci)
                    hbParams.Add("material_constant", Me.mi)
                    hbParams.Add("m_factor", Me.m_HB)
                    hbParams.Add("s_factor", Me.s_HB)
                    rParams.Add("hoek_brown", hbParams)
                End If

                Result.Add("rock_parameters", rParams)
            End If
            ' === BOND PARAMETERS ===
            Dim bParams As New Dictionary(Of String, Double)
            If Me.Bond > 0 Then
                bParams.Add("tieback_bond", Me.Bond)
            End If
            If Me.BondNails > 0 Then
                bParams.Add("soil_nail_bond", Me.BondNails)
            End If
            If Me.BondConcreteWalls > 0 Then
                bParams.Add("concrete_wall_bond", Me.BondConcreteWalls)
            End If
            If bParams.Count > 0 Then
                Result.Add("bond_parameters", bParams)
            End If

            ' === STATISTICAL PARAMETERS (for variation analyses) ===
            If Me.UseInVariation Then
                Dim statParams As New Dictionary(Of String, Object)

                ' === FRICTION ANGLE VARIATION ===
                If Me.VAR_FR Then
                    Dim fpParams As New Dictionary(Of String, Double)
                    fpParams.Add("std_dev", Me.STD_Fr)
                    fpParams.Add("lower_limit", Me.LIMmD_Fr)
                    fpParams.Add("upper_limit", Me.LIMmU_Fr)
                    statParams.Add("friction_angle", fpParams)
                End If

                ' === COHESION VARIATION ===
                If Me.VAR_C Then
                    Dim cpParams As New Dictionary(Of String, Double)
                    cpParams.Add("std_dev", Me.STD_c)
                    cpParams.Add("lower_limit", Me.LIMmD_c)
                    cpParams.Add("upper_limit", Me.LIMmU_c)
                    statParams.Add("cohesion", cpParams)
                End If

                ' === UNDRAINED SHEAR STRENGTH VARIATION ===
                If Me.VAR_Su Then
                    Dim suParams As New Dictionary(Of String, Double)
                    suParams.Add("std_dev", Me.STD_Su)
                    suParams.Add("lower_limit", Me.LIMmD_Su)
                    suParams.Add("upper_limit", Me.LIMmU_Su)
                    statParams.Add("undrained_strength", suParams)
                End If

                ' === ELASTIC MODULUS VARIATION ===
                If Me.VAR_E Then
                    Dim eVarParams As New Dictionary(Of String, Double)
                    eVarParams.Add("std_dev", Me.STD_E)
                    eVarParams.Add("lower_limit", Me.LIMmD_E)
                    eVarParams.Add("upper_limit", Me.LIMmU_E)
                    statParams.Add("elastic_modulus", eVarParams)
                End If

                ' Only add to results if we have variation parameters
                If statParams.Count > 0 Then
                    Result.Add("statistical_parameters", statParams)
                End If
            End If

            Return Result
        End Function


        ''' <summary>
        ''' Gets soil type name
        ''' </summary>
        Private Function GetSoilTypeName(ByVal soilType As Integer) As String
            ' These codes (0 sand, 1 clay, 2 silt, 3 gravel, 4 IGM, 5 rock) are the same SoilType
            ' values that the other methods here branch on. Anything else maps to the unknown
            ' description.
            Select Case soilType
                Case 0 : Return SoilDescriptionPrimaryDesc_SA
                Case 1 : Return SoilDescriptionPrimaryDesc_CL
                Case 2 : Return SoilDescriptionPrimaryDesc_SI
                Case 3 : Return SoilDescriptionPrimaryDesc_GR
                Case 4 : Return "Intermediate Geomaterial"
                Case 5 : Return SoilDescriptionPrimaryDesc_ROCK
                Case Else : Return SoilDescriptionPrimaryDesc_UNK
            End Select
        End Function

        ''' <summary>
        ''' Gets py model name
        ''' </summary>
        Private Function GetPYModelName(ByVal pyModel As Integer) As String
            ' Covers p-y codes 0–6. Other codes return the shared unknown description.
            Select Case pyModel
                Case 0 : Return "Sand (API)"
                Case 1 : Return "Sand (Reese)"
                Case 2 : Return "Silt (Reese)"
                Case 3 : Return "Stiff Clay No Water (Reese)"
                Case 4 : Return "Stiff Clay With Water (Reese)"
                Case 5 : Return "Weak Rock (Reese)"
                Case 6 : Return "Soft Clay (Matlock)"
                Case Else : Return SoilDescriptionPrimaryDesc_UNK
            End Select
        End Function
        ''' <summary>
        ''' Index 0 is skipped. Each soil type keeps its own running counter in list order. A name
        ''' longer than 6 characters becomes its first space-separated word plus the type code.
        ''' Example: the second clay, named "Clay upper layer", becomes "Clay C2". Counters rise
        ''' even for short names that are not renamed, so numbering reflects the soil's place among
        ''' its type. Unknown types get a bare "S".
        ''' </summary>
        Public Shared Sub SimplifyLongSoilNames(ByRef L As List(Of Soil))
            Dim S As Integer = 0
            Dim M As Integer = 0
            Dim C As Integer = 0
            Dim G As Integer = 0
            Dim RockNum As Integer = 0
            Dim IGM As Integer = 0
            Dim CurrentSoilName As String
            For i As Integer = 1 To L.Count - 1
                Dim MySoil As Soil = L(i)
                CurrentSoilName = MySoil.Name
                Dim substitute As String = "S"
                Select Case MySoil.SoilType
                    Case 0
                        S += 1
                        substitute = "S" & S
                    Case 1
                        C += 1
                        substitute = "C" & C
                    Case 2
                        M += 1
                        substitute = "M" & M
                    Case 4
                        IGM += 1
                        substitute = "IGM" & IGM
                    Case 3
                        G += 1
                        substitute = SoilDescriptionPrimaryCode_GR & G
                    Case 5
                        RockNum += 1
                        substitute = "R" & RockNum
                    Case Else
                        substitute = "S"
                End Select
                If MySoil.Name.Length > 6 Then
                    Dim SSsoil1 As String()
                    SSsoil1 = MySoil.Name.Split(Chr(32))
                    If SSsoil1 IsNot Nothing Then
                        MySoil.Name = SSsoil1(0) & " " & substitute
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Classifies by MySoilType, not by soil.SoilType, so the caller chooses the table. Su and
        ''' RockQu are multiplied by the stress convertor from the project system to system 2 before
        ''' being compared. Friction angles are compared directly.
        ''' </summary>
        Public Shared Function GetSoilDescriptionFromParameters(MySoilType As Integer, soil As Soil, ByRef MyI As ProjectInformation) As String
            Dim Result As String = ""
            Dim UnitCoversion As Double = DetermineUnitConvertorStress(MyI.UnitSystem, 2)
            Select Case MySoilType
                Case 0
                    ' Sand bands are <28, 28–30, 30–36, 36–41 and ≥41, each lower bound inclusive.
                    ' Example: FR=36 gives "Dense Sand".
                    If soil.FR < 28 Then
                        Result = "Very Loose Sand"
                    ElseIf soil.FR >= 28 And soil.FR < 30 Then
                        Result = "Loose Sand"
                    ElseIf soil.FR >= 30 And soil.FR < 36 Then
                        Result = "Medium Dense Sand"
                    ElseIf soil.FR >= 36 And soil.FR < 41 Then
                        Result = "Dense Sand"
                    Else
                        Result = "Very Dense Sand"
                    End If
                Case 1
                    ' Example: a converted Su of 60 lies in [50,100) and gives "Medium Stiff
                    ' Clay". 400 or more is "Hard Clay".
                    Dim Cutoff As Double = soil.Su * UnitCoversion
                    If Cutoff < 25 Then
                        Result = "Very Soft Clay"
                    ElseIf Cutoff >= 25 And Cutoff < 50 Then
                        Result = "Soft Clay"
                    ElseIf Cutoff >= 50 And Cutoff < 100 Then
                        Result = "Medium Stiff Clay"
                    ElseIf Cutoff >= 100 And Cutoff < 200 Then
                        Result = "Stiff Clay"
                    ElseIf Cutoff >= 200 And Cutoff < 400 Then
                        Result = "Very Stiff Clay"
                    Else
                        Result = "Hard Clay"
                    End If
                Case 2 ' typical soil.FR values for silt
                    If soil.FR < 27 Then
                        Result = "Very Loose Silt"
                    ElseIf soil.FR >= 27 And soil.FR < 30 Then
                        Result = "Loose Silt"
                    ElseIf soil.FR >= 30 And soil.FR < 33 Then
                        Result = "Medium Dense Silt"
                    ElseIf soil.FR >= 33 And soil.FR < 35 Then
                        Result = "Dense Silt"
                    Else
                        Result = "Very Dense Silt"
                    End If
                Case 3
                    If soil.FR < 30 Then
                        Result = "Loose Gravel"
                    ElseIf (soil.FR >= 30 And soil.FR < 36) Then
                        Result = "Medium Dense Gravel"
                    ElseIf (soil.FR >= 36 And soil.FR < 40) Then
                        Result = "Dense Gravel"
                    Else
                        Result = "Very Dense Gravel"
                    End If
                Case 4
                    If soil.FR < 30 Then
                        Result = "Weathered IGM"
                    ElseIf (soil.FR >= 30 And soil.FR < 35) Then
                        Result = "Moderately Weathered IGM"
                    ElseIf (soil.FR >= 35 And soil.FR < 40) Then
                        Result = "Slightly Weathered IGM"
                    Else
                        Result = "Fresh IGM"
                    End If
                Case 5
                    ' Rock classification uses the first available source: RQD if positive, else
                    ' converted RockQu if positive, else friction angle. RQD 90 and above counts
                    ' as excellent.
                    If soil.RQD > 0 Then
                        If soil.RQD < 25 Then
                            Result = "Very Poor Quality Rock"
                        ElseIf (soil.RQD >= 25 And soil.RQD < 50) Then
                            Result = "Poor Quality Rock"
                        ElseIf (soil.RQD >= 50 And soil.RQD < 75) Then
                            Result = "Fair Quality Rock"
                        ElseIf (soil.RQD >= 75 And soil.RQD < 90) Then
                            Result = "Good Quality Rock"
                        Else
                            Result = "Excellent Quality Rock"
                        End If
                    ElseIf soil.RockQu > 0 Then
                        Dim rockCutoff As Double = soil.RockQu * UnitCoversion
                        If rockCutoff < 1000 Then
                            Result = "Very Weak Rock"
                        ElseIf (rockCutoff >= 1000 And rockCutoff < 5000) Then
                            Result = "Weak Rock"
                        ElseIf (rockCutoff >= 5000 And rockCutoff < 25000) Then
                            Result = "Moderately Weak Rock"
                        ElseIf (rockCutoff >= 25000 And rockCutoff < 50000) Then
                            Result = "Moderately Strong Rock"
                        ElseIf (rockCutoff >= 50000 And rockCutoff < 100000) Then
                            Result = "Strong Rock"
                        Else
                            Result = "Very Strong Rock"
                        End If
                    Else
                        If soil.FR < 35 Then
                            Result = "Highly Fractured Rock"
                        ElseIf (soil.FR >= 35 And soil.FR < 40) Then
                            Result = "Fractured Rock"
                        ElseIf (soil.FR >= 40 And soil.FR < 45) Then
                            Result = "Slightly Fractured Rock"
                        Else
                            Result = "Intact Rock"
                        End If
                    End If
                Case Else
                    Result = "Unknown Soil Type"
            End Select

            Return Result
        End Function
        ''' <summary>
        ''' Caps val2 at valINIT×(1+TOL) with no lower bound. Example: valINIT=1000 and TOL=0.1 give
        ''' a cap of 1100, so val2=1200 returns 1100 and val2=900 returns 900.
        ''' </summary>
        Public Shared Function LimitPositiveValueToWithinToleranceMax(ByRef valINIT As Double, ByRef TOL As Double, ByRef val2 As Double) As Double 'val2 is capped at valINIT x (1+TOL)
            Return Math.Min(valINIT * (1 + TOL), val2)
        End Function
        ''' <summary>
        ''' Pairs soils by index, skipping index 0. L2 must hold at least as many items as L1. Only
        ''' pairs where both soils are clay have L2's Su capped against L1's Su.
        ''' </summary>
        Public Shared Sub LimitSuforOriginalValues(ByRef L1 As List(Of Soil), ByRef L2 As List(Of Soil), ByRef TOL As Double) 'corrected L2 (e.g. verification data) to L1 (orignia data)
            For i As Integer = 1 To L1.Count - 1
                If L1(i).SoilType = 1 And L2(i).SoilType = 1 Then
                    L2(i).Su = LimitPositiveValueToWithinToleranceMax(L1(i).Su, TOL, L2(i).Su)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Su is first converted into unit system 1. Each boundary is inclusive, so 1500 is "medium
        ''' stiff clay" and 1600 is "medium stiff to stiff clay".
        ''' </summary>
        Public Shared Function ReturnStandardClayDescriptionFromSu(ByRef Su As Double, ByRef MyU As Integer) As String
            Dim thisSu As Double = Su
            If MyU <> 1 Then thisSu *= DetermineUnitConvertorCohesion(MyU, 1)

            If thisSu <= 150 Then Return "extremely soft clay"
            If thisSu <= 300 Then Return "very soft clay"
            If thisSu <= 550 Then Return "soft clay"
            If thisSu <= 750 Then Return "soft to medium soft clay"
            If thisSu <= 1000 Then Return "medium clay"
            If thisSu <= 1250 Then Return "medium to medium stiff clay"
            If thisSu <= 1500 Then Return "medium stiff clay"
            If thisSu <= 2000 Then Return "medium stiff to stiff clay"
            If thisSu <= 2500 Then Return "stiff clay"
            If thisSu <= 3000 Then Return "stiff to very stiff clay"
            If thisSu <= 4000 Then Return "very stiff clay"
            If thisSu <= 5000 Then Return "very stiff to hard clay"
            If thisSu <= 6500 Then Return "hard clay"
            If thisSu <= 8000 Then Return "hard to very hard clay"
            If thisSu <= 10000 Then Return "very hard clay"
            Return "extremely hard clay"
        End Function
        ''' <summary>
        ''' Builds "density + material". Friction angle is used as given, while cohesion is
        ''' converted into unit system 1 first. Example: FR=37 and converted c=120 give "dense
        ''' slightly silty sand".
        ''' </summary>
        Public Shared Function ReturnStandardSandDescriptionFromFrictionAngle(ByRef FrictionAngle As Double, ByRef EffectiveCohesion As Double, ByRef MyU As Integer) As String
            Dim thisFR As Double = FrictionAngle
            Dim thisc As Double = EffectiveCohesion
            If MyU <> 1 Then
                thisc *= DetermineUnitConvertorCohesion(MyU, 1)
            End If
            Dim Str1 As String = ""
            ' Case < tests run top to bottom and stop at the first match, so each band is
            ' half-open. Example: 35.5 fails < 35 and matches < 36.
            Select Case thisFR
                Case < 26 : Str1 = "extremely loose"
                Case < 28 : Str1 = "very loose"
                Case < 29 : Str1 = "very loose to loose"
                Case < 30 : Str1 = "loose"
                Case < 31 : Str1 = "loose to medium dense"
                Case < 33 : Str1 = "medium dense"
                Case < 35 : Str1 = "medium dense to dense"
                Case < 36 : Str1 = "medium dense to dense"
                Case < 38 : Str1 = "dense"
                Case < 40 : Str1 = "dense to very dense"
                Case < 41 : Str1 = "dense to very dense"
                Case < 43 : Str1 = "very dense"
                Case < 45 : Str1 = "very dense"
                Case Else : Str1 = "extremely dense"
            End Select
            Dim str2 As String = ""
            ' Zero or negative cohesion gives plain "sand", as does anything up to 50. Bands then
            ' widen until everything above 2500 becomes "strongly cemented sand".
            Select Case thisc
                Case <= 0 : str2 = "sand"
                Case <= 50 : str2 = "sand" '170 Pa
                'added little adjustments here, the lowetst may go with the highest of the ranges above
                Case <= 100 : str2 = "sand with trace silt" '340 Pa
                Case <= 200 : str2 = "slightly silty sand" '680 Pa
                Case <= 350 : str2 = "silty sand" '1190 Pa
                Case <= 500 : str2 = "very silty sand" '1700 Pa
                Case <= 750 : str2 = "clayey sand" '2550 Pa
                Case <= 1000 : str2 = "very clayey sand" '3400 Pa
                Case <= 1500 : str2 = "cemented sand" '5100 Pa
                Case <= 2500 : str2 = "well cemented sand" '8500 Pa
                Case Else : str2 = "strongly cemented sand" '8500+ Pa... also siltstone...
            End Select
            Return Str1 & " " & str2
        End Function
    End Class

End Module
