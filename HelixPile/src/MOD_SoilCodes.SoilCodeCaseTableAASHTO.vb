' Fills a two-column string table for a soil code case: column 0 holds row labels and column 1
' holds the factor values, one row per index. The method works in two passes over the same
' options. It first counts the rows that each option will add and redimensions the table. It then
' writes the rows with a running index in a fixed order: optional header, consequence factor,
' overstress and Ka rows, a body labelled in Italian or English, then snow and crane rows. Every
' condition in the counting pass must match its writing condition, or the writes will fall outside
' the sized bounds.
Option Strict Off
Option Explicit On
Imports DeepEx
Imports DeepEx.DeepExMathFunctions
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' The caller's array in s is replaced by ReDim and returned through ByRef. The other ByRef
    ''' flags are only read. MyConsequenceFactor defaults to Nothing, which leaves out the
    ''' consequence-factor row and its slot.
    ''' </summary>
    Public Sub GenerateSoilCodeCaseTableVertical_AASHTODES(ByRef s(,) As String, ByRef SC As SoilCodeCase, IncludeHeaderB As Boolean, CodeNameS As String,
                                                           ByRef IncludeNailsB As Boolean, ByRef ShowNailSkinB As Boolean, ByRef ShowNailSkinTestB As Boolean, ByRef IncludeGravB As Boolean,
                                                           ByRef ForceKaFactorBelowEXC As Boolean, IncludeMSE As Boolean, Optional MyConsequenceFactor As ConsequenceFactor = Nothing)

            With SC
                ' The index starts at -1 so that each "i = i + 1" comes before its write, and the
                ' first row lands at index 0.
                Dim i As Integer = -1
                ' CANADIAN_CASE_3 is the starting upper bound for the rows that are always
                ' written. Each optional row found below raises the bound by one, so it grows in
                ' step with the rows actually written.
                Dim max As Integer = CANADIAN_CASE_3
                If .AllowFSgeoUSER = False Then max += 1

                ' Nails always add four rows: PL, friction, cohesion and Su for the nail mass. The
                ' two skin-friction rows are counted separately because each has its own flag.
                If IncludeNailsB Then
                    max += 4
                    If ShowNailSkinB Then max += 1
                    If ShowNailSkinTestB Then max += 1
                End If

                If Not MyConsequenceFactor Is Nothing Then max += 1
                If IncludeGravB Then max += 1


                ' Snow is counted whenever its maximum is not exactly 1, matching the snow row
                ' written at the end of the method.
                If .FS_SNOW.ValMax <> 1 Then max += 1
                ' Crane factors also need a positive value, so 1, zero and negative maxima all add
                ' no slot. Example: ValMax = 0 adds nothing, while ValMax = 1.2 adds one.
                If (.FS_CRANE_DL.ValMax <> 1 And .FS_CRANE_DL.ValMax > 0) Then max += 1
                If (.FS_CRANE_LL.ValMax <> 1 And .FS_CRANE_LL.ValMax > 0) Then max += 1
                ' Flooding adds two slots, one for the coastal row and one for the noncoastal row.
                If .HasFloodFactor Then
                    max += 2
                End If
                ' This condition is repeated exactly where the "Ka Below exc." row is written, and
                ' the two must stay identical.
                If .UseCustomFS_DriveActive AndAlso (.UseActiveFactorBelowExcavation Or ForceKaFactorBelowEXC) Then max += 1
                If .HasOverstress Then max += 1
                If IncludeMSE Then max += 1
                ' Without a header, the upper bound is max itself.
                If IncludeHeaderB = False Then
                    ReDim s(1, max)
                Else
                    ' With a header, the bound gains three slots for the Code, Case and Parameter
                    ' rows plus one more. Example: max = 20 gives s(1, 23). ReDim without Preserve
                    ' leaves any unused trailing slots as Nothing.
                    ReDim s(1, 2 + max + 1)
                    ' LangNumber = 1 selects Italian labels. Any other value falls through to the
                    ' English labels.
                    If LangNumber = 1 Then
                        i = i + 1
                        s(0, i) = "Codice" : s(1, i) = CodeNameS
                        i = i + 1
                        s(0, i) = "Caso" : s(1, i) = SC.Name
                        i = i + 1
                        s(0, i) = "Parametro" : s(1, i) = "FS"


                    Else
                        i = i + 1
                        s(0, i) = "Code" : s(1, i) = CodeNameS
                        i = i + 1
                        s(0, i) = "Case" : s(1, i) = SC.Name
                        i = i + 1
                        s(0, i) = "Parameter" : s(1, i) = "Safety Factor"

                    End If
                End If

                If Not MyConsequenceFactor Is Nothing Then
                    i = i + 1
                    ' PhiFactor is rounded to three decimals after the consequence factor's name
                    ' and the GREEK_PHI symbol. Example: 0.95 gives "<name> <phi>=0.95".
                    s(0, i) = "Consequence Factor" : s(1, i) = MyConsequenceFactor.Name & " " & GREEK_PHI & "=" & Math.Round(MyConsequenceFactor.PhiFactor, 3)
                End If

                If .HasOverstress Then
                    i = i + 1
                    ' Overstress is stored as a fraction and shown as a percentage to one decimal.
                    ' Example: 0.333 × 100 = 33.3, shown as "33.3 %".
                    s(0, i) = "Overstress" : s(1, i) = Math.Round(.Overstress * 100, 1) & " %"
                End If


                If .UseCustomFS_DriveActive AndAlso (.UseActiveFactorBelowExcavation Or ForceKaFactorBelowEXC) Then
                    i = i + 1
                    ' With Option Strict Off, numeric factors such as FS_DriveActive are converted
                    ' to text implicitly when they are stored in the String array.
                    s(0, i) = "Ka Below exc." :
                    s(1, i) = .FS_DriveActive
                End If

                ' Both language branches write the same rows in the same order under the same
                ' conditions, so the sizing above holds for either. The English branch shows most
                ' favourable and resistance factors as reciprocals, while the Italian branch shows
                ' the raw stored values for those rows.
                If LangNumber = 1 Then


                    i = i + 1
                    s(0, i) = "Moltiplicatore sismico" : s(1, i) = .F_EQ
                    i = i + 1
                    s(0, i) = "Carichi variabili" : s(1, i) = .F_LV
                    i = i + 1
                    s(0, i) = "Carichi permanenti" : s(1, i) = .F_LP
                    i = i + 1
                    s(0, i) = "Tiranti temporanei" : s(1, i) = .F_ANCH_T
                    i = i + 1
                    s(0, i) = "Tiranti permanenti" : s(1, i) = .F_ANCH_P
                    i = i + 1
                    s(0, i) = "tan(angolo d'attrito)" : s(1, i) = .F_Fr
                    i = i + 1
                    s(0, i) = "Coesione c'" : s(1, i) = .F_C
                    i = i + 1
                    s(0, i) = "Non drenata Su" : s(1, i) = .F_Su
                    i = i + 1
                    s(0, i) = "Terreno sfavorevole" : s(1, i) = .F_DriveEarth

                    ' The custom active and at-rest driving factors are appended to the
                    ' unfavourable-earth row only when they differ from F_DriveEarth. Example:
                    ' F_DriveEarth = 1.5 and FS_DriveActive = 1.35 gives "1.5, F_kA= 1.35".
                    If .UseCustomFS_DriveActive AndAlso .FS_DriveActive <> .F_DriveEarth Then
                        s(1, i) = s(1, i) & ", F_kA= " & .FS_DriveActive
                    End If
                    If .UseCustomFS_DriveActive AndAlso .FS_DriveAtRest <> .F_DriveEarth Then
                        s(1, i) = s(1, i) & ", F_Ko= " & .FS_DriveAtRest
                    End If
                    If .UseGlobalMultiplierInParatie Then
                        s(1, i) = s(1, i) & " (STR)"
                    End If

                    i = i + 1
                    s(0, i) = "Terreno favorevole" : s(1, i) = .F_RES
                    ' The " (GEO)" tag needs both UseGlobalMultiplierInParatie and DivideRatEnd.
                    ' The unfavourable-earth row needs only the first flag for its " (STR)" tag.
                    If .UseGlobalMultiplierInParatie And .DivideRatEnd Then s(1, i) = s(1, i) & " (GEO)"
                    i = i + 1
                    s(0, i) = "Acqua sfavorevole" : s(1, i) = .F_WaterDR
                    i = i + 1
                    s(0, i) = "Acqua favorevole" : s(1, i) = .F_WaterRES


                    If .HasFloodFactor Then
                        i = i + 1
                        ' Both flood rows are formatted by ReportAashtoLFstring rather than shown
                        ' as raw values.
                        s(0, i) = "Flood coastal γ.FaC" : s(1, i) = ReportAashtoLFstring(.FS_FLOOD_COASTAL)
                        i = i + 1
                        s(0, i) = "Flood noncoastal γ.FaNC" : s(1, i) = ReportAashtoLFstring(.FS_FLOOD_NONCOASTAL)
                    End If
                    i = i + 1
                    s(0, i) = "HYD sfavorevole" : s(1, i) = .F_HYDgDST
                    i = i + 1
                    s(0, i) = "HYD favorevole" : s(1, i) = .F_HYDgSTAB
                    i = i + 1
                    s(0, i) = "UPL sfavorevole" : s(1, i) = .F_gDSTAB
                    i = i + 1
                    s(0, i) = "UPL favorevole" : s(1, i) = .F_gSTAB
                    If IncludeGravB Then
                        i = i + 1
                        ' The bearing rows show the reciprocal of the stored factor in both
                        ' languages. Example: F_Bearing = 2 gives 0.5.
                        s(0, i) = "Bearing " & GREEK_PHI & ".bear" : s(1, i) = Math.Round(1 / .F_Bearing, 3)
                    End If
                    If IncludeMSE Then
                        i = i + 1
                        s(0, i) = "Bearing " & GREEK_PHI & ".bear.MSE" : s(1, i) = Math.Round(1 / .F_BearingMSE, 3)
                    End If
                    i = i + 1
                    s(0, i) = "FS paratia STR"
                    ' When UseWallFS is False, the value column holds a service label in place of
                    ' a number.
                    If .UseWallFS Then
                        s(1, i) = .F_Wall
                    Else
                        s(1, i) = "Servizio"
                    End If
                    If .AllowFSgeoUSER = False Then
                        i = i + 1
                        ' The Italian anchor row shows the raw F_Qskin followed by "x R_tirante".
                        ' The English row below shows 1/F_Qskin followed by "/ R_anchor".
                        s(0, i) = "FS tiranti" : s(1, i) = .F_Qskin & "x R_tirante"
                    End If

                    ' Inside the nails block, the skin rows come first, each under its own flag.
                    ' The four nail-mass rows are then always written, matching the four slots
                    ' counted at the top.
                    If IncludeNailsB Then
                        If ShowNailSkinB Then
                            i = i + 1
                            s(0, i) = "Nails qS" : s(1, i) = .F_QskinNails
                        End If

                        If ShowNailSkinTestB Then
                            i = i + 1
                            s(0, i) = "Nails qS(Tests)" : s(1, i) = .F_QskinNailsTests
                        End If


                        i = i + 1
                        s(0, i) = "Pressiometro PL" : s(1, i) = .F_PL
                        i = i + 1
                        s(0, i) = "tan(ang.attrito) ter. rinforzato" : s(1, i) = .F_FrNailM
                        i = i + 1
                        s(0, i) = "Coesione c' (ter. rinforzato)" : s(1, i) = .F_CnailM
                        i = i + 1
                        s(0, i) = "Non drenata Su (ter. rinforzato)" : s(1, i) = .F_SuNailM

                    End If

                Else
                    i = i + 1
                    s(0, i) = "Seismic multiplier EQ" : s(1, i) = .F_EQ
                    i = i + 1
                    s(0, i) = "Variable loads γ.LL" : s(1, i) = .F_LV
                    i = i + 1
                    s(0, i) = "Permanent loads γp.DL" : s(1, i) = .F_LP
                    i = i + 1
                    s(0, i) = "Temporary anchors" : s(1, i) = .F_ANCH_T
                    i = i + 1
                    s(0, i) = "Permanent anchors" : s(1, i) = .F_ANCH_P
                    i = i + 1
                    s(0, i) = "tan(friction angle)" : s(1, i) = .F_Fr
                    i = i + 1
                    s(0, i) = "Eff. cohesion c'" : s(1, i) = .F_C
                    i = i + 1
                    s(0, i) = "Shear strength Su" : s(1, i) = .F_Su
                    i = i + 1
                    ' The unfavourable-earth value is built up in place, exactly as in the Italian
                    ' branch: the base factor, then the optional F_kA and F_Ko parts, then the
                    ' optional " (STR)" tag.
                    s(0, i) = "Earth unfavorable γp.EH" : s(1, i) = .F_DriveEarth
                    If .UseCustomFS_DriveActive AndAlso .FS_DriveActive <> .F_DriveEarth Then
                        s(1, i) = s(1, i) & ", F_kA= " & .FS_DriveActive
                    End If
                    If .UseCustomFS_DriveActive AndAlso .FS_DriveAtRest <> .F_DriveEarth Then
                        s(1, i) = s(1, i) & ", F_Ko= " & .FS_DriveAtRest
                    End If
                    If .UseGlobalMultiplierInParatie Then
                        s(1, i) = s(1, i) & " (STR)"
                    End If

                    i = i + 1
                    ' This reciprocal is rounded to two decimals, while the other reciprocals use
                    ' three. Example: F_RES = 1.25 gives 1/1.25 = 0.8.
                    s(0, i) = "Earth favorable " & Chr(216) & "p.EH" : s(1, i) = Math.Round(1 / .F_RES, 2)
                    If .UseGlobalMultiplierInParatie And .DivideRatEnd Then s(1, i) = s(1, i) & " (GEO)"
                    i = i + 1
                    s(0, i) = "Water unfavorable γ.WA" : s(1, i) = .F_WaterDR
                    i = i + 1
                    ' Unlike the Italian branch, the favourable water, hydraulic and uplift rows
                    ' show 1/factor. Example: F_WaterRES = 1.1 gives 0.909.
                    s(0, i) = "Water favorable" & Chr(216) & ".WA" : s(1, i) = Math.Round(1 / .F_WaterRES, 3)

                    If .HasFloodFactor Then
                        i = i + 1
                        s(0, i) = "Flood coastal γ.FaC" : s(1, i) = ReportAashtoLFstring(.FS_FLOOD_COASTAL)
                        i = i + 1
                        s(0, i) = "Flood noncoastal γ.FaNC" : s(1, i) = ReportAashtoLFstring(.FS_FLOOD_NONCOASTAL)
                    End If

                    i = i + 1
                    s(0, i) = "HYDraulic unfavorable γ.HYD" : s(1, i) = .F_HYDgDST
                    i = i + 1
                    s(0, i) = "HYDraulic favorable" & Chr(216) & ".HYD" : s(1, i) = Math.Round(1 / .F_HYDgSTAB, 3)
                    i = i + 1
                    s(0, i) = "UPLift unfavorable γ.UP" : s(1, i) = .F_gDSTAB
                    i = i + 1
                    s(0, i) = "UPLift favorable " & Chr(216) & ".UP" : s(1, i) = Math.Round(1 / .F_gSTAB, 3)
                    If IncludeGravB Then
                        i = i + 1
                        s(0, i) = "Bearing " & GREEK_PHI & ".bear" : s(1, i) = Math.Round(1 / .F_Bearing, 3)
                    End If
                    If IncludeMSE Then
                        i = i + 1
                        s(0, i) = "Bearing " & GREEK_PHI & ".bear.MSE" : s(1, i) = Math.Round(1 / .F_BearingMSE, 3)
                    End If
                    i = i + 1
                    s(0, i) = "Used FS wall STR"
                    If .UseWallFS Then
                        s(1, i) = .F_Wall
                    Else
                        s(1, i) = "Service"
                    End If
                    If .AllowFSgeoUSER = False Then
                        i = i + 1
                        ' Example: F_Qskin = 1.5 gives 1/1.5 = 0.667, shown as "0.667/ R_anchor".
                        s(0, i) = "Qskin anchors " & Chr(216) & ".q" : s(1, i) = Math.Round(1 / .F_Qskin, 3) & "/ R_anchor"
                    End If
                    If IncludeNailsB Then
                        If ShowNailSkinB Then
                            i = i + 1
                            ' The nail skin factors are also shown as reciprocals in English. The
                            ' Italian branch shows the stored values for these rows.
                            s(0, i) = "Nails qS" & Chr(216) & ".qNails" : s(1, i) = Math.Round(1 / .F_QskinNails, 3)
                        End If
                        If ShowNailSkinTestB Then
                            i = i + 1
                            s(0, i) = "Nails qS(Tests) " & Chr(216) & ".qNails" : s(1, i) = Math.Round(1 / .F_QskinNailsTests, 3)
                        End If

                        i = i + 1
                        s(0, i) = "Pressuremeter PL" : s(1, i) = .F_PL
                        i = i + 1
                        s(0, i) = "tan(friction angle) nail mass" : s(1, i) = .F_FrNailM
                        i = i + 1
                        s(0, i) = "Cohesion c' (nail mass)" : s(1, i) = .F_CnailM
                        i = i + 1
                        s(0, i) = "Undrained Su (nail mass)" : s(1, i) = .F_SuNailM

                    End If
                End If


                ' The snow and crane rows are written after both language branches, using the same
                ' conditions as the counting pass. Their values are ValMax rounded to three
                ' decimals.
                If .FS_SNOW.ValMax <> 1 Then
                    i = i + 1
                    s(0, i) = "Snow " & Chr(216) & ".SN" : s(1, i) = Math.Round(.FS_SNOW.ValMax, 3)
                End If
                ' And is used rather than AndAlso, so both comparisons are evaluated. The combined
                ' result still excludes a ValMax of 1 and any value that is zero or negative.
                If (.FS_CRANE_DL.ValMax <> 1 And .FS_CRANE_DL.ValMax > 0) Then
                    i = i + 1
                    s(0, i) = "Crane " & Chr(216) & ".C.DL" : s(1, i) = Math.Round(.FS_CRANE_DL.ValMax, 3)
                End If
                If (.FS_CRANE_LL.ValMax <> 1 And .FS_CRANE_LL.ValMax > 0) Then
                    i = i + 1
                    s(0, i) = "Crane " & Chr(216) & ".C(DL+LL)" : s(1, i) = Math.Round(.FS_CRANE_LL.ValMax, 3)
                End If
            End With

    End Sub

End Module
