' Builds a two-row string table that describes one soil code case for a vertical report: row 0 of
' each column holds a label and row 1 holds its value. The routine first counts the rows it will
' write, using the same flags that later decide whether each row is written. It sizes the array to
' that count, adding three header slots when a header is requested. It then writes rows in a fixed
' order: optional header, consequence factor, overstress, below-excavation Ka factor, a
' language-specific block of partial factors, and one row per load type. When LangNumber is 1 the
' labels are Italian and most factors are shown as stored; otherwise the labels are English and
' several favourable or resistance entries are shown as reciprocals.
Partial Module MOD_SoilCodes

    ''' <summary>
    ''' The array s is redimensioned here, so the caller's array is replaced by the filled table.
    ''' Each entry of LOADTYPES adds one row at the end, and passing a ConsequenceFactor adds one
    ''' row near the top.
    ''' </summary>
    Public Sub GenerateSoilCodeCaseTableVertical_AASHTODES_ExtendedLoadTypes(ByRef s(,) As String, ByRef SC As SoilCodeCase, ByRef LOADTYPES As List(Of Integer), IncludeHeaderB As Boolean, CodeNameS As String, ByRef IncludeNailsB As Boolean, ByRef ShowNailSkinB As Boolean, ByRef ShowNailSkinTestB As Boolean, ByRef IncludeGravB As Boolean, ByRef ForceKaFactorBelowEXC As Boolean, IncludeMSE As Boolean, Optional ByVal MyConsequenceFactor As ConsequenceFactor = Nothing)

        ' t2 is the index of the last column written; starting at -1 lets each block increment
        ' first and then write, so the first row lands in column 0.
        Dim t2 As Integer = -1

        ' The count starts from CANADIAN_CASE_1, and each increment below must match a row written
        ' later under the same condition, otherwise t2 runs past the array bound.
        Dim NumberOfFSparams As Integer = CANADIAN_CASE_1
        ' This matches the anchor skin row written only when AllowFSgeoUSER is False, in either
        ' language block.
        If SC.AllowFSgeoUSER = False Then NumberOfFSparams = NumberOfFSparams + 1
        ' For example, with nails on, ShowNailSkinB True and ShowNailSkinTestB False, the count
        ' grows by 5: the qS row plus the PL, friction, cohesion and Su rows.
        If IncludeNailsB Then
            NumberOfFSparams = NumberOfFSparams + 4
            If ShowNailSkinB Then NumberOfFSparams = NumberOfFSparams + 1
            If ShowNailSkinTestB Then NumberOfFSparams = NumberOfFSparams + 1
        End If

        If MyConsequenceFactor IsNot Nothing Then NumberOfFSparams = NumberOfFSparams + 1 ' phi
        If IncludeGravB Then NumberOfFSparams = NumberOfFSparams + 1
        ' This condition must stay identical to the one guarding the "Ka Below exc." row, since
        ' one sizes the array and the other writes the row.
        If SC.UseCustomFS_DriveActive AndAlso (SC.UseActiveFactorBelowExcavation Or ForceKaFactorBelowEXC) Then NumberOfFSparams = NumberOfFSparams + 1
        If IncludeMSE Then NumberOfFSparams = NumberOfFSparams + 1

        If LOADTYPES.Count > 0 Then NumberOfFSparams = NumberOfFSparams + LOADTYPES.Count

        ' Flood adds two rows, coastal and noncoastal, in both language blocks.
        If SC.HasFloodFactor Then NumberOfFSparams = NumberOfFSparams + 2
        If SC.HasOverstress Then NumberOfFSparams = NumberOfFSparams + 1

        ' The upper bound equals the count, so valid column indexes run from 0 to
        ' NumberOfFSparams.
        If IncludeHeaderB = False Then
            ReDim s(1, NumberOfFSparams)
        Else
            ' The three extra slots hold the Code, Case and Parameter header rows written just
            ' below.
            ReDim s(1, NumberOfFSparams + 3)

            If LangNumber = 1 Then
                t2 = t2 + 1
                s(0, t2) = "Codice"
                s(1, t2) = CodeNameS
                t2 = t2 + 1
                s(0, t2) = "Caso"
                s(1, t2) = SC.Name
                t2 = t2 + 1
                s(0, t2) = "Parametro"
                s(1, t2) = "FS"
            Else
                t2 = t2 + 1
                s(0, t2) = "Code"
                s(1, t2) = CodeNameS
                t2 = t2 + 1
                s(0, t2) = "Case"
                s(1, t2) = SC.Name
                t2 = t2 + 1
                s(0, t2) = "Parameter"
                s(1, t2) = "Safety Factor"
            End If

        End If


        If Not MyConsequenceFactor Is Nothing Then
            t2 = t2 + 1
            s(0, t2) = "Consequence Factor"
            ' The phi value is rounded to 3 decimals and appended after the factor's name and the
            ' phi symbol.
            s(1, t2) = MyConsequenceFactor.Name & " " & GREEK_PHI & "=" & System.Math.Round(MyConsequenceFactor.PhiFactor, 3)
        End If

        If SC.HasOverstress Then
            t2 = t2 + 1
            s(0, t2) = "Overstress"
            ' Overstress is multiplied by 100 for display, so 0.15 appears as "15 %".
            s(1, t2) = System.Math.Round(SC.Overstress * 100, 1) & " %"
        End If

        If SC.UseCustomFS_DriveActive AndAlso (SC.UseActiveFactorBelowExcavation Or ForceKaFactorBelowEXC) Then
            t2 = t2 + 1
            s(0, t2) = "Ka Below exc."
            s(1, t2) = SC.FS_DriveActive
        End If

        ' The Italian block shows most factors exactly as stored; only the bearing rows are
        ' inverted.
        If LangNumber = 1 Then
            t2 = t2 + 1
            s(0, t2) = "Moltiplicatore sismico"
            s(1, t2) = SC.F_EQ

            t2 = t2 + 1
            s(0, t2) = "Tiranti temporanei"
            s(1, t2) = SC.F_ANCH_T

            t2 = t2 + 1
            s(0, t2) = "Tiranti permanenti"
            s(1, t2) = SC.F_ANCH_P

            t2 = t2 + 1
            s(0, t2) = "tan(angolo d'attrito)"
            s(1, t2) = SC.F_Fr

            t2 = t2 + 1
            s(0, t2) = "Coesione c'"
            s(1, t2) = SC.F_C

            t2 = t2 + 1
            s(0, t2) = "Non drenata Su"
            s(1, t2) = SC.F_Su


            t2 = t2 + 1
            s(0, t2) = "Terreno sfavorevole"
            s(1, t2) = SC.F_DriveEarth
            ' The active and at-rest factors are appended only when they differ from F_DriveEarth.
            ' For example, F_DriveEarth 1.5, FS_DriveActive 1.35 and FS_DriveAtRest 1.5 give "1.5,
            ' F_kA= 1.35".
            If SC.UseCustomFS_DriveActive Then
                If SC.FS_DriveActive <> SC.F_DriveEarth Then
                    s(1, t2) = s(1, t2) & ", F_kA= " & CStr(SC.FS_DriveActive)
                End If
                If SC.FS_DriveAtRest <> SC.F_DriveEarth Then
                    s(1, t2) = s(1, t2) & ", F_Ko= " & CStr(SC.FS_DriveAtRest)
                End If
            End If
            If SC.UseGlobalMultiplierInParatie Then s(1, t2) = s(1, t2) & " (STR)"


            t2 = t2 + 1
            s(0, t2) = "Terreno favorevole"
            s(1, t2) = SC.F_RES
            ' And evaluates both flags, and the " (GEO)" tag is added only when both are True.
            If SC.UseGlobalMultiplierInParatie And SC.DivideRatEnd Then s(1, t2) = s(1, t2) & " (GEO)"

            t2 = t2 + 1
            s(0, t2) = "Acqua sfavorevole"
            s(1, t2) = SC.F_WaterDR

            t2 = t2 + 1
            s(0, t2) = "Acqua favorevole"
            s(1, t2) = SC.F_WaterRES

            If SC.HasFloodFactor Then
                t2 = t2 + 1
                s(0, t2) = "Flood coastal γ.FaC"
                s(1, t2) = ReportAashtoLFstring(SC.FS_FLOOD_COASTAL)

                t2 = t2 + 1
                s(0, t2) = "Flood noncoastal γ.FaNC"
                s(1, t2) = ReportAashtoLFstring(SC.FS_FLOOD_NONCOASTAL)
            End If


            t2 = t2 + 1
            s(0, t2) = "HYD sfavorevole"
            s(1, t2) = SC.F_HYDgDST

            t2 = t2 + 1
            s(0, t2) = "HYD favorevole"
            s(1, t2) = SC.F_HYDgSTAB

            t2 = t2 + 1
            s(0, t2) = "UPL sfavorevole"
            s(1, t2) = SC.F_gDSTAB

            t2 = t2 + 1
            s(0, t2) = "UPL favorevole"
            s(1, t2) = SC.F_gSTAB


            If IncludeGravB Then
                t2 = t2 + 1
                s(0, t2) = "Bearing " & GREEK_PHI & ".bear"
                ' Bearing is shown as the reciprocal, rounded to 3 decimals, so F_Bearing 1.4
                ' appears as 0.714.
                s(1, t2) = System.Math.Round(1 / SC.F_Bearing, 3)
            End If

            If IncludeMSE Then
                t2 = t2 + 1
                s(0, t2) = "Bearing " & GREEK_PHI & ".bear.MSE"
                s(1, t2) = System.Math.Round(1 / SC.F_BearingMSE, 3)
            End If

            t2 = t2 + 1
            s(0, t2) = "FS paratia STR"
            ' When the wall factor is not used, the word "Servizio" replaces a number.
            If SC.UseWallFS Then
                s(1, t2) = SC.F_Wall
            Else
                s(1, t2) = "Servizio"
            End If

            If SC.AllowFSgeoUSER = False Then
                t2 = t2 + 1
                s(0, t2) = "FS tiranti"
                ' The anchor row shows the skin factor as a multiplier of the anchor resistance,
                ' such as "1.1x R_tirante".
                s(1, t2) = SC.F_Qskin & "x R_tirante"
            End If

            ' These rows must match the nail increments made while sizing.
            If IncludeNailsB Then
                If ShowNailSkinB Then
                    t2 = t2 + 1
                    s(0, t2) = "Nails qS"
                    s(1, t2) = SC.F_QskinNails
                End If
                If ShowNailSkinTestB Then
                    t2 = t2 + 1
                    s(0, t2) = "Nails qS(Tests)"
                    s(1, t2) = SC.F_QskinNailsTests
                End If

                t2 = t2 + 1
                s(0, t2) = "Pressiometro PL"
                s(1, t2) = SC.F_PL

                t2 = t2 + 1
                s(0, t2) = "tan(ang.attrito) ter. rinforzato"
                s(1, t2) = SC.F_FrNailM

                t2 = t2 + 1
                s(0, t2) = "Coesione c' (ter. rinforzato)"
                s(1, t2) = SC.F_CnailM

                t2 = t2 + 1
                s(0, t2) = "Non drenata Su (ter. rinforzato)"
                s(1, t2) = SC.F_SuNailM
            End If

        Else

            ' The English block shows the favourable factors as reciprocals, so they read as
            ' resistance factors rather than load multipliers.
            t2 = t2 + 1
            s(0, t2) = "Seismic multiplier EQ"
            s(1, t2) = SC.F_EQ

            t2 = t2 + 1
            s(0, t2) = "Temporary anchors"
            s(1, t2) = SC.F_ANCH_T

            t2 = t2 + 1
            s(0, t2) = "Permanent anchors"
            s(1, t2) = SC.F_ANCH_P

            t2 = t2 + 1
            s(0, t2) = "tan(friction angle)"
            s(1, t2) = SC.F_Fr

            t2 = t2 + 1
            s(0, t2) = "Eff. cohesion c'"
            s(1, t2) = SC.F_C

            t2 = t2 + 1
            s(0, t2) = "Shear strength Su"
            s(1, t2) = SC.F_Su

            t2 = t2 + 1
            s(0, t2) = "Earth unfavorable γp.EH"
            s(1, t2) = SC.F_DriveEarth
            If SC.UseCustomFS_DriveActive Then
                If SC.FS_DriveActive <> SC.F_DriveEarth Then
                    s(1, t2) = s(1, t2) & ", F_kA= " & CStr(SC.FS_DriveActive)
                End If
                If SC.FS_DriveAtRest <> SC.F_DriveEarth Then
                    s(1, t2) = s(1, t2) & ", F_Ko= " & CStr(SC.FS_DriveAtRest)
                End If
            End If
            If SC.UseGlobalMultiplierInParatie Then s(1, t2) = s(1, t2) & " (STR)"

            t2 = t2 + 1
            s(0, t2) = "Earth favorable " & Chr(216) & "p.EH"
            ' This reciprocal is rounded to 2 decimals, unlike the others here, which use 3: F_RES
            ' 1.25 shows as 0.8.
            s(1, t2) = System.Math.Round(1 / SC.F_RES, 2)
            If SC.UseGlobalMultiplierInParatie And SC.DivideRatEnd Then s(1, t2) = s(1, t2) & " (GEO)"

            t2 = t2 + 1
            s(0, t2) = "Water unfavorable γ.WA"
            s(1, t2) = SC.F_WaterDR

            t2 = t2 + 1
            s(0, t2) = "Water favorable" & Chr(216) & ".WA"
            s(1, t2) = System.Math.Round(1 / SC.F_WaterRES, 3)

            ' These flood rows match the two slots added when HasFloodFactor is True.
            If SC.HasFloodFactor Then
                t2 = t2 + 1
                s(0, t2) = "Flood coastal γ.FaC"
                s(1, t2) = ReportAashtoLFstring(SC.FS_FLOOD_COASTAL)

                t2 = t2 + 1
                s(0, t2) = "Flood noncoastal γ.FaNC"
                s(1, t2) = ReportAashtoLFstring(SC.FS_FLOOD_NONCOASTAL)
            End If


            t2 = t2 + 1
            s(0, t2) = "HYDraulic unfavorable γ.HYD"
            s(1, t2) = SC.F_HYDgDST

            t2 = t2 + 1
            s(0, t2) = "HYDraulic favorable" & Chr(216) & ".HYD"
            s(1, t2) = System.Math.Round(1 / SC.F_HYDgSTAB, 3)

            t2 = t2 + 1
            s(0, t2) = "UPLift unfavorable γ.UP"
            s(1, t2) = SC.F_gDSTAB

            t2 = t2 + 1
            s(0, t2) = "UPLift favorable " & Chr(216) & ".UP"
            s(1, t2) = System.Math.Round(1 / SC.F_gSTAB, 3)


            If IncludeGravB Then
                t2 = t2 + 1
                s(0, t2) = "Bearing " & GREEK_PHI & ".bear"
                s(1, t2) = System.Math.Round(1 / SC.F_Bearing, 3)
            End If

            If IncludeMSE Then
                t2 = t2 + 1
                s(0, t2) = "Bearing " & GREEK_PHI & ".bear.MSE"
                s(1, t2) = System.Math.Round(1 / SC.F_BearingMSE, 3)
            End If


            ' As in the Italian block, a word replaces the number when UseWallFS is False.
            t2 = t2 + 1
            s(0, t2) = "Used FS wall STR"
            If SC.UseWallFS Then
                s(1, t2) = SC.F_Wall
            Else
                s(1, t2) = "Service"
            End If


            If SC.AllowFSgeoUSER = False Then
                t2 = t2 + 1
                s(0, t2) = "Qskin anchors " & Chr(216) & ".q"
                ' The skin factor is inverted, so F_Qskin 1.25 shows as "0.8/ R_anchor".
                s(1, t2) = System.Math.Round(1 / SC.F_Qskin, 3) & "/ R_anchor"
            End If


            ' These rows have the same structure and count as the Italian nail rows, so the sizing
            ' holds in either language.
            If IncludeNailsB Then
                If ShowNailSkinB Then
                    t2 = t2 + 1
                    s(0, t2) = "Nails qS" & Chr(216) & ".qNails"
                    s(1, t2) = System.Math.Round(1 / SC.F_QskinNails, 3)
                End If
                If ShowNailSkinTestB Then
                    t2 = t2 + 1
                    s(0, t2) = "Nails qS(Tests) " & Chr(216) & ".qNails"
                    s(1, t2) = System.Math.Round(1 / SC.F_QskinNailsTests, 3)
                End If

                t2 = t2 + 1
                s(0, t2) = "Pressuremeter PL"
                s(1, t2) = SC.F_PL

                t2 = t2 + 1
                s(0, t2) = "tan(friction angle) nail mass"
                s(1, t2) = SC.F_FrNailM

                t2 = t2 + 1
                s(0, t2) = "Cohesion c' (nail mass)"
                s(1, t2) = SC.F_CnailM

                t2 = t2 + 1
                s(0, t2) = "Undrained Su (nail mass)"
                s(1, t2) = SC.F_SuNailM
            End If

        End If


        Dim LoadName As String = " "
        ' One row is written per load type, in list order, after all the factor rows. An empty
        ' list writes none.
        For Each Item As Integer In LOADTYPES
            t2 = t2 + 1
            Dim DL As Double, DLI As Double
            ' For each load type, this call supplies the maximum factor DL, the minimum DLI and
            ' the row label read back below.
            SetSoilCaseLoadFactors(Item, SC, DL, DLI, LoadName)
            s(0, t2) = LoadName
            ' Both values are rounded to 3 decimals, giving for example "Max= 1.25, Min= 0.9".
            s(1, t2) = "Max= " & CStr(System.Math.Round(DL, 3)) & ", Min= " & CStr(System.Math.Round(DLI, 3))


        Next


    End Sub


End Module
