' Builds a two-column table of the partial safety factors of one soil code case, with one factor
' per row: the label goes in column 0 and the value text in column 1. It makes two passes over the
' same set of flags. The first pass counts the rows the enabled options will need and resizes the
' caller's array with ReDim. The second pass fills rows in a fixed order using a running index.
' Labels are Italian when LangNumber is 1 and English otherwise, while the marine load and soil
' reinforcement rows use the same labels in both languages. Every optional row written in the
' second pass must be matched by an increment in the first pass, or the final index will not fit
' the array.
Imports GMap.NET
Imports netDxf.Entities
Imports System.Drawing.Imaging
Imports System.Security.Cryptography

Partial Module MOD_SoilCodes
    '' SOIL CODES



    Public Sub GenerateSoilCodeCaseTableVertical(ByRef s As String(,), ByRef SC As SoilCodeCase, ByVal IncludeHeaderB As Boolean,
                                                 ByVal CodeNameS As String,
                                                 ByRef IncludeNailsB As Boolean, ByRef ShowNailSkinB As Boolean, ByRef ShowNailSkinTestB As Boolean, ByRef IncludeGravB As Boolean,
                                                 ByRef ForceKaFactorBelowExc As Boolean, ByVal IncludeSoilReinf As Boolean, ByVal IncludeMSE As Boolean,
                                                 Optional ByVal MyConsequenceFactor As ConsequenceFactor = Nothing)

        ' c becomes the upper bound of the row dimension, built up by counting. n is the index of
        ' the last row written.
        Dim c As Integer
        Dim n As Integer

        ' Starts at -1 because every row is written by first incrementing n, so the first row
        ' lands at index 0.
        n = -1
        ' The starting bound comes from the constant CANADIAN_CASE_3. It has to cover the
        ' seventeen rows that either language branch writes unconditionally. Each increment below
        ' pairs with one or more optional rows written later.
        c = CANADIAN_CASE_3
        ' Counts the tiebacks row, which is written only when a user geotechnical FS is not
        ' allowed.
        If SC.AllowFSgeoUSER = False Then c = c + 1
        ' Counts the consequence factor row.
        If Not MyConsequenceFactor Is Nothing Then c = c + 1

        ' Nails add four fixed rows (pressuremeter PL, then friction, cohesion and Su of the nail
        ' mass), plus one row for each skin row that is shown. For example, skin shown and tests
        ' hidden gives +5. The skin flags count only inside this branch, matching the fill.
        If IncludeNailsB Then
            c = c + 4
            If ShowNailSkinB Then
                c = c + 1
            End If
            If ShowNailSkinTestB Then
                c = c + 1
            End If
        End If
        ' Counts the marine load rows. The block that writes them writes ten rows, so the constant
        ' AASHTO_2010_ServiceIII used here must agree with that for the array to fit.
        If SC.HasExtendedBS_6349_definitions Then
            c = c + AASHTO_2010_ServiceIII
        End If
        ' Custom gravity wall factors write four rows (wall and soil, for both sliding and
        ' bearing). Otherwise two rows are written: a single bearing FS and a single sliding FS.
        If IncludeGravB Then
            If SC.UseCustomGravityWallFactors Then
                c = c + 4
            Else
                c = c + 2
            End If
        End If
        ' This condition must stay identical to the ones guarding the accidental loads row in both
        ' language branches. And evaluates both operands, which makes no difference for plain
        ' Booleans.
        If SC.HasAccidentalEC7 = True And SC.HasExtendedBS_6349_definitions = False Then c = c + 1
        ' Must stay identical to the condition guarding the "Ka Below exc." row further down.
        If SC.UseCustomFS_DriveActive = True AndAlso (SC.UseActiveFactorBelowExcavation = True Or ForceKaFactorBelowExc = True) Then c = c + 1
        ' Two flood rows are written: coastal and noncoastal.
        If SC.HasFloodFactor = True Then c = c + 2
        If IncludeMSE = True Then c = c + 1
        If SC.HasOverstress = True Then c = c + 1
        ' Soil reinforcement adds six static and EQ rows for steel strips, steel grids and
        ' geosynthetics, plus two GEO rows. None of these count unless IncludeSoilReinf is set.
        If IncludeSoilReinf = True Then
            If SC.UseSoilReinf_FS = True Then
                c = c + 6
            End If
            If SC.UseSoilReinf_FS_GEO = True Then
                c = c + 2
            End If
        End If
        ' Any positive value adds the single risk-based row.
        If SC.RiskBasedMethodForPileCapacity > 0 Then c = c + 1
        ' Because s is ByRef and ReDim has no Preserve, the caller's array is replaced and its
        ' earlier contents are lost. A first dimension of 1 gives two columns. The header reserves
        ' three extra rows: with a header the bound becomes c+3, and the header fills indexes 0 to
        ' 2, so the first factor row lands at index 3.
        If IncludeHeaderB = False Then
            ReDim s(1, c)
        Else
            ReDim s(1, c + 3)
            ' LangNumber = 1 selects the Italian header text. Any other value selects English.
            If LangNumber = 1 Then
                n = n + 1
                s(0, n) = "Codice"
                s(1, n) = CodeNameS
                n = n + 1
                s(0, n) = "Caso"
                s(1, n) = SC.Name
                n = n + 1
                s(0, n) = "Parametro"
                s(1, n) = "FS"
            Else
                n = n + 1
                s(0, n) = "Code"
                s(1, n) = CodeNameS
                n = n + 1
                s(0, n) = "Case"
                s(1, n) = SC.Name
                n = n + 1
                s(0, n) = "Parameter"
                s(1, n) = "Safety Factor"
            End If
        End If

        ' The value combines the consequence factor's name with its phi factor rounded to three
        ' decimals. For example, a PhiFactor of 0.91234 shows as 0.912.
        If Not MyConsequenceFactor Is Nothing Then
            n = n + 1
            s(0, n) = "Consequence Factor"
            s(1, n) = MyConsequenceFactor.Name & " " & GREEK_PHI & "=" & Math.Round(MyConsequenceFactor.PhiFactor, 3)
        End If

        If SC.RiskBasedMethodForPileCapacity > 0 Then
            n = n + 1
            s(0, n) = GREEK_PHI & " piles"
            s(1, n) = "Risk based"
        End If
        ' Overstress is held as a fraction and shown as a percentage with one decimal. For
        ' example, 0.12345 becomes "12.3 %".
        If SC.HasOverstress = True Then
            n = n + 1
            s(0, n) = "Overstress"
            s(1, n) = Math.Round(SC.Overstress * 100, 1) & " %"
        End If
        ' The value is the custom active earth factor, converted to text without rounding.
        If SC.UseCustomFS_DriveActive = True AndAlso (SC.UseActiveFactorBelowExcavation = True Or ForceKaFactorBelowExc = True) Then
            n = n + 1
            s(0, n) = "Ka Below exc."
            s(1, n) = SC.FS_DriveActive
        End If
        ' The row order differs slightly between the two languages. Italian puts the accidental
        ' loads row after permanent loads, and English puts it before. The count does not depend
        ' on order.
        If LangNumber = 1 Then
            n = n + 1
            s(0, n) = "Moltiplicatore sismico"
            ' Numeric factors assigned to String cells are converted implicitly, without rounding,
            ' using the current culture's number formatting.
            s(1, n) = SC.F_EQ
            n = n + 1
            s(0, n) = "Carichi variabili"
            s(1, n) = SC.F_LV
            n = n + 1
            s(0, n) = "Carichi permanenti"
            s(1, n) = SC.F_LP
            If SC.HasAccidentalEC7 = True And SC.HasExtendedBS_6349_definitions = False Then
                n = n + 1
                s(0, n) = "Carichi accidenti"
                ' Shows the unfavourable (ValMax) and favourable (ValMin) accidental factors, each
                ' rounded to three decimals.
                s(1, n) = "Unf: " & Math.Round(SC.FS_AccidentalEC7.ValMax, 3) & ", Fav: " & Math.Round(SC.FS_AccidentalEC7.ValMin, 3)
            End If
            n = n + 1
            s(0, n) = "Tiranti temporanei"
            s(1, n) = SC.F_ANCH_T
            n = n + 1
            s(0, n) = "Tiranti permanenti"
            s(1, n) = SC.F_ANCH_P
            n = n + 1
            s(0, n) = "tan(angolo d'attrito)"
            s(1, n) = SC.F_Fr
            n = n + 1
            s(0, n) = "Coesione c'"
            s(1, n) = SC.F_C
            n = n + 1
            s(0, n) = "Non drenata Su"
            s(1, n) = SC.F_Su
            n = n + 1
            s(0, n) = "Terreno sfavorevole"
            s(1, n) = SC.F_DriveEarth
            ' Custom active and at-rest factors are appended only when they differ from
            ' F_DriveEarth. For example, F_DriveEarth 1.3, FS_DriveActive 1 and FS_DriveAtRest 1.3
            ' give "1.3, F_kA= 1". The " (STR)" tag is appended after these.
            If SC.UseCustomFS_DriveActive = True AndAlso SC.FS_DriveActive <> SC.F_DriveEarth Then
                s(1, n) &= ", F_kA= " & SC.FS_DriveActive
            End If
            If SC.UseCustomFS_DriveActive = True AndAlso SC.FS_DriveAtRest <> SC.F_DriveEarth Then
                s(1, n) &= ", F_Ko= " & SC.FS_DriveAtRest
            End If
            If SC.UseGlobalMultiplierInParatie = True Then s(1, n) = s(1, n) & " (STR)"
            n = n + 1
            s(0, n) = "Terreno favorevole"
            s(1, n) = SC.F_RES
            ' The " (GEO)" tag on the favourable earth row needs both UseGlobalMultiplierInParatie
            ' and DivideRatEnd.
            If SC.UseGlobalMultiplierInParatie = True And SC.DivideRatEnd = True Then s(1, n) = s(1, n) & " (GEO)"
            n = n + 1
            s(0, n) = "Acqua sfavorevole"
            s(1, n) = SC.F_WaterDR
            n = n + 1
            s(0, n) = "Acqua favorevole"
            s(1, n) = SC.F_WaterRES
            ' The flood factors are formatted by ReportAashtoLFstring, the same helper used for
            ' the marine rows.
            If SC.HasFloodFactor = True Then
                n = n + 1
                s(0, n) = "Flood coastal γ.FaC"
                s(1, n) = ReportAashtoLFstring(SC.FS_FLOOD_COASTAL)
                n = n + 1
                s(0, n) = "Flood noncoastal γ.FaNC"
                s(1, n) = ReportAashtoLFstring(SC.FS_FLOOD_NONCOASTAL)
            End If
            n = n + 1
            s(0, n) = "HYD sfavorevole"
            s(1, n) = SC.F_HYDgDST
            n = n + 1
            s(0, n) = "HYD favorevole"
            s(1, n) = SC.F_HYDgSTAB
            n = n + 1
            s(0, n) = "UPL sfavorevole"
            s(1, n) = SC.F_gDSTAB
            n = n + 1
            s(0, n) = "UPL favorevole"
            s(1, n) = SC.F_gSTAB
            ' These must match the two- or four-row count made for gravity walls. The custom
            ' factors are rounded to three decimals, and the standard ones are written as they
            ' are.
            If IncludeGravB Then
                If SC.UseCustomGravityWallFactors Then
                    n = n + 1
                    s(0, n) = "Sliding " & GREEK_GAMMA & ".wall"
                    s(1, n) = Math.Round(SC.F_gWall_Sliding, 3)
                    n = n + 1
                    s(0, n) = "Sliding " & GREEK_GAMMA & ".soil"
                    s(1, n) = Math.Round(SC.F_gBackFill_Sliding, 3)
                    n = n + 1
                    s(0, n) = "Bearing " & GREEK_GAMMA & ".wall"
                    s(1, n) = Math.Round(SC.F_gWall_Bearing, 3)
                    n = n + 1
                    s(0, n) = "Bearing " & GREEK_GAMMA & ".soil"
                    s(1, n) = Math.Round(SC.F_gBackFill_Bearing, 3)
                Else
                    n = n + 1
                    s(0, n) = "Bearing FS"
                    s(1, n) = SC.F_Bearing
                    n = n + 1
                    s(0, n) = "Sliding FS"
                    s(1, n) = SC.F_Sliding
                End If
            End If
            If IncludeMSE Then
                n = n + 1
                s(0, n) = "Bear FS.mse"
                s(1, n) = Math.Round(SC.F_BearingMSE, 3)
            End If
            n = n + 1
            s(0, n) = "FS paratia STR"
            ' Without UseWallFS the cell holds the word "Servizio" instead of a factor.
            If SC.UseWallFS = True Then
                s(1, n) = SC.F_Wall
            Else
                s(1, n) = "Servizio"
            End If
            ' Shows F_Qskin followed by the resistance text. For example, 1.2 gives "1.2x
            ' R_tirante".
            If SC.AllowFSgeoUSER = False Then
                n = n + 1
                s(0, n) = "FS tiranti"
                s(1, n) = SC.F_Qskin & "x R_tirante"
            End If

            ' The skin rows come first, then the four fixed nail rows counted in the first pass.
            If IncludeNailsB = True Then
                If ShowNailSkinB = True Then
                    n = n + 1
                    s(0, n) = "Nails qS"
                    s(1, n) = SC.F_QskinNails
                End If
                If ShowNailSkinTestB = True Then
                    n = n + 1
                    s(0, n) = "Nails qS(Tests)"
                    s(1, n) = SC.F_QskinNailsTests
                End If
                n = n + 1
                s(0, n) = "Pressiometro PL"
                s(1, n) = SC.F_PL
                n = n + 1
                s(0, n) = "tan(ang.attrito) ter. rinforzato"
                s(1, n) = SC.F_FrNailM
                n = n + 1
                s(0, n) = "Coesione c' (ter. rinforzato)"
                s(1, n) = SC.F_CnailM
                n = n + 1
                s(0, n) = "Non drenata Su (ter. rinforzato)"
                s(1, n) = SC.F_SuNailM
            End If
        Else
            ' The English branch writes the same rows as the Italian branch, with the differences
            ' noted on each one.
            n = n + 1
            s(0, n) = "Seismic multiplier"
            s(1, n) = SC.F_EQ
            n = n + 1
            s(0, n) = "Variable loads"
            s(1, n) = SC.F_LV

            If SC.HasAccidentalEC7 = True And SC.HasExtendedBS_6349_definitions = False Then
                n = n + 1
                s(0, n) = "Accidental loads"
                s(1, n) = "Unf: " & Math.Round(SC.FS_AccidentalEC7.ValMax, 3) & ", Fav: " & Math.Round(SC.FS_AccidentalEC7.ValMin, 3)
            End If
            n = n + 1
            s(0, n) = "Permanent loads"
            s(1, n) = SC.F_LP
            n = n + 1
            s(0, n) = "Temporary anchors"
            s(1, n) = SC.F_ANCH_T
            n = n + 1
            s(0, n) = "Permanent anchors"
            s(1, n) = SC.F_ANCH_P
            n = n + 1
            s(0, n) = "tan(friction angle)"
            s(1, n) = SC.F_Fr
            n = n + 1
            s(0, n) = "Eff. cohesion c'"
            s(1, n) = SC.F_C
            n = n + 1
            s(0, n) = "Shear strength Su"
            s(1, n) = SC.F_Su
            n = n + 1
            s(0, n) = "Earth unfavorable"
            s(1, n) = SC.F_DriveEarth
            If SC.UseCustomFS_DriveActive = True AndAlso SC.FS_DriveActive <> SC.F_DriveEarth Then
                s(1, n) &= ", F_kA= " & SC.FS_DriveActive
            End If
            If SC.UseCustomFS_DriveActive = True AndAlso SC.FS_DriveAtRest <> SC.F_DriveEarth Then
                s(1, n) &= ", F_Ko= " & SC.FS_DriveAtRest
            End If
            If SC.UseGlobalMultiplierInParatie = True Then s(1, n) = s(1, n) & " (STR)"
            n = n + 1
            s(0, n) = "Earth favorable"
            s(1, n) = SC.F_RES

            If SC.UseGlobalMultiplierInParatie = True And SC.DivideRatEnd = True Then s(1, n) = s(1, n) & " (GEO)"
            n = n + 1
            s(0, n) = "Water unfavorable"
            s(1, n) = SC.F_WaterDR

            ' The " (Not net)" suffix appears only in the English branch. It extends an existing
            ' cell rather than adding a row, so the count is unaffected.
            If SC.DoNotUseNetWaterMethod = True Then
                s(1, n) = s(1, n) & " (Not net)"
            End If
            n = n + 1
            s(0, n) = "Water favorable"
            s(1, n) = SC.F_WaterRES
            If SC.HasFloodFactor = True Then
                n = n + 1
                s(0, n) = "Flood coastal γ.FaC"
                s(1, n) = ReportAashtoLFstring(SC.FS_FLOOD_COASTAL)
                n = n + 1
                s(0, n) = "Flood noncoastal γ.FaNC"
                s(1, n) = ReportAashtoLFstring(SC.FS_FLOOD_NONCOASTAL)
            End If
            n = n + 1
            s(0, n) = "HYDraulic unfavorable"
            s(1, n) = SC.F_HYDgDST
            n = n + 1
            s(0, n) = "HYDraulic favorable"
            s(1, n) = SC.F_HYDgSTAB
            n = n + 1
            s(0, n) = "UPLift unfavorable"
            s(1, n) = SC.F_gDSTAB
            n = n + 1
            s(0, n) = "UPLift favorable"
            s(1, n) = SC.F_gSTAB

            If IncludeGravB Then
                If SC.UseCustomGravityWallFactors Then
                    n = n + 1
                    s(0, n) = "Sliding " & GREEK_GAMMA & ".wall"
                    s(1, n) = Math.Round(SC.F_gWall_Sliding, 3)
                    n = n + 1
                    s(0, n) = "Sliding " & GREEK_GAMMA & ".soil"
                    s(1, n) = Math.Round(SC.F_gBackFill_Sliding, 3)
                    n = n + 1
                    s(0, n) = "Bearing " & GREEK_GAMMA & ".wall"
                    s(1, n) = Math.Round(SC.F_gWall_Bearing, 3)
                    n = n + 1
                    s(0, n) = "Bearing " & GREEK_GAMMA & ".soil"
                    s(1, n) = Math.Round(SC.F_gBackFill_Bearing, 3)
                Else
                    n = n + 1
                    s(0, n) = "Bearing FS"
                    s(1, n) = SC.F_Bearing
                    n = n + 1
                    s(0, n) = "Sliding FS"
                    s(1, n) = SC.F_Sliding
                End If
            End If
            If IncludeMSE Then
                n = n + 1
                s(0, n) = "Bear FS.mse"
                s(1, n) = Math.Round(SC.F_BearingMSE, 3)
            End If

            ' Without UseWallFS the cell holds the word "Service" instead of a factor.
            n = n + 1
            s(0, n) = "Used FS wall STR"
            If SC.UseWallFS = True Then
                s(1, n) = SC.F_Wall
            Else
                s(1, n) = "Service"
            End If
            ' Shows F_Qskin followed by the resistance text. For example, 1.2 gives "1.2x
            ' R_anchor".
            If SC.AllowFSgeoUSER = False Then
                n = n + 1
                s(0, n) = "FS tiebacks"
                s(1, n) = SC.F_Qskin & "x R_anchor"
            End If

            ' Same nail rows and order as the Italian branch, so the count made in the first pass
            ' serves both languages.
            If IncludeNailsB = True Then
                If ShowNailSkinB = True Then
                    n = n + 1
                    s(0, n) = "Nails qS"
                    s(1, n) = SC.F_QskinNails
                End If
                If ShowNailSkinTestB = True Then
                    n = n + 1
                    s(0, n) = "Nails qS(Tests)"
                    s(1, n) = SC.F_QskinNailsTests
                End If
                n = n + 1
                s(0, n) = "Pressuremeter PL"
                s(1, n) = SC.F_PL
                n = n + 1
                s(0, n) = "tan(friction angle) nail mass"
                s(1, n) = SC.F_FrNailM
                n = n + 1
                s(0, n) = "Cohesion c' (nail mass)"
                s(1, n) = SC.F_CnailM
                n = n + 1
                s(0, n) = "Undrained Su (nail mass)"
                s(1, n) = SC.F_SuNailM
            End If
        End If

        ' Written after the language branch, so these labels are English whatever LangNumber is.
        ' The ten rows here are what the increment in the first pass must cover.
        If SC.HasExtendedBS_6349_definitions Then
            n = n + 1
            s(0, n) = "Tidal lag (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_WT)
            n = n + 1
            s(0, n) = "Wave forces (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_WV)
            n = n + 1
            s(0, n) = "Appron Traffic (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_FA_T)
            n = n + 1
            s(0, n) = "Appron Cargo (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_FA_C)
            n = n + 1
            s(0, n) = "Appron Liquid (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_FA_L)
            n = n + 1
            s(0, n) = "Berting Charactertistic (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_FA_B)
            n = n + 1
            s(0, n) = "Berthing Design (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_BT_D)
            n = n + 1
            s(0, n) = "Mooring normal (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_MR)
            n = n + 1
            s(0, n) = "Mooring extreme (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_MR_E)
            n = n + 1
            s(0, n) = "Thermal (max/min)"
            s(1, n) = ReportAashtoLFstring(SC.FS_TH)
        End If
        ' The soil reinforcement rows have fixed labels and values rounded to three decimals.
        If IncludeSoilReinf = True Then
            If SC.UseSoilReinf_FS = True Then
                n = n + 1
                s(0, n) = GREEK_PHI & ".steel strips"
                s(1, n) = Math.Round(SC.FS_SteelStrip_Static, 3)
                n = n + 1
                s(0, n) = GREEK_PHI & ".steel strips.EQ"
                s(1, n) = Math.Round(SC.FS_SteelStrip_Eq, 3)
                n = n + 1
                s(0, n) = GREEK_PHI & ".steel grids"
                s(1, n) = Math.Round(SC.FS_SteelGrid_Static, 3)
                n = n + 1
                s(0, n) = GREEK_PHI & ".steel grids.EQ"
                s(1, n) = Math.Round(SC.FS_SteelGrid_Eq, 3)
                n = n + 1
                s(0, n) = GREEK_PHI & ".geosynthetics"
                s(1, n) = Math.Round(SC.FS_Geosynthetics_Static, 3)
                n = n + 1
                s(0, n) = GREEK_PHI & ".geosynthetics.EQ"
                s(1, n) = Math.Round(SC.FS_Geosynthetics_Eq, 3)


            End If

            ' The GEO pair is checked independently of the structural factors above, so either
            ' group, both groups or neither may appear.
            If SC.UseSoilReinf_FS_GEO = True Then
                n = n + 1
                s(0, n) = "FS.soilReinf.GEO"
                s(1, n) = Math.Round(SC.FS_SoilReinforcementGeo, 3)
                n = n + 1
                s(0, n) = "FS.soilReinf.GEO.EQ"
                s(1, n) = Math.Round(SC.FS_SoilReinforcementGeo_EQ, 3)
            End If

        End If


    End Sub




End Module
