' Builds one MODsoils.Soil for a geology layer from its main code, an optional free-text secondary
' code and the groundwater depth. CreateSoilFromCode first sets general defaults. When the layer
' has a positive top depth, it also sets vertical stresses at the layer's mid-depth. It then
' chooses a parameter set in one large Select on the main code, where many branches search the
' lowercase combined name for words such as "weathered", "weak" or "clay" and several hand the
' soil to AdjustSoilForSecondaryCode. After the Select, exact underscore secondary codes apply
' fixed changes, derived values are filled per soil type, and matching entries in the DingoFile's
' parameter list can overwrite the result through ApplyParametersToSoil. Later assignments win
' throughout, so any test placed after another can override it.
Imports ES
Imports System.Text.RegularExpressions

Partial Module MOD_ImportDingo


    Partial Class DingoImporter

        ''' <summary>
        ''' geo may be Nothing, and the stress step then does nothing, but the branch for generic
        ''' names such as "SAND" or "CLAY" reads geo.Description and geo.TopDepth and so needs a
        ''' layer with a top depth. gwtDepth is compared with the layer mid-depth, so it must use
        ''' the same depth units as the layer. secondaryCode and locationId default to empty; that
        ''' leaves the name without a suffix and skips the underscore adjustments and the location
        ''' lookup.
        ''' </summary>
        Public Shared Function CreateSoilFromCode(ByRef d As DingoFile, mainCode As String, ByRef geo As GeologyLayer, gwtDepth As Double, Optional secondaryCode As String = "", Optional locationId As String = "") As MODsoils.Soil

            ' Every branch writes to this object except the generic-name branch, which swaps in a
            ' clone of a classified soil and so no longer uses the values set on this instance
            ' before it.
            Dim Soil As New MODsoils.Soil(False)

            ' The name joins both codes, so "LC" with the secondary "brown clay" gives "LC_brown
            ' clay", and an empty secondary gives plain "LC". Most branches search this name,
            ' which is how descriptive words in the secondary text steer the parameters.
            Soil.Name = mainCode & If(String.IsNullOrEmpty(secondaryCode), "", "_" & secondaryCode)

            ' These starting values are shared by every code. Branches overwrite some of them, m
            ' in particular, and the steps after the Select fill m again only where a branch left
            ' it at zero.
            Soil.Pref = 100
            Soil.rEur = 3
            Soil.v = 0.3
            Soil.PYmodel = 1
            Soil.m = 0.5
            Soil.nHammer = 70.0
            Soil.OCR = 1.0

            ' Only the part before the first underscore drives the main Select, so "LMBE_WRB"
            ' becomes "LMBE". Branches that need the suffix test the full mainCode instead.
            ' "LMBE_G" keeps its full code so it reaches its own case.
            Dim Code As String = mainCode
            ' A code without an underscore passes through unchanged. "HEHI_NTL" becomes "HEHI" and
            ' is told apart later by testing mainCode. A code that begins with an underscore is
            ' cut to an empty string and lands in Case Else.
            If Code.Contains("_") AndAlso mainCode <> "LMBE_G" Then
                Code = Code.Substring(0, Code.IndexOf("_"))
            End If

            ' This lowercase copy of the combined name is used by most word tests. The few tests
            ' that read Soil.Name directly with capitalised words such as "CLAY", "SAND" or
            ' "SOLIFLUCTED" are case-sensitive, so they match only text written in capitals.
            Dim Name = Soil.Name.ToLower

            ' Stresses are set only for a layer whose known top lies below zero depth. A layer
            ' with no top, or one that starts at the surface, keeps whatever SVeff and SVtot the
            ' constructor gave.
            If geo IsNot Nothing AndAlso geo.TopDepth.HasValue Then
                If geo.TopDepth > 0 Then

                    ' Conservative default bottom depth
                    Dim BottomDepth As Double = (geo.TopDepth + 5).Value

                    ' Without a base depth the layer is taken to reach 5 below its top, so a top
                    ' of 2 gives a bottom of 7.
                    If geo.BaseDepth.HasValue Then BottomDepth = geo.BaseDepth.Value

                    ' This holds the sum of bottom and top, and the next line halves it to get the
                    ' layer's mid-depth. For example, top 2 and base 6 give 8, so z = 4.
                    Dim halfDepth As Double = (BottomDepth + geo.TopDepth).Value

                    Dim z As Double = 0.5 * halfDepth
                    Dim grossBulkUnitWeight As Double = 19.0 * z
                    ' Total stress uses a fixed 19 per unit depth, and water pressure uses 10
                    ' applied only to the part of z below the water table. With z = 4 and gwtDepth
                    ' 1, total stress is 76 and effective stress is 76 - 10 x 3 = 46. With
                    ' gwtDepth 5 nothing is subtracted and both values are 76.
                    Dim submergedUnitWeight As Double = grossBulkUnitWeight - 10.0 * Math.Max(0.0, z - gwtDepth)

                    Soil.SVeff = submergedUnitWeight
                    Soil.SVtot = grossBulkUnitWeight

                End If
            End If


            ' KNOWN SOIL TYPE
            Soil.KnownSoilType = GetGeologyKnownSoil(Code)

            ' SOIL PROPERTIES

            Select Case Code
                ' The Select tests the truncated Code. The KnownSoilType looked up just before it
                ' is only a starting value, and several branches overwrite it.
                Case "TOP"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 28
                    Soil.c = 0
                    Soil.gt = 16
                    Soil.E = 10000
                ' Secondary text that mentions "clay" or "cohesive" raises c to 5. However, if the
                ' combined name holds both "soft" and "clay", the next block turns the layer into
                ' a soft clay (SoilType 1, Su 20, FR 20, m 6) and resets c to 0, so that raise is
                ' lost.
                Case "MGR"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 30
                    Soil.c = 1
                    Soil.gt = 18
                    Soil.E = 20000
                    Soil.m = 0.5
                    If secondaryCode.ToLower.Contains("clay") Or secondaryCode.ToLower.Contains("cohesive") Then
                        Soil.c = 5
                    End If
                    If Name.Contains("soft") And Name.Contains("clay") Then
                        Soil.Su = 20
                        Soil.FR = 20
                        Soil.SoilType = 1
                        Soil.c = 0
                        Soil.gt = 16
                        Soil.E = 10000
                        Soil.m = 6
                    End If
                ' The fixed HEAD values come first and AdjustSoilForSecondaryCode runs last, so
                ' whatever the call changes takes precedence over them.
                Case "HEAD"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 32
                    Soil.c = 1
                    Soil.gt = 18
                    Soil.E = 15000
                    Soil.m = 0.6 'varies with density
                    Soil.kReese = 15000
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 32, 25, 24, 40, 50, 40, 40000, 25000, 60000)

                ' These three codes share one parameter set, which the adjustment call then
                ' refines.
                Case "TRD", "ITDU", "SUPD"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 32
                    Soil.c = 0
                    Soil.gt = 19
                    Soil.E = 30000
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 32, 26, 22, 40, 40, 35, 30000, 20000, 60000)
                    ' Unlike the ALV branch, this test reads the Soil object's string form rather
                    ' than the lowercase Name, so its outcome depends on what that string
                    ' contains.
                    If Soil.ToString.Contains("loam") Then
                        Soil.FR = 28
                        Soil.gt = 16
                    End If
                Case "ALV"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 32
                    Soil.c = 0
                    Soil.gt = 19
                    Soil.E = 30000
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 32, 26, 22, 40, 40, 25, 30000, 20000, 50000)
                    If Name.Contains("loam") Then
                        Soil.FR = 28
                        Soil.gt = 16
                    End If
                    ' The SoilType tests after the adjustment call react to the type the call
                    ' leaves. For type 3, a "fine" secondary lowers FR by 2 and E by 10000 from
                    ' the values the call set. "loose" is checked only when "fine" is absent; it
                    ' lowers FR by 2 and E by 15000 and sets gt to 17 instead of 18.
                    If Soil.SoilType = 3 Then
                        Soil.gt = 18
                        If secondaryCode.ToLower.Contains("fine") Then
                            Soil.FR += -2
                            Soil.E += -10000
                        ElseIf secondaryCode.ToLower.Contains("loose") Then
                            Soil.FR += -2
                            Soil.gt = 17
                            Soil.E += -15000
                        End If
                    ElseIf Soil.SoilType = 0 Then
                    End If

                Case "RTD"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 32
                    Soil.c = 0
                    Soil.gt = 19
                    Soil.E = 30000
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 30, 26, 22, 38, 40, 35, 30000, 20000, 45000)
                    Dim low As String = secondaryCode.ToLower
                    ' Any one of the three phrases switches the layer to a gravel set (SoilType 3,
                    ' Model 2, FR 39, E 60000), whatever type the adjustment call chose. "very
                    ' dense" is tested before "dense" because it contains "dense". Both add 3 to
                    ' FR, giving 42, and 2 to gt, and they differ only in E (80000 against 70000).
                    If low.Contains("sand and gravel") Or low.Contains("gravel and sand") Or low.Contains("very dense brown fine to coarse gravel with medium to coarse sand") Then
                        Soil.FR = 39
                        Soil.eRF = 6
                        Soil.rF = 0.4
                        Soil.SoilType = 3
                        Soil.Model = 2
                        Soil.E = 60000
                        Soil.PYmodel = 1
                        If low.Contains("very dense") Then
                            Soil.FR += 3
                            Soil.gt += 2
                            Soil.E = 80000
                        ElseIf low.Contains("dense") Then
                            Soil.FR += 3
                            Soil.gt += 2
                            Soil.E = 70000
                        End If
                    End If
                Case "BOC"
                    Soil.SoilType = 1
                    Soil.Model = 1
                    Soil.FR = 32
                    Soil.c = 5
                    Soil.Su = 50
                    Soil.gt = 21
                    Soil.E = 25000
                    Soil.m = 0.8
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 30, 26, 22, 38, 40, 35, 30000, 20000, 45000)
                    'adjust for SoilType if needed
                    If Soil.SoilType = 1 Then
                        If Soil.Su = 150 Then Soil.Su = 120
                        If Name.Contains("firm to very stiff") Then
                            Soil.Su = 140
                            Soil.E = 30000
                        End If
                    End If
                ' The two till codes share a granular set with a fairly high cohesion of 15, which
                ' the adjustment call can replace.
                Case "LTILL", "TILL"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 35
                    Soil.c = 15
                    Soil.gt = 21
                    Soil.E = 40000
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 38, 28, 24, 40, 120, 80, 45000, 30000, 60000)


                ' FR, Su and c are each assigned twice, and the later values (FR 25, Su 100, c 20)
                ' are the ones in force before the name tests. "intact" and "weathered" are
                ' separate tests. A name containing both ends with the weathered c, FR, E and
                ' Model, while Su keeps the 183 from the intact block.
                Case "GLT"
                    Soil.SoilType = 4
                    Soil.Model = 0
                    Soil.FR = 25
                    Soil.Su = 50
                    Soil.gt = 19.5
                    Soil.gd = 16
                    Soil.E = 250000
                    Soil.MC = 28
                    Soil.PIindex = 45
                    Soil.e0 = 0.8
                    Soil.Cc = 0.15
                    Soil.OCR = 1.6
                    Soil.c = 20
                    Soil.FR = 25
                    Soil.Su = 100
                    If Name.Contains("intact") Then
                        Soil.c = 75
                        Soil.FR = 19.4
                        Soil.Su = 183
                    End If
                    If Name.Contains("weathered") Then
                        Soil.c = 10
                        Soil.FR = 23.5
                        Soil.Model = 1
                        Soil.E = 50000
                        Soil.m = 0.8
                    End If
                    ' FRpeak copies the final FR. The layer stays SoilType 4, so the clay-only
                    ' peak derivation after the Select leaves this value alone.
                    Soil.FRpeak = Soil.FR
                ' KnownSoilType 22 is set directly and replaces the value from the lookup.
                Case "WHCK"
                    Soil.KnownSoilType = 22
                    Soil.SoilType = 4
                    Soil.Model = 2
                    Soil.FR = 40
                    Soil.c = 300
                    Soil.gt = 20
                    Soil.E = 60000
                    Soil.m = 0.9
                    Soil.RatioErock_Side = 0.1
                    Soil.rF = 0.25
                    Soil.eRF = 3
                    ' "slightly weathered" and "moderately weathered" are tested before plain
                    ' "weathered" because each contains it. All three lower c, E and m and raise
                    ' rF to 0.8 and eRF to 6. FR stays at 40 in each case.
                    If Name.Contains("slightly weathered") Then
                        Soil.c = 100
                        Soil.FR = 40
                        Soil.E = 50000
                        Soil.rF = 0.8
                        Soil.eRF = 6
                        Soil.m = 0.7
                    ElseIf Name.Contains("moderately weathered") Then
                        Soil.c = 70
                        Soil.FR = 40
                        Soil.E = 40000
                        Soil.rF = 0.8
                        Soil.eRF = 6
                        Soil.m = 0.66
                    ElseIf Name.Contains("weathered") Then
                        Soil.c = 50
                        Soil.FR = 40
                        Soil.E = 30000
                        Soil.rF = 0.8
                        Soil.eRF = 6
                        Soil.m = 0.5
                    End If
                    ' Name is already lowercase, so upper-casing it lets the test use the
                    ' capitalised word. A soliflucted layer drops to c 10, FR 23, E 20000 and
                    ' Model 1, whichever weathering branch ran.
                    If Name.ToUpper.Contains("SOLIFLUCTED") Then
                        Soil.c = 10
                        Soil.FR = 23
                        Soil.E = 20000
                        Soil.Model = 1
                    End If
                ' Granular set with KnownSoilType fixed at 23, set after the base values. There is
                ' no adjustment call, so the secondary text affects this code only through the
                ' underscore codes after the Select.
                Case "CRAG"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 36
                    Soil.c = 5
                    Soil.gt = 19
                    Soil.E = 35000
                    Soil.KnownSoilType = 23
                ' The layer is SoilType 5, so if RockQu is still zero after the Select it is later
                ' set to 2 x c = 90.
                Case "HOM"
                    Soil.SoilType = 5
                    Soil.Model = 0
                    Soil.FR = 26
                    Soil.gt = 20
                    Soil.E = 120000
                    Soil.FR = 26
                    Soil.c = 45
                    Soil.m = 0.8
                ' MMG and BAN share this weathered-rock base. The lithology tests that follow
                ' (mudstone, then siltstone, then gypsum, chained with ElseIf) replace it with an
                ' intact-rock set and fix RockExactType, which the strength and weathering tests
                ' below use to pick their values.
                Case "MMG", "BAN"
                    Soil.SoilType = 4
                    Soil.Model = 2
                    Soil.FR = 40
                    Soil.gt = 20
                    Soil.E = 30000
                    Soil.c = 200
                    Soil.m = 0.5
                    Soil.eRF = 6
                    Soil.rF = 0.7

                    If Soil.Name.Contains("Highly to moderately weathered, in parts completely weathered silty MUDSTONE, weak and moderately weathered weak  (K.M. zones III/ II in parts zone IVa)") Then
                        Soil.c = Soil.c
                    End If

                    If Soil.Name = "MMG_W_Zone R4" Then
                        Soil.Name = Soil.Name
                    End If

                    ' Mudstone gets c 2500, E 500000, RockQu 3000 and bonds of 500. "mercia" in
                    ' the name then lowers RockQu to 2000, all bonds to 300 and c to 500, while E
                    ' and RockExactType 3 stay.
                    If Name.Contains("mudstone") Then
                        Soil.c = 2500
                        Soil.gt = 22
                        Soil.E = 500000
                        Soil.m = 0.8
                        Soil.SoilType = 5
                        Soil.FR = 25
                        Soil.RockQu = 3000
                        Soil.Bond = 500
                        Soil.BondNails = 500
                        Soil.BondConcreteWalls = 500
                        Soil.RockExactType = 3
                        Soil.RQD = 75
                        Soil.KnownSoilType = 25
                        If Name.Contains("mercia") Then
                            Soil.RockQu = 2000
                            Soil.Bond = 300
                            Soil.BondNails = 300
                            Soil.BondConcreteWalls = 300
                            Soil.c = 500
                        End If

                    ElseIf Name.Contains("siltstone") Then
                        Soil.c = 2500
                        Soil.gt = 22
                        Soil.E = 500000
                        Soil.m = 0.8
                        Soil.FR = 35
                        Soil.SoilType = 5
                        Soil.RockQu = 3000
                        Soil.Bond = 500
                        Soil.BondNails = 500
                        Soil.Bond = 500
                        Soil.BondConcreteWalls = 500
                        Soil.RockExactType = 4
                        Soil.RQD = 75
                        Soil.KnownSoilType = 27


                        If Soil.Name.StartsWith("MMG_W_Zone") Then
                            Soil.Name = Soil.Name
                        End If

                        ' The uppercase test matches only "CLAY" written in capitals in the
                        ' original name. Otherwise the lowercase name must contain "clay" before
                        ' its first "siltstone", as in "clay with siltstone"; "siltstone with
                        ' clay" keeps the rock values. Both paths give the same clay set with Bond
                        ' 80.
                        If Soil.Name.Contains("CLAY") Then
                            Soil.SoilType = 1
                            Soil.Su = 80
                            Soil.m = 0.8
                            Soil.c = 20
                            Soil.FR = 20
                            Soil.E = 50000
                            Soil.m = 0.8
                            Soil.Bond = 80
                        ElseIf Name.Contains("clay") Then
                            Dim clayIndex As Integer = Name.IndexOf("clay")
                            Dim siltIndex As Integer = Name.IndexOf("siltstone")
                            If clayIndex < siltIndex Then
                                Soil.SoilType = 1
                                Soil.Su = 80
                                Soil.m = 0.8
                                Soil.c = 20
                                Soil.FR = 20
                                Soil.E = 50000
                                Soil.m = 0.8
                                Soil.Bond = 80
                            End If

                        End If
                    ElseIf Name.Contains("gypsum") Then
                        Soil.KnownSoilType = 28
                        Soil.c = 1000
                        Soil.gt = 23
                        Soil.FR = 25
                        Soil.c = 2500
                        Soil.RockQu = 3000
                        Soil.Bond = 600
                        Soil.BondNails = 600
                        Soil.E = 600000
                        Soil.BondConcreteWalls = 600
                        Soil.RockExactType = 36
                        Soil.RQD = 75
                    End If
                    ' Strength words go from most to least specific: "very weak" before "weak",
                    ' because "weak" appears inside it, and "very hard" before "hard". Once a
                    ' weakness word matches, none of the weathering-only tests further down this
                    ' chain run. A name matching none of the listed words keeps the lithology
                    ' values unchanged.
                    If Name.Contains("very weak") Then
                        Soil.c *= 0.1
                        Soil.FR *= 0.7
                        Soil.E *= 0.1
                        Soil.RockQu *= 0.1
                        Soil.RQD = 20
                        ' The inner Select acts only on the RockExactType values 3, 4 and 36 that
                        ' the lithology branches above assign.
                        Select Case Soil.RockExactType
                            Case 3
                                ' For mudstone, the very-weak factor takes c 2500 to 250, and this
                                ' extra quarter takes it to 62.5. Mercia mudstone starts from c
                                ' 500 and ends at 12.5. A "highly weathered" name then keeps
                                ' min(150, 62.5) = 62.5.
                                Soil.c *= 0.25
                                ' "highly weathered" is checked first and does not match "highly
                                ' to moderately weathered", which has "to" between the words.
                                ' "moderately weathered" comes last because the longer phrase
                                ' contains it.
                                If Name.Contains("completely weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = 50
                                    Soil.FR = 17.5
                                    Soil.E = 50000
                                    Soil.m = 0.8
                                    Soil.Bond = 80
                                ElseIf Name.Contains("highly weathered") Or Name.Contains("extremely weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = Math.Min(150, Soil.c)
                                    Soil.FR = Math.Min(20, Soil.FR)
                                    Soil.Bond = 100
                                    Soil.E = 50000
                                    Soil.m = 0.8
                                    Soil.Model = 1
                                ElseIf Name.Contains("highly to moderately weathered") Then
                                    Soil.c = 375
                                    Soil.FR = 25
                                    Soil.E = 80000
                                    Soil.m = 0.5
                                    Soil.Model = 1
                                    Soil.Bond = 120
                                ElseIf Name.Contains("moderately weathered") Then
                                    Soil.E = 50000
                                    Soil.SoilType = 4
                                    Soil.m = 0.5
                                End If
                                ' Brecciation tests run after the weathering chain, so they
                                ' override c, FR, Bond and SoilType for a brecciated layer.
                                ' "highly brecciated" comes first because it contains
                                ' "brecciated".
                                If Name.Contains("highly brecciated") Then
                                    Soil.c = 60
                                    Soil.FR = 25
                                    Soil.SoilType = 4
                                    Soil.Bond = 100


                                ElseIf Name.Contains("brecciated") Then
                                    Soil.SoilType = 4
                                    Soil.c = 80
                                    Soil.FR = 25
                                    Soil.Bond = 120
                                End If
                            ' "slightly to moderately weathered" must come before "moderately
                            ' weathered", since it contains it. Those two keep the gypsum as rock
                            ' (SoilType 5) with RockQu 3000 or 2000. The earlier phrases turn it
                            ' into weathered rock (SoilType 4).
                            Case 36
                                If Name.Contains("completely weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = 20
                                    Soil.FR = 20
                                    Soil.E = 50000
                                    Soil.m = 0.8
                                    Soil.Bond = 80
                                ElseIf Name.Contains("highly weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = Math.Min(120, Soil.c)
                                    Soil.FR = Math.Min(23, Soil.FR)
                                    Soil.E = 50000
                                    Soil.m = 0.8
                                    Soil.Model = 1
                                ElseIf Name.Contains("highly to moderately weathered") Then
                                    Soil.c = 375
                                    Soil.FR = 25
                                    Soil.E = 80000
                                    Soil.m = 0.5
                                    Soil.Model = 1
                                    Soil.Bond = 120
                                ElseIf Name.Contains("slightly to moderately weathered") Then
                                    Soil.E = 50000
                                    Soil.c = 600
                                    Soil.Bond = 400
                                    Soil.RockQu = 3000
                                    Soil.SoilType = 5
                                    Soil.m = 0.5
                                    Soil.RQD = 70
                                ElseIf Name.Contains("moderately weathered") Then
                                    Soil.E = 50000
                                    Soil.c = 400
                                    Soil.Bond = 300
                                    Soil.RockQu = 2000
                                    Soil.SoilType = 5
                                    Soil.m = 0.5
                                End If
                            ' Siltstone follows the mudstone pattern without the extra quarter on
                            ' c. For example, c 2500 x 0.1 = 250 and FR 35 x 0.7 = 24.5, so
                            ' "highly weathered" gives c min(150, 250) = 150 and FR min(20, 24.5)
                            ' = 20.
                            Case 4
                                If Name.Contains("completely weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = 50
                                    Soil.FR = 17.5
                                    Soil.E = 50000
                                    Soil.m = 0.8
                                    Soil.Bond = 80
                                ElseIf Name.Contains("highly weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = Math.Min(150, Soil.c)
                                    Soil.FR = Math.Min(20, Soil.FR)
                                    Soil.E = 50000
                                    Soil.m = 0.8
                                    Soil.Model = 1
                                ElseIf Name.Contains("highly to moderately weathered") Then
                                    Soil.c = 375
                                    Soil.FR = 25
                                    Soil.E = 80000
                                    Soil.m = 0.5
                                    Soil.Model = 1
                                    Soil.Bond = 120
                                ElseIf Name.Contains("moderately weathered") Then
                                    Soil.E = 50000
                                    Soil.SoilType = 4
                                    Soil.m = 0.5
                                End If
                                If Name.Contains("highly brecciated") Then
                                    Soil.c = 60
                                    Soil.FR = 25
                                    Soil.SoilType = 4
                                    Soil.Bond = 100
                                ElseIf Name.Contains("brecciated") Then
                                    Soil.SoilType = 4
                                    Soil.c = 80
                                    Soil.FR = 25
                                    Soil.Bond = 120
                                End If
                        End Select
                    ElseIf Name.Contains("weak") Then
                        Soil.c *= 0.2
                        Soil.FR *= 0.8
                        Soil.E *= 0.2
                        Soil.RockQu *= 0.2
                        Soil.RQD = 30
                        Select Case Soil.RockExactType
                            Case 3
                                ' KnownSoilType is set to 25 again here so that a weak mudstone
                                ' carries that type even after the reductions below.
                                Soil.KnownSoilType = 25
                                If Name.Contains("completely weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = 50
                                    Soil.FR = 17.5
                                    Soil.E = 50000
                                    Soil.m = 0.5
                                    Soil.Bond = 80
                                ElseIf Name.Contains("highly weathered") Or Name.Contains("extremely weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = Math.Min(180, Soil.c)
                                    Soil.FR = 25
                                    Soil.E = 50000
                                    Soil.Model = 1
                                    Soil.m = 0.5
                                    Soil.Bond = 100
                                ElseIf Name.Contains("highly to moderately weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = 375
                                    Soil.FR = 25
                                    Soil.E = 80000
                                    Soil.m = 0.5
                                    Soil.Model = 1
                                    Soil.Bond = 120
                                ElseIf Name.Contains("moderately weathered") Then
                                    Soil.E = 50000
                                    Soil.SoilType = 4
                                    Soil.m = 0.5
                                End If
                                ' The weak brecciated values differ from the very weak ones: FR
                                ' 22, c 65 or 110.
                                If Name.Contains("highly brecciated") Then
                                    Soil.c = 65
                                    Soil.SoilType = 4
                                    Soil.Bond = 100
                                    Soil.FR = 22
                                ElseIf Name.Contains("brecciated") Then
                                    Soil.SoilType = 4
                                    Soil.c = 110
                                    Soil.FR = 22
                                    Soil.Bond = 120
                                End If
                            Case 36
                                If Name.Contains("completely weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = 20
                                    Soil.FR = 20
                                    Soil.E = 50000
                                    Soil.m = 0.8
                                    Soil.Bond = 80
                                ElseIf Name.Contains("highly weathered") Then
                                    Soil.SoilType = 4
                                    Soil.c = Math.Min(120, Soil.c)
                                    Soil.FR = Math.Min(23, Soil.FR)
                                    Soil.E = 50000
                                    Soil.m = 0.8
                                    Soil.Model = 1
                                ElseIf Name.Contains("highly to moderately weathered") Then
                                    Soil.c = 375
                                    Soil.FR = 25
                                    Soil.E = 80000
                                    Soil.m = 0.5
                                    Soil.Model = 1
                                    Soil.Bond = 200
                                ElseIf Name.Contains("slightly to moderately weathered") Then
                                    Soil.E = 50000
                                    Soil.c = 600
                                    Soil.Bond = 400
                                    Soil.RockQu = 3000
                                    Soil.SoilType = 5
                                    Soil.m = 0.5
                                    Soil.RQD = 70
                                ElseIf Name.Contains("slightly weathered moderately weak") Then
                                    Soil.E = 45000
                                    Soil.c = 400
                                    Soil.Bond = 300
                                    Soil.RockQu = 600
                                    Soil.SoilType = 5
                                    Soil.m = 0.7
                                    Soil.Model = 1
                                    Soil.RQD = 50
                                ElseIf Name.Contains("moderately weathered") Then
                                    Soil.E = 50000
                                    Soil.c = 400
                                    Soil.Bond = 300
                                    Soil.RockQu = 2000
                                    Soil.SoilType = 5
                                    Soil.m = 0.5
                                    Soil.RQD = 50
                                End If

                        End Select

                    ElseIf Name.Contains("completely weathered") Then
                        Soil.RQD = 0
                        Select Case Soil.RockExactType
                            Case 3

                                Soil.SoilType = 4
                                Soil.c = 50
                                Soil.FR = 17.5
                                Soil.E = 50000
                                Soil.m = 0.5
                                Soil.Bond = 80
                            Case 36
                                Soil.SoilType = 4
                                Soil.c = 20
                                Soil.FR = 25
                                Soil.E = 50000
                                Soil.m = 0.5
                                Soil.Bond = 20

                        End Select
                    ElseIf Name.Contains("highly weathered") Then
                        Select Case Soil.RockExactType
                            Case 3
                                Soil.SoilType = 4
                                Soil.c = 250
                                Soil.FR = 22
                                Soil.m = 0.5
                                Soil.E = 60000
                                Soil.Bond = 330
                                Soil.RockQu = 700
                        End Select
                    ElseIf Name.Contains("highly to moderately weathered") Then
                        Select Case Soil.RockExactType
                            Case 3
                                Soil.SoilType = 4
                                Soil.c = 350
                                Soil.FR = 25
                                Soil.E = 80000
                                Soil.m = 0.5
                                Soil.Bond = 150
                        End Select
                    ElseIf Name.Contains("slightly to moderately weathered") Or Name.Contains("fragmented") Then
                        Soil.c *= 0.5
                        Soil.FR *= 0.9
                        Soil.E *= 0.5
                        Soil.RockQu *= 0.5
                        Soil.Bond *= 0.5
                        Soil.RQD = 50
                    ElseIf Name.Contains("slightly weathered") Then
                        Soil.c *= 0.7
                        Soil.FR *= 0.9
                        Soil.E *= 0.7
                        Soil.RockQu *= 0.7
                        Soil.Bond *= 0.7
                        Soil.RQD = 75
                    ElseIf Name.Contains("weathered") Then
                        Soil.c *= 0.1
                        Soil.FR *= 0.5
                        Soil.E *= 0.3
                        Soil.RockQu *= 0.3
                        Soil.RQD = 20
                    ElseIf Name.Contains("very hard") Then
                        Soil.c *= 0.9
                        Soil.FR *= 1.0
                        Soil.E *= 0.9
                        Soil.RockQu = Soil.RockQu * 0.9
                        Soil.RQD = 90
                    ElseIf Name.Contains("hard") Then
                        Soil.c *= 0.8
                        Soil.FR *= 0.9
                        Soil.E *= 0.8
                        Soil.RockQu = Soil.RockQu * 0.8
                        Soil.RQD = 80
                    End If

                ' SOFT SOILS
                Case "BA"
                    ' FR is assigned twice and 28 is kept. PYmodel 6 and Su 40 give a soft clay;
                    ' there is no adjustment call.
                    Soil.SoilType = 1
                    Soil.Model = 1
                    Soil.FR = 20
                    Soil.Su = 40
                    Soil.gt = 18
                    Soil.E = 18000
                    Soil.FR = 28
                    Soil.c = 1
                    Soil.PYmodel = 6
                    Soil.m = 0.8
                ' e50 is set to 0.01 here, so the 0.02 default after the Select does not apply
                ' unless the call zeroes it. Weathering words in the name then replace c, Su and
                ' E. "slightly" and "moderately" come before plain "weathered" because both
                ' contain it.
                Case "KC"
                    Soil.SoilType = 1
                    Soil.Model = 1
                    Soil.FR = 30
                    Soil.Su = 200
                    Soil.gt = 19.5
                    Soil.E = 60000
                    Soil.c = 1
                    Soil.PYmodel = 4
                    Soil.e50 = 0.01
                    Soil.m = 0.8
                    Soil.e0 = 0.46
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 30, 28, 26, 40, 180, 60, 35000, 35000, 60000)
                    If Name.Contains("slightly weathered") Then
                        Soil.c = 5
                        Soil.Su = 100
                        Soil.E = 45000
                    ElseIf Name.Contains("moderately weathered") Then
                        Soil.c = 4
                        Soil.Su = 80
                        Soil.E = 35000
                    ElseIf Name.Contains("weathered") Then
                        Soil.c = 3
                        Soil.Su = 70
                        Soil.E = 20000
                    End If
                ' FRcv 33 is replaced by FR after the Select. FRpeak 27.5, being nonzero as set
                ' here, survives the clay peak derivation.
                Case "OXC"
                    Soil.SoilType = 1

                    Soil.Model = 1
                    Soil.FR = 27.5
                    Soil.FRcv = 33
                    Soil.FRpeak = 27.5
                    Soil.Su = 250
                    Soil.gt = 19.9
                    Soil.E = 65000
                    Soil.c = 15
                    Soil.PYmodel = 4
                    Soil.e50 = 0.01
                    Soil.m = 0.8
                    Soil.e0 = 0.6
                    Soil.OCR = 2
                    Soil.LLlimit = 57
                    Soil.MC = 20
                    Soil.PLlimit = 27
                    Soil.PIindex = 30
                    Soil.OCR = 2

                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 30, 28, 26, 40, 220, 60, 35000, 40000, 60000)
                    If Name.Contains("slightly weathered") Then
                        Soil.c = 10
                        Soil.Su = 150
                        Soil.E = 30000
                    ElseIf Name.Contains("moderately weathered") Then
                        Soil.c = 7.5
                        Soil.Su = 80
                        Soil.E = 25000
                    ElseIf Name.Contains("weathered") Then
                        Soil.c = 5
                        Soil.Su = 100
                        Soil.E = 30000
                    End If

                    ' This block applies only while the adjustment left SoilType 1. "lower", "very
                    ' stiff" or "hard" anywhere in the name adds 200 to Su after the weathering
                    ' values. For example, "slightly weathered very stiff" gives 150 + 200 = 350.
                    If Soil.SoilType = 1 Then
                        If Name.Contains("lower") Or Name.Contains("very stiff") Or Name.Contains("hard") Then
                            Soil.Su += 200
                        End If
                    End If


                ' Same structure and weathering values as OXC, but with FR 30 and Su 220 and
                ' without the stiffness increase.
                Case "AMC"
                    Soil.SoilType = 1
                    Soil.Model = 1
                    Soil.FR = 30
                    Soil.Su = 220
                    Soil.gt = 19.5
                    Soil.E = 45000
                    Soil.c = 15
                    Soil.PYmodel = 4
                    Soil.e50 = 0.01
                    Soil.m = 0.8
                    Soil.e0 = 0.6
                    Soil.OCR = 2
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 30, 28, 26, 40, 220, 60, 35000, 40000, 60000)

                    If Name.Contains("slightly weathered") Then
                        Soil.c = 10
                        Soil.Su = 150
                        Soil.E = 30000
                    ElseIf Name.Contains("moderately weathered") Then
                        Soil.c = 7.5
                        Soil.Su = 80
                        Soil.E = 25000
                    ElseIf Name.Contains("weathered") Then
                        Soil.c = 5
                        Soil.Su = 100
                        Soil.E = 30000
                    End If

                ' FR is assigned twice and 20 is the value kept.
                Case "LC"
                    Soil.SoilType = 1
                    Soil.Model = 1
                    Soil.FR = 22
                    Soil.Su = 150
                    Soil.gt = 20
                    Soil.E = 45000
                    Soil.FR = 20
                    Soil.FRpeak = 20
                    Soil.FRcv = 22.5
                    Soil.c = 10
                    Soil.PYmodel = 3
                    Soil.e50 = 0.01
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 28, 30, 26, 40, 150, 60, 45000, 45000, 60000)


                    ' This block applies only while the layer is still clay after the adjustment
                    ' call. The "Weathered" test is case-sensitive and reads secondaryCode,
                    ' capping Su at 70. A "brown" name then sets Su 160, so a weathered brown
                    ' layer ends at 160. It also turns on the clay stress-slope options with
                    ' SuStart 50.
                    If Soil.SoilType = 1 Then
                        Soil.KnownSoilType = 8
                        If secondaryCode.Contains("Weathered") Then
                            Soil.Su = System.Math.Min(Soil.Su, 70)
                        End If

                        If Name.Contains("brown") Then

                            Soil.gt = 18.8
                            Soil.MC = 31
                            Soil.LLlimit = 91
                            Soil.PLlimit = 30
                            Soil.PIindex = 55
                            Soil.Su = 160
                            Soil.UseClaySVEslope = True
                            Soil.SuStart = 50
                            Soil.fClaySVEslope = 0.5
                            Soil.FRpeak = 20
                            Soil.c = 5
                        End If

                    End If


                ' Rock with no RockQu set, so it later defaults to 2 x 300 = 600.
                Case "UEXG"
                    Soil.SoilType = 5
                    Soil.Model = 0
                    Soil.FR = 42
                    Soil.c = 300
                    Soil.gt = 24
                    Soil.E = 250000
                Case "TAB"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 35
                    Soil.c = 2
                    Soil.gt = 21
                    Soil.E = 45000
                    Soil.m = 0.5
                    Soil.KnownSoilType = 19
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 35, 30, 28, 42, 250, 120, 45000, 45000, 60000)
                    ' If the adjustment produced rock, c is capped at 250 and E is fixed at
                    ' 250000.
                    If Soil.SoilType = 5 Then
                        Soil.c = Math.Min(Soil.c, 250)
                        Soil.Model = 0 'rock mass
                        Soil.E = 250000
                    End If
                    ' A capitalised "SAND" in the original name forces SoilType 0 even after a
                    ' rock result, so the sand refinements below then apply.
                    If Soil.Name.Contains("SAND") Then Soil.SoilType = 0
                    If Soil.SoilType = 0 Then
                        ' "very dense" on the secondary text wins first: FR 36, E 30000, and c 1
                        ' only if it is also "silty". Thanet sand without it gets FR 36 and E
                        ' 45000, raised to FR 38 and E 65000 when "dense" appears.
                        If secondaryCode.ToLower.Contains("very dense") Then
                            Soil.c = 0
                            Soil.FR = 36
                            Soil.E = 30000
                            Soil.m = 0.5
                            Soil.rEur = 4
                            Soil.OCR = 1.8
                            If secondaryCode.ToLower.Contains("silty") Then
                                Soil.c = 1
                            End If

                        ElseIf secondaryCode.ToLower.Contains("thanet sand") Then
                            Soil.FR = 36

                            Soil.E = 45000
                            Soil.m = 0.5
                            Soil.c = 0
                            Soil.rEur = 4
                            Soil.OCR = 1.8
                            If secondaryCode.ToLower.Contains("very dense") Then
                                Soil.FR = 42
                                Soil.E = 95000

                            ElseIf secondaryCode.ToLower.Contains("dense") Then
                                Soil.FR = 38
                                Soil.E = 65000
                            End If
                        End If
                        ' The colon keeps both assignments inside the single-line If, so a
                        ' cemented sand gets c 30 and FR 42 together, replacing the density
                        ' values.
                        If Soil.Name.Contains("cemented") Then Soil.c = 30 : Soil.FR = 42
                    End If

                Case "ULGS", "LGS", "EN"
                    Soil.SoilType = 5
                    Soil.Model = 0
                    Soil.FR = 38
                    Soil.c = 250
                    Soil.gt = 21
                    Soil.E = 500000
                    ' Sandstone and mudstone are separate Ifs, so a name mentioning both ends with
                    ' the mudstone values.
                    If Name.Contains("sandstone") Then
                        Soil.c = 1050
                        Soil.Bond = 250
                        Soil.RockQu = 2100
                        Soil.E = 580000
                        Soil.FR = 30
                    End If
                    If Name.Contains("mudstone") Then
                        Soil.c = 100
                        Soil.Bond = 250
                        Soil.RockQu = 500
                        Soil.E = 120000
                        Soil.FR = 26
                    End If
                    ' "very weak" is tested before "weak" because it contains it, and both set FR
                    ' to 28 outright rather than scaling it. A weak sandstone, for example, gets c
                    ' 1050 x 0.2 = 210, RockQu 630, Bond 50 and E 116000.
                    If Name.Contains("very weak") Then
                        Soil.c *= 0.1
                        Soil.Bond *= 0.1
                        Soil.FR = 28
                        Soil.E *= 0.1
                        Soil.RockQu *= 0.2
                    ElseIf Name.Contains("weak") Then
                        Soil.c *= 0.2
                        Soil.RockQu *= 0.3
                        Soil.FR = 28
                        Soil.Bond *= 0.2
                        Soil.E *= 0.2
                    ElseIf Name.Contains("slightly weathered") Then
                        Soil.c *= 0.7
                        Soil.FR *= 0.8
                        Soil.Bond *= 0.2
                        Soil.RockQu *= 0.7
                        Soil.E *= 0.7
                    ElseIf Name.Contains("weathered") Then
                        Soil.c *= 0.3
                        Soil.RockQu *= 0.3
                        Soil.FR *= 0.7
                        Soil.E *= 0.3
                        Soil.Bond *= 0.35
                    End If
                    ' Nail and wall bonds copy the final Bond, so they carry the same reductions.
                    Soil.BondConcreteWalls = Soil.Bond
                    Soil.BondNails = Soil.Bond
                Case "HEHI", "HEHI_FIS", "HEHI_CLF", "HEHI_NTL", "HEHI_OSB"
                    Soil.Model = 0
                    Soil.SoilType = 5
                    Soil.FR = 38
                    Soil.c = 300
                    Soil.gt = 21
                    Soil.E = 500000
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 35, 33, 28, 42, 400, 120, 45000, 45000, 60000)
                    ' Clay in secondaryCode or mainCode converts the layer to clay. Su is set to
                    ' 120 only if still zero, and E to 22000 only if still exactly the rock value
                    ' of 500000, so values from the adjustment call are kept. The _NTL and _OSB
                    ' tests come after, so they override this conversion.
                    If secondaryCode.ToLower.Contains("clay") Or mainCode.ToLower.Contains("clay") Then
                        Soil.SoilType = 1
                        Soil.Model = 1
                        If Soil.Su = 0 Then Soil.Su = 120
                        If Soil.E = 500000 Then Soil.E = 22000
                        Soil.Model = 1
                        Soil.m = 1
                        Soil.FR = 33
                        Soil.KnownSoilType = 49
                    End If
                    If mainCode = "HEHI_NTL" Then
                        Soil.SoilType = 5
                        Soil.Model = 0
                        Soil.c = 350
                        Soil.FR = 40
                        Soil.KnownSoilType = 52
                    End If
                    If mainCode = "HEHI_OSB" Then
                        Soil.SoilType = 1
                        Soil.Su = 100
                        Soil.E = 35000
                        Soil.Model = 1
                        Soil.m = 0.8
                        Soil.KnownSoilType = 53
                    End If


                Case "LMBE"
                    ' The variant is chosen from the full mainCode because Code is "LMBE" for all
                    ' of these variants.
                    Select Case mainCode
                        Case "LMBE_WRB"
                            Soil.SoilType = 1
                            Soil.Model = 1
                            Soil.c = 10
                            Soil.Su = 200
                            Soil.FR = 26
                            Soil.FRcv = 30
                            Soil.FRpeak = 26
                            Soil.gt = 21
                            Soil.E = 65000
                            Soil.m = 0.8
                            AdjustSoilForSecondaryCode(Soil, secondaryCode, 35, 30, 28, 42, 230, 170, 45000, 45000, 60000)
                            Soil.KnownSoilType = 29
                        Case "LMBE_UPR"
                            Soil.SoilType = 1
                            Soil.KnownSoilType = 30
                            Soil.Model = 1
                            Soil.c = 10
                            Soil.Su = 250
                            Soil.FR = 30
                            Soil.FRpeak = 30
                            Soil.gt = 21
                            Soil.E = 65000
                            Soil.m = 0.8
                            AdjustSoilForSecondaryCode(Soil, secondaryCode, 35, 30, 28, 42, 330, 280, 45000, 45000, 60000)
                        Case "LMBE_C"
                            Soil.SoilType = 1
                            Soil.KnownSoilType = 31
                            Soil.Model = 1
                            Soil.c = 20
                            Soil.Su = 300
                            Soil.FR = 24
                            Soil.FRpeak = 24
                            Soil.FRcv = 32
                            Soil.gt = 21
                            Soil.E = 65000
                            Soil.m = 0.8
                            AdjustSoilForSecondaryCode(Soil, secondaryCode, 35, 30, 28, 42, 250, 120, 45000, 45000, 60000)
                            ' Only while the call left the layer as clay, "very stiff" in the
                            ' secondary text raises Su from 300 to 400, lowers E to 55000 and sets
                            ' OCR 1.8.
                            If Soil.SoilType = 1 And secondaryCode.ToLower.Contains("very stiff") Then
                                Soil.Su = 400
                                Soil.E = 55000
                                Soil.m = 0.8
                                Soil.OCR = 1.8
                            End If
                        ' This handles plain "LMBE" and any other suffix. It starts as rock; a
                        ' capitalised "SAND" in secondaryCode switches it to a sand set before the
                        ' adjustment call. The type tests after the call then reshape the result:
                        ' type 3 gets gravel values (m ends at 0.9, the later assignment), and
                        ' types 0 and 1 get Model 1 and OCR 1.8.
                        Case Else
                            Soil.SoilType = 5
                            Soil.Model = 0
                            Soil.FR = 38
                            Soil.c = 250
                            Soil.gt = 21
                            Soil.E = 500000
                            If secondaryCode.Contains("SAND") Then
                                Soil.KnownSoilType = 32
                                Soil.SoilType = 0
                                Soil.Model = 1
                                Soil.FR = 38
                                Soil.c = 20
                                Soil.gt = 20
                                Soil.E = 55000
                                Soil.m = 0.5
                            End If
                            AdjustSoilForSecondaryCode(Soil, secondaryCode, 35, 30, 28, 42, 250, 120, 45000, 45000, 60000)
                            If Soil.SoilType = 3 Then
                                Soil.Model = 2
                                Soil.c = 1
                                Soil.FR = 40
                                Soil.m = 0.6
                                Soil.eRF = 6
                                Soil.E = 40000
                                Soil.m = 0.9
                                Soil.rF = 0.9
                            End If
                            If Soil.SoilType = 0 Then ' NOT annoying silt FR
                                Soil.c = 1
                                Soil.Model = 1
                                Soil.OCR = 1.8

                            End If

                            If Soil.SoilType = 1 Or Soil.SoilType = 0 Then
                                Soil.Model = 1
                                Soil.OCR = 1.8
                            End If

                            If Soil.SoilType = 1 AndAlso secondaryCode.ToLower.Contains("very stiff") Then
                                Soil.Su = 400
                                Soil.E = 55000
                                Soil.m = 0.8
                                Soil.OCR = 1.8
                            End If

                    End Select
                Case "LMBE_C"

                    Soil.SoilType = 1
                    Soil.Model = 1
                    Soil.c = 20
                    Soil.Su = 300
                    Soil.FR = 30
                    Soil.FRpeak = 30
                    Soil.gt = 21
                    Soil.E = 65000
                    Soil.m = 0.8
                    Soil.KnownSoilType = 31
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 35, 30, 28, 42, 250, 120, 45000, 45000, 60000)
                ' The truncation leaves this exact code whole, so it arrives here. It gets fixed
                ' gravel values with no adjustment call.
                Case "LMBE_G"
                    Soil.KnownSoilType = 32
                    Soil.SoilType = 3
                    Soil.Model = 1
                    Soil.FR = 42
                    Soil.c = 5
                    Soil.Su = 150
                    Soil.gt = 19.5
                    Soil.E = 65000
                    Soil.m = 0.8

                Case "COLV", "COD"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 30
                    Soil.c = 1
                    Soil.gt = 18
                    Soil.E = 15000
                    Soil.m = 0.5
                Case "COM"
                    Soil.SoilType = 0
                    Soil.Model = 1
                    Soil.FR = 28
                    Soil.c = 0
                    Soil.gt = 18
                    Soil.FR = 28
                    Soil.E = 20000
                    Soil.Model = 1
                    Soil.m = 0.5
                ' Gravel base that the adjustment call can replace, including its SoilType.
                Case "TPGR", "TFD"
                    'TFD (Flint Gravel)
                    'TPGR (Pebbly Gravel)
                    Soil.SoilType = 3
                    Soil.Model = 1
                    Soil.FR = 38
                    Soil.c = 0
                    Soil.gt = 20
                    Soil.E = 40000
                    Soil.m = 0.5
                    AdjustSoilForSecondaryCode(Soil, secondaryCode, 32, 26, 22, 40, 40, 35, 30000, 20000, 60000)
                Case "PUCM"
                    Soil.SoilType = 4
                    Soil.Model = 2
                    Soil.FR = 40
                    Soil.gt = 20
                    Soil.E = 30000
                    Soil.c = 200
                    Soil.m = 0.5
                    Soil.eRF = 6
                    Soil.rF = 0.7

                    If Name.Contains("mudstone") Then
                        Soil.KnownSoilType = 47
                        ' Mudstone becomes intact rock only when secondaryCode is longer than 12
                        ' characters. A shorter code keeps the weathered base set and only changes
                        ' KnownSoilType to 47.
                        If secondaryCode.Length > 12 Then 'IE mudstone MMG_MUDSTONE Zone III Mercia Mudstone
                            Soil.c = 2000
                            Soil.gt = 20
                            Soil.E = 400000
                            Soil.m = 0.8
                            Soil.SoilType = 5
                            Soil.FR = 25
                            Soil.RockQu = 3000
                            Soil.Bond = 500
                            Soil.BondNails = 500
                            Soil.BondConcreteWalls = 500
                            Soil.RockExactType = 3
                            Soil.RQD = 75
                            If Name.Contains("mercia") Then
                                Soil.RockQu = 2000
                                Soil.Bond = 300
                                Soil.BondNails = 300
                                Soil.BondConcreteWalls = 300
                                Soil.c = 500
                            End If
                        End If

                    End If
                    ' Siltstone is a separate If after mudstone, so a name with both words ends
                    ' with the siltstone c, E and RockExactType 4.
                    If Name.Contains("siltstone") Then
                        Soil.KnownSoilType = 48
                        Soil.c = 2500
                        Soil.gt = 22
                        Soil.E = 500000
                        Soil.m = 0.8
                        Soil.SoilType = 5
                        Soil.RockQu = 3000
                        Soil.Bond = 500
                        Soil.BondNails = 500
                        Soil.BondConcreteWalls = 500
                        Soil.RockExactType = 4
                    End If
                    ' FR is set outright (28 when weak, 40 when weathered) while c and E scale. A
                    ' weak siltstone, for example, ends with c 500 and E 100000.
                    If Name.Contains("very weak") Then
                        Soil.c *= 0.1
                        Soil.FR = 28
                        Soil.E *= 0.1
                    ElseIf Name.Contains("weak") Then
                        Soil.c *= 0.2
                        Soil.FR = 28
                        Soil.E *= 0.2
                    ElseIf Name.Contains("slightly weathered") Then
                        Soil.c *= 0.7
                        Soil.FR = 40
                        Soil.E *= 0.7
                    ElseIf Name.Contains("weathered") Then
                        Soil.c *= 0.3
                        Soil.FR = 40
                        Soil.E *= 0.3
                    End If


                Case "WWYM"
                    Soil.SoilType = 4
                    Soil.Model = 1 'no peak reduction
                    Soil.FR = 26
                    Soil.gt = 22
                    Soil.E = 110000
                    Soil.c = 625
                    Soil.m = 0.8
                    Soil.eRF = 3
                    Soil.rF = 0.9

                    'Weak Rocks - Weathered Mercia Mudstones
                    'Some Typical Properties

                    Dim l = secondaryCode.ToLower
                    ' These tests read secondaryCode, not Name. The order is very weak, weak,
                    ' completely weathered, slightly weathered. "very weak" gives c 100 and E
                    ' 110000 x 0.35 = 38500. "slightly weathered" gives c 468.75 and E 82500.
                    If l.Contains("very weak") Then
                        Soil.c = 100
                        Soil.E *= 0.35
                    ElseIf l.Contains("weak") Then
                        Soil.c = 150
                        Soil.E *= 0.5
                    ElseIf l.Contains("completely weathered") Then
                        Soil.c = 50
                        Soil.E *= 0.25
                    ElseIf l.Contains("slightly weathered") Then
                        Soil.c *= 0.75
                        Soil.E *= 0.75
                    End If

                ' For these words the type and values come from SoilClassifier reading
                ' geo.Description, not from tables in this method. Code must equal one of the
                ' words exactly, in capitals.
                Case "SAND", "GRAVEL", "SILT", "GLACIAL TILL", "FILL", "CLAY", "ROCK", "BEDROCK", "PEAT"
                    ' Classify and estimate soil parameters
                    Dim tempSoil As New MODsoils.Soil(False)
                    Dim soilClass = SoilClassifier.ClassifySoil(geo.Description)
                    ' N depends only on the layer's top depth, divided by ft_m and scaled by 0.09.
                    ' The nullable top depth is read through .Value, so this path needs a top
                    ' depth.
                    Dim N As Double = (geo.TopDepth / ft_m * 0.09).Value
                    SoilClassifier.EstimateSoilProperties(tempSoil, soilClass, tempSoil.N60, N)
                    tempSoil.Color = SoilColorAssignment.GetColorFromDescription(geo.Description, tempSoil.SoilType)

                    ' Scale to pressure
                    Dim UC As ModMain.UnitConversion = ModMain.DetermineUnitConvertor(1, 2)
                    ' The classified values are converted with the converter from
                    ' DetermineUnitConvertor(1, 2) before they are copied into the result.
                    MODsoils.ModifyUnits_Soil(tempSoil, UC, True)

                    ' The clone replaces Soil, so the defaults, stresses and KnownSoilType set on
                    ' the earlier object are not carried by this assignment. Description and Name
                    ' are set again so the name follows the same pattern as the other branches.
                    Soil = tempSoil.Clone(False, False)
                    Soil.Description = geo.Description
                    Soil.Name = mainCode & If(String.IsNullOrEmpty(secondaryCode), "", "_" & secondaryCode)

                ' Any unlisted code becomes a clay with Su 100.
                Case Else

                    Soil.SoilType = 1
                    Soil.Model = 1
                    Soil.FR = 30
                    Soil.c = 1
                    Soil.Su = 100
                    Soil.gt = 19
                    Soil.E = 25000
                    Soil.Pref = 100
                    Soil.m = 0.8
                    ' Name is already lowercase. The sleeve test runs second, so a name with both
                    ' words ends at Su 10.
                    If Name.ToLower.Contains("bitumen") Or Name.ToLower.Contains("bitumin") Then
                        Soil.Su = 40
                    End If
                    If Name.ToLower.Contains("sleeved") Or Name.ToLower.Contains("sleeve") Then
                        Soil.Su = 10
                    End If
            End Select

            ' SECONDARY CODE
            ' _W (varies?), _C cohesive? )
            If Not String.IsNullOrEmpty(secondaryCode) Then
                ' These match only when the whole secondaryCode equals one of the four strings, so
                ' descriptive secondary text never reaches them. With "_W", FR 32, c 5, E 30000
                ' and gt 19 become 29, 3, 15000 and 18.
                Select Case secondaryCode
                    Case "_W"
                        Soil.FR -= 3
                        Soil.c *= 0.6
                        Soil.E *= 0.5
                        Soil.gt -= 1
                    Case "_C"
                        Soil.FR = Math.Min(Soil.FR, 30)
                        Soil.c = Math.Min(Soil.c, 20)
                    Case "_G"
                        Soil.c = 0
                    Case "_P"
                        Soil.FR = 20
                        Soil.c = 0
                        Soil.gt = 15
                        Soil.E = 5000
                End Select
            End If

            ' OTHER CHECKS
            Soil.KoNC = 1.0 - Math.Sin(RAD(Soil.FR))

            ' KoNC on the line above uses the final FR after the underscore changes; FR 30, for
            ' example, gives 1 - 0.5 = 0.5.
            Soil.nOCR = 0.8

            ' gd copies gt for every code, replacing GLT's 16.
            Soil.gd = Soil.gt

            ' This replaces the FRcv values set in branches such as OXC (33) or LC (22.5). The
            ' clay peak angle below is derived from this copy.
            Soil.FRcv = Soil.FR

            'arbitrary high permeability'
            Soil.Krm = 0.00005

            ' Clay layers are marked undrained and get a peak angle only where no branch set
            ' FRpeak.
            If Soil.SoilType = 1 Then
                If Soil.FRpeak = 0 Then
                    ' Derived peak angle when none was set: atan of tan(FRcv) divided by
                    ' 1.5, converted to degrees and rounded to 0.1. For example, FRcv 30 gives
                    ' 0.5774/1.5 = 0.3849, atan 0.3674 rad, so 21.1.
                    Soil.FRpeak = Math.Round(DEG(Math.Atan(Math.Tan(RAD(Soil.FRcv)) / 1.5)), 1)
                End If
                ' IsDrained is always the opposite of IsUndrained, so a clay layer is never
                ' flagged as both.
                Soil.IsUndrained = True
                Soil.IsDrained = Not Soil.IsUndrained
                ' Branches that set e50 (KC, OXC, AMC, LC) keep 0.01; other clays get 0.02.
                If Soil.e50 = 0 Then Soil.e50 = 0.02
            End If


            ' Reese modulus by type: 10000 for type 0, 15000 for type 4, 25000 for type 3 and 8000
            ' for type 2. This replaces HEAD's 15000 when HEAD stays type 0. Types 1 and 5 keep
            ' any value a branch set.
            If Soil.SoilType = 0 Then
                Soil.kReese = 10000
                If Soil.m = 0 Then Soil.m = 0.5
            End If

            If Soil.SoilType = 4 Then
                Soil.kReese = 15000
                If Soil.m = 0 Then Soil.m = 0.5
            End If

            If Soil.SoilType = 3 Then
                Soil.kReese = 25000
                If Soil.m = 0 Then Soil.m = 0.5
            End If

            ' Type 2 also forces PYmodel 2 and defaults m to 0.7 rather than 0.5.
            If Soil.SoilType = 2 Then
                Soil.kReese = 8000
                Soil.PYmodel = 2
                If Soil.m = 0 Then Soil.m = 0.7
            End If
            ' Rock with no RockQu gets twice its cohesion; for example, UEXG's c 300 gives 600.
            ' PYmodel 5 replaces any value a branch set.
            If Soil.SoilType = 5 Then
                If Soil.RockQu = 0 Then Soil.RockQu = 2.0 * Soil.c
                Soil.PYmodel = 5
            End If

            'rocks'
            If mainCode = "MMG" Then Soil.Model = Math.Max(1, Soil.Model)

            ' Clay gets 1e-8 and every other type 1e-5. The vertical value is 30 percent of that,
            ' giving 3e-9 or 3e-6.
            Soil.Kx = If(Soil.SoilType = 1, 0.00000001, 0.00001)
            Soil.Kz = Soil.Kx * 0.3

            ' The colour comes from the full mainCode and replaces any colour the classifier
            ' branch assigned.
            Soil.Color = GetGeologyColor(mainCode)

            ' Try to apply location-specific parameters if available
            If d IsNot Nothing AndAlso d.Parameters IsNot Nothing AndAlso d.Parameters.Count > 0 Then
                ' First try location-specific match
                If Not String.IsNullOrEmpty(locationId) Then
                    ' Takes the first parameter in list order whose GeologyCode contains
                    ' locationId.
                    Dim locationParam = d.Parameters.FirstOrDefault(Function(p) p.GeologyCode.Contains(locationId))

                    If locationParam IsNot Nothing Then
                        ' Use location-specific parameter
                        ApplyParametersToSoil(Soil, locationParam, d.GeologyLayers, d)
                    End If
                End If

                ' Then try a general parameter for mainCode
                If Not String.IsNullOrEmpty(mainCode) Then
                    ' Find a generic parameter by code
                    Dim genericParam = d.Parameters.FirstOrDefault(Function(p) (p.GeologyCode.StartsWith(mainCode) OrElse p.GeologyCode = mainCode) AndAlso
                                                                  (p.Remarks Is Nothing OrElse p.Remarks.Contains("General")))

                    ' The generic parameter is applied after the location one, so on fields both
                    ' set, the generic values are the ones kept. StartsWith lets "LMBE" match
                    ' entries such as "LMBE_WRB", and a Remarks value must be absent or contain
                    ' "General".
                    If genericParam IsNot Nothing Then
                        ' Apply general parameter
                        ApplyParametersToSoil(Soil, genericParam, d.GeologyLayers, d)
                    End If
                End If
            End If


            ' The returned Soil is the object left after the Select; in the generic-name branch
            ' that is the clone.
            Return Soil
        End Function

    End Class

End Module
