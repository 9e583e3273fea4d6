' Builds two statistical summary tables for a wall analysis and draws each onto a supplied
' Graphics surface: one pools every stage, the other covers a single stage. Both subs walk each
' sample of the per-stage STAT arrays and, when springs are used, skip samples whose spring model
' failed. The kept samples are summed into averages of moment, shear, displacement, settlement and
' factor-of-safety values. Separately, each stage's STAT_ConfidenceParameters record feeds an
' envelope: the largest moment, shear and displacement, the most negative ones, and the smallest
' safety factors. Results fill a 5-column by 13-row string grid, CellText(column, row), which
' MODgraphs.DrawTableGR draws, and a note about failed samples is written below it. The sample
' count for every stage comes from stage 0, so each stage's STAT array must hold at least that
' many entries.
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Pools every kept sample of every stage into the averages and counts. The confidence column
    ''' takes the envelope across stages, one confidence record per stage. ST must hold at least one
    ''' stage. The caller owns g, MyFontTitle and MyFontCells, and this sub does not dispose them.
    ''' </summary>
    Public Sub DRAW_StatisticalSummaryTable(ByRef g As Graphics, ByRef ST As List(Of Stage), ShowSupportStats As Boolean, MyU As Integer, MyXo As Integer, MyYo As Integer, tempTitleADD As String, ByRef DS As DesignSection, ByVal MyFontTitle As Font, ByVal MyFontCells As Font)

        Dim iSt As Integer, iSp As Integer, iMax As Integer
        ' This Arial 10 font and black brush are used only for the note text below the table, and
        ' both are disposed at the end of the sub.
        Dim myFont As New System.Drawing.Font("Arial", 10, FontStyle.Regular)
        Dim SolidBrush1 As New SolidBrush(Color.Black)


        ' iMax is the last sample index of stage 0 and bounds the sample loop for every stage; an
        ' empty ST throws here.
        iMax = ST.Item(0).STAT.GetUpperBound(0)

        Dim FailureCount As Integer = 0
        ' The failure count reads stage 0 only, and the closing note reports it as a share of that
        ' stage's iMax + 1 samples. With springs off it stays 0 and no warning is drawn.
        If DS.UseSprings Then
            For iSp = 0 To iMax
                If ST.Item(0).STAT(iSp).SpringHasFailed Then
                    FailureCount += 1
                End If
            Next
        End If

        Dim Sdmax As Double, Sdmin As Double, Sdvmax As Double, Svmax As Double
        Dim SalphaPasMax As Double = 1000, SalphaProMax As Double = 1000, SalphaEmbedmax As Double = 1000
        Dim SalphaBasalmax As Double = 1000
        Dim salphaSlopemax As Double = 1000

        ' The confidence maxima and minima start at 0, the Double default. So the shown maximum is
        ' at least 0 and the shown minimum at most 0; for example, stage Mmin values of 5 and 3
        ' still leave SminC at 0.
        Dim SdmaxC As Double, SdminC As Double, SdvmaxC As Double, SVmaxC As Double
        Dim NsDvmaxC As Integer
        ' The confidence safety-factor minima are seeded with 1000 so the first Math.Min takes the
        ' stage value. For example, passive values of 1.8 and then 1.4 leave 1.4. The matching
        ' NsAlpha counters, not the seed, decide whether the cell shows N/C.
        Dim SalphaPasMaxC As Double = 1000, SalphaProMaxC As Double = 1000, SalphaEmbedmaxC As Double = 1000
        Dim NsAlphaPasC As Integer, NsAlphaProC As Integer, NsAlphaEMBEDC As Integer
        Dim SalphaBasalmaxC As Double = 1000, NsAlphaBasalC As Integer
        Dim salphaSlopemaxC As Double = 1000, NsAlphaSlopeC As Integer
        ' NsNo counts the samples kept across all stages and divides the moment, shear and
        ' horizontal displacement sums. NsNoC counts the stages whose confidence record did not
        ' fail and guards the confidence cells of rows 2 to 6.
        Dim NsNo As Integer, NsNoC As Integer
        Dim Smax As Double, Smin As Double, SmaxC As Double, SminC As Double
        ' The Avg_ variables hold running sums during the loops and become means only after the
        ' divisions that follow the loops.
        Dim Avg_dmax As Double, Avg_dmin As Double, Avg_Mmax As Double, Avg_Mmin As Double, Avg_Vmax As Double

        'This sub makes all needed calculations
        Dim CellText(4, 12) As String
        ' Each optional quantity has its own sum and count, because a sample adds to it only when
        ' its stage has that check switched on. A zero count later prints N/C instead of dividing.
        Dim Avg_dvmax As Double, NsNo_dvmax As Integer, Avg_FSEmbed As Double, NsNo_FSEmbed As Integer, Avg_FSPas As Double, NsNo_FSPas As Integer, Avg_FSPro As Double, NsNo_FSPro As Integer
        Dim AvgFSbasale As Double, NsNo_FSBasal As Integer
        Dim AvgFSSlopee As Double, NsNo_FSSlope As Integer

        ' The outer loop runs over stages and the inner loop over sample indices 0 to iMax. Each
        ' kept sample adds to the pooled sums, so a stage with more samples weighs more in the
        ' averages.
        For iSt = 0 To ST.Count - 1
            For iSp = 0 To iMax
                ' With springs in use, a failed sample is skipped entirely, so it adds to no sum
                ' and no count. Without springs, every sample is kept.
                If DS.UseSprings AndAlso ST.Item(iSt).STAT(iSp).SpringHasFailed Then 'Ignore stats for analysis
                Else
                    'All calculations that are executed for each stage but for all data were calculated above now calculated for one stage below
                    NsNo += 1
                    'find Max/Min (used in tables)
                    Smax = Math.Max(ST.Item(iSt).STAT(iSp).Mmax, Smax)
                    Smin = Math.Min(ST.Item(iSt).STAT(iSp).Mmin, Smin)
                    Sdmax = Math.Max(ST.Item(iSt).STAT(iSp).Dmax, Sdmax)
                    Sdmin = Math.Min(ST.Item(iSt).STAT(iSp).Dmin, Sdmin)
                    If ST.Item(iSt).SETTL_Calc Then Sdvmax = Math.Max(ST.Item(iSt).STAT(iSp).Dvmax, Sdvmax)
                    Svmax = Math.Max(Svmax, ST.Item(iSt).STAT(iSp).Vmax)

                    'Find Min/Max Factor of Safety:
                    If ST.Item(iSt).Use_FS_Embed Then SalphaEmbedmax = Math.Min(SalphaEmbedmax, ST.Item(iSt).STAT(iSp).FSembed)
                    If ST.Item(iSt).Use_FS_PAS Then SalphaPasMax = Math.Min(SalphaPasMax, ST.Item(iSt).STAT(iSp).FSpass)
                    If ST.Item(iSt).Use_FS_ROT Then SalphaProMax = Math.Min(SalphaProMax, ST.Item(iSt).STAT(iSp).FSrot)
                    If ST.Item(iSt).Calculate_BasalFS And ST.Item(iSt).FS_BasalIsCalculated Then SalphaBasalmax = Math.Min(SalphaBasalmax, ST.Item(iSt).STAT(iSp).FSbasal)
                    If ST.Item(iSt).AnalyzeSlopeStability And ST.Item(iSt).SlopeStabIsCalculated Then salphaSlopemax = Math.Min(salphaSlopemax, ST.Item(iSt).STAT(iSp).FSslope)

                    'Averages used in Calculation of standard deviation
                    Avg_dmax += ST.Item(iSt).STAT(iSp).Dmax
                    Avg_dmin += ST.Item(iSt).STAT(iSp).Dmin
                    Avg_Mmax += ST.Item(iSt).STAT(iSp).Mmax
                    Avg_Mmin += ST.Item(iSt).STAT(iSp).Mmin
                    Avg_Vmax += ST.Item(iSt).STAT(iSp).Vmax

                    'Averages
                    If ST.Item(iSt).SETTL_Calc Then
                        ' Each sum here is divided after the loops by its own count. For example,
                        ' settlements of 0.4 and 0.6 from samples of stages with SETTL_Calc give
                        ' an average of 0.5 with a count of 2.
                        Avg_dvmax += ST.Item(iSt).STAT(iSp).Dvmax
                        NsNo_dvmax += 1
                    End If
                    If ST.Item(iSt).Use_FS_Embed Then
                        Avg_FSEmbed += ST.Item(iSt).STAT(iSp).FSembed
                        NsNo_FSEmbed += 1
                    End If
                    If ST.Item(iSt).Use_FS_PAS Then
                        Avg_FSPas += ST.Item(iSt).STAT(iSp).FSpass
                        NsNo_FSPas += 1
                    End If
                    If ST.Item(iSt).Use_FS_ROT Then
                        Avg_FSPro += ST.Item(iSt).STAT(iSp).FSrot
                        NsNo_FSPro += 1
                    End If
                    ' Basal and slope values join the average only when the stage both requests
                    ' them and reports them as calculated. A check that was requested but not
                    ' computed leaves the count unchanged.
                    If ST.Item(iSt).Calculate_BasalFS And ST.Item(iSt).FS_BasalIsCalculated Then
                        AvgFSbasale += ST.Item(iSt).STAT(iSp).FSbasal
                        NsNo_FSBasal += 1
                    End If
                    If ST.Item(iSt).AnalyzeSlopeStability And ST.Item(iSt).SlopeStabIsCalculated Then
                        AvgFSSlopee += ST.Item(iSt).STAT(iSp).FSslope
                        NsNo_FSSlope += 1
                    End If
                End If
            Next iSp

            ' Confidence values are taken once per stage, not per sample. They are gated by the
            ' confidence record's own SpringHasFailed flag whether or not DS.UseSprings is set.
            If Not ST.Item(iSt).STAT_ConfidenceParameters.SpringHasFailed Then
                NsNoC += 1
                'find Max/Min (used in tables)
                SmaxC = Math.Max(ST.Item(iSt).STAT_ConfidenceParameters.Mmax, SmaxC)
                ' Across stages the confidence column keeps the largest positive moment and
                ' displacement and the most negative ones. For example, stage Dmin values of -1.2
                ' and -0.8 give SdminC = -1.2.
                SminC = Math.Min(ST.Item(iSt).STAT_ConfidenceParameters.Mmin, SminC)
                SdmaxC = Math.Max(ST.Item(iSt).STAT_ConfidenceParameters.Dmax, SdmaxC)
                SdminC = Math.Min(ST.Item(iSt).STAT_ConfidenceParameters.Dmin, SdminC)
                If ST.Item(iSt).SETTL_Calc Then
                    ' NsDvmaxC counts the stages with settlement, so the settlement confidence
                    ' cell can show N/C when no stage computed it.
                    NsDvmaxC += 1
                    SdvmaxC = Math.Max(ST.Item(iSt).STAT_ConfidenceParameters.Dvmax, SdvmaxC)
                End If
                SVmaxC = Math.Max(SVmaxC, ST.Item(iSt).STAT_ConfidenceParameters.Vmax)

                'Find Min/Max Factor of Safety:
                If ST.Item(iSt).Use_FS_Embed Then
                    ' Each safety-factor counter records that at least one stage supplied the
                    ' value, and the minimum across stages is the figure reported. For example,
                    ' passive confidence values of 1.6 and 1.3 give 1.3.
                    NsAlphaEMBEDC += 1
                    SalphaEmbedmaxC = Math.Min(SalphaEmbedmaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSembed)
                End If
                If ST.Item(iSt).Use_FS_PAS Then
                    NsAlphaPasC += 1
                    SalphaPasMaxC = Math.Min(SalphaPasMaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSpass)
                End If
                If ST.Item(iSt).Use_FS_ROT Then
                    NsAlphaProC += 1
                    SalphaProMaxC = Math.Min(SalphaProMaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSrot)
                End If
                If ST.Item(iSt).Calculate_BasalFS And ST.Item(iSt).FS_BasalIsCalculated Then
                    SalphaBasalmaxC = Math.Min(SalphaBasalmaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSbasal)
                    NsAlphaBasalC += 1
                End If
                If ST.Item(iSt).AnalyzeSlopeStability And ST.Item(iSt).SlopeStabIsCalculated Then
                    salphaSlopemaxC = Math.Min(salphaSlopemaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSslope)
                    NsAlphaSlopeC += 1
                End If

            End If
        Next
        ' Sums become means only when something was counted. Otherwise the sums stay 0 and the
        ' matching cells show N/C, so no division by zero occurs.
        If NsNo > 0 Then


            ' For example, three kept samples with Mmax of 10, 12 and 14 give Avg_Mmax = 36 / 3 =
            ' 12.
            Avg_Mmax /= NsNo
            Avg_Mmin /= NsNo
            Avg_dmax /= NsNo
            Avg_dmin /= NsNo
            Avg_Vmax /= NsNo

        End If
        If NsNo_dvmax > 0 Then
            Avg_dvmax /= NsNo_dvmax
        End If
        If NsNo_FSEmbed > 0 Then
            Avg_FSEmbed /= NsNo_FSEmbed
        End If
        If NsNo_FSPas > 0 Then
            Avg_FSPas /= NsNo_FSPas
        End If
        If NsNo_FSPro > 0 Then
            Avg_FSPro /= NsNo_FSPro
        End If
        If NsNo_FSBasal > 0 Then
            AvgFSbasale /= NsNo_FSBasal
        End If
        If NsNo_FSSlope > 0 Then
            AvgFSSlopee /= NsNo_FSSlope
        End If

        ' Rows 0 and 1 together form a two-line header for the five columns: parameter, units,
        ' average, confidence level and number of data points.
        CellText(0, 0) = "Parameter"
        CellText(1, 0) = "Units"
        CellText(2, 0) = "Average"
        CellText(3, 0) = "Confidence"
        CellText(4, 0) = "Number of"

        CellText(0, 1) = "Description"
        CellText(1, 1) = " - "
        CellText(2, 1) = "Value"
        ' The confidence level is DS.STAT_Confidence rounded to one decimal and shown as a
        ' percentage; for example, 95 gives "Level 95%".
        CellText(3, 1) = "Level " & Math.Round(DS.STAT_Confidence, 1) & "%"
        CellText(4, 1) = "Data"
        ' Rows 2 to 12 hold the eleven reported quantities, and the same row index is used below
        ' for their units, averages, confidence values and counts.
        CellText(0, 2) = "Max + Wall M"
        CellText(0, 3) = "Max - Wall M"
        CellText(0, 4) = "Max Shear V"
        CellText(0, 5) = "Max + Wall dx"
        CellText(0, 6) = "Max - Wall dx"
        CellText(0, 7) = "Max Settlement dv"
        CellText(0, 8) = "Toe FS Embedment"
        CellText(0, 9) = "Toe FS Passive"
        CellText(0, 10) = "Toe FS Rotation"
        CellText(0, 11) = "Basal FS Index"
        CellText(0, 12) = "Slope Stab. FS"
        'convert to selected Units

        Select Case MyU
            ' MyU picks the unit labels for rows 2 to 10: 1 for English, 2 for metric. Any other
            ' value leaves those unit cells unset.
            Case 1 'English
                CellText(1, 2) = "k-ft/ft"
                CellText(1, 3) = "k-ft/ft"
                CellText(1, 4) = "k/ft"
                CellText(1, 5) = "inch"
                CellText(1, 6) = "inch"
                CellText(1, 7) = "inch"
                CellText(1, 8) = " - "
                CellText(1, 9) = " - "
                CellText(1, 10) = " - "
            ' The metric branch uses cm where the English branch uses inch. The numbers in the
            ' table are used as stored in STAT, and this sub converts nothing.
            Case 2 'Metric
                CellText(1, 2) = "kN-m/m"
                CellText(1, 3) = "kN-m/m"
                CellText(1, 4) = "kN/m"
                CellText(1, 5) = "cm"
                CellText(1, 6) = "cm"
                CellText(1, 7) = "cm"
                CellText(1, 8) = " - "
                CellText(1, 9) = " - "
                CellText(1, 10) = " - "
        End Select
        ' Rows 11 and 12 are unitless under every unit choice, so they are set outside the Select.
        CellText(1, 11) = " - "
        CellText(1, 12) = " - "

        'average row
        If NsNo > 0 Then
            ' Numbers go into the String grid by implicit conversion. Forces and displacements are
            ' rounded to 2 decimals and safety factors to 3; for example, 12.3456 shows as 12.35
            ' and 1.23456 as 1.235.
            CellText(2, 2) = Math.Round(Avg_Mmax, 2)
            CellText(2, 3) = Math.Round(Avg_Mmin, 2)
            CellText(2, 4) = Math.Round(Avg_Vmax, 2)
            CellText(2, 5) = Math.Round(Avg_dmax, 2)
            CellText(2, 6) = Math.Round(Avg_dmin, 2)
        Else
            CellText(2, 2) = "N/C"
            CellText(2, 3) = "N/C"
            CellText(2, 4) = "N/C"
            CellText(2, 5) = "N/C"
            CellText(2, 6) = "N/C"
        End If

        ' Each optional row has its own count, so settlement can show N/C while the moments still
        ' show values.
        If NsNo_dvmax > 0 Then
            CellText(2, 7) = Math.Round(Avg_dvmax, 2)
        Else
            CellText(2, 7) = "N/C"
        End If
        If NsNo_FSEmbed > 0 Then
            CellText(2, 8) = Math.Round(Avg_FSEmbed, 3)
        Else
            CellText(2, 8) = "N/C"
        End If
        If NsNo_FSPas > 0 Then
            CellText(2, 9) = Math.Round(Avg_FSPas, 3)
        Else
            CellText(2, 9) = "N/C"
        End If
        If NsNo_FSPro > 0 Then
            CellText(2, 10) = Math.Round(Avg_FSPro, 3)
        Else
            CellText(2, 10) = "N/C"
        End If

        If NsNo_FSBasal > 0 Then
            CellText(2, 11) = Math.Round(AvgFSbasale, 3)
        Else
            CellText(2, 11) = "N/C"
        End If

        If NsNo_FSSlope > 0 Then
            CellText(2, 12) = Math.Round(AvgFSSlopee, 3)
        Else
            CellText(2, 12) = "N/C"
        End If
        'Confidence Value row
        If NsNoC > 0 Then
            ' The confidence column shows the envelope values built in the stage loop, not
            ' averages.
            CellText(3, 2) = Math.Round(SmaxC, 2)
            CellText(3, 3) = Math.Round(SminC, 2)
            CellText(3, 4) = Math.Round(SVmaxC, 2)
            CellText(3, 5) = Math.Round(SdmaxC, 2)
            CellText(3, 6) = Math.Round(SdminC, 2)
        Else
            CellText(3, 2) = "N/C"
            CellText(3, 3) = "N/C"
            CellText(3, 4) = "N/C"
            CellText(3, 5) = "N/C"
            CellText(3, 6) = "N/C"
        End If

        If NsDvmaxC > 0 Then
            CellText(3, 7) = Math.Round(SdvmaxC, 2)
        Else
            CellText(3, 7) = "N/C"
        End If
        ' A safety-factor cell shows the smallest confidence value seen, or N/C when no stage had
        ' that check enabled, so the 1000 seed is not shown in that case.
        If NsAlphaEMBEDC > 0 Then
            CellText(3, 8) = Math.Round(SalphaEmbedmaxC, 3)
        Else
            CellText(3, 8) = "N/C"
        End If
        If NsAlphaPasC > 0 Then
            CellText(3, 9) = Math.Round(SalphaPasMaxC, 3)
        Else
            CellText(3, 9) = "N/C"
        End If
        If NsAlphaProC > 0 Then
            CellText(3, 10) = Math.Round(SalphaProMaxC, 3)
        Else
            CellText(3, 10) = "N/C"
        End If
        If NsAlphaBasalC > 0 Then
            CellText(3, 11) = Math.Round(SalphaBasalmaxC, 3)
        Else
            CellText(3, 11) = "N/C"
        End If
        If NsAlphaSlopeC > 0 Then
            CellText(3, 12) = Math.Round(salphaSlopemaxC, 3)
        Else
            CellText(3, 12) = "N/C"
        End If
        'No of data points
        CellText(4, 2) = NsNo
        ' Rows 2 to 6 share NsNo because every kept sample adds to all five of them. The optional
        ' rows report their own counts, which can be smaller.
        CellText(4, 3) = NsNo
        CellText(4, 4) = NsNo
        CellText(4, 5) = NsNo
        CellText(4, 6) = NsNo
        CellText(4, 7) = NsNo_dvmax
        CellText(4, 8) = NsNo_FSEmbed
        CellText(4, 9) = NsNo_FSPas
        CellText(4, 10) = NsNo_FSPro
        CellText(4, 11) = NsNo_FSBasal
        CellText(4, 12) = NsNo_FSSlope

        ' The title ends with the caller's suffix tempTitleADD, and the table is drawn at MyXo,
        ' MyYo with the caller's fonts.
        Dim strtemp As String = "Statistical Analysis Results for All Stages " & tempTitleADD
        MODgraphs.DrawTableGR(g, True, 2, 10, 1, MyXo, MyYo, CellText, True, strtemp, 10, 640, MyFontTitle, MyFontCells, False)

        ' The note always starts with the N/C legend and adds a warning only when stage 0 had
        ' failed spring samples.
        strtemp = "Notes: N/C= Not Calculated"
        If FailureCount > 0 Then
            strtemp &= ControlChars.NewLine
            ' The share is the failures over iMax + 1 samples, rounded to one decimal; for
            ' example, 5 failures in 200 samples gives 2.5%.
            strtemp &= "Warning: Above Results do not include " & Math.Round(FailureCount * 100 / (iMax + 1), 1) & "% Model Failure" & ControlChars.NewLine
            strtemp &= "Where results could not be obtained."
        End If
        ' The note sits (12 + 1) * 20 + 30 = 290 units below MyYo, a figure derived from the
        ' grid's row upper bound.
        g.DrawString(strtemp, myFont, SolidBrush1, MyXo, MyYo + (CellText.GetUpperBound(1) + 1) * 20 + 30)
        ' Only the locally created font and brush are disposed, so the caller's Graphics and fonts
        ' remain usable afterwards.
        myFont.Dispose()
        SolidBrush1.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the same computation for the stage at index MyN. The samples of ST(MyN) give the
    ''' averages and counts, and that stage's single confidence record fills the confidence column,
    ''' so each confidence counter ends at 0 or 1. Unit labels come from the project's unit strings
    ''' rather than a unit code, and the title names MyN.
    ''' </summary>
    Public Sub DRAW_StatisticalSummaryTableStage(ByVal MyN As Integer, ByRef g As Graphics, ByRef ST As List(Of Stage), ShowSupportStats As Boolean, MyU As Integer, MyXo As Integer, MyYo As Integer, tempTitleADD As String, ByRef DS As DesignSection, ByVal MyFontTitle As Font, ByVal MyFontCells As Font)

        Dim iSt As Integer, iSp As Integer, iMax As Integer
        Dim myFont As New System.Drawing.Font("Arial", 10, FontStyle.Regular)
        Dim SolidBrush1 As New SolidBrush(Color.Black)


        ' iMax still comes from stage 0, so ST(MyN).STAT must hold at least iMax + 1 entries, and
        ' ST must not be empty.
        iMax = ST.Item(0).STAT.GetUpperBound(0)

        Dim FailureCount As Integer = 0
        ' FailureCount reads stage 0's samples even when MyN selects another stage, so the warning
        ' percentage describes stage 0.
        If DS.UseSprings Then
            For iSp = 0 To iMax
                If ST.Item(0).STAT(iSp).SpringHasFailed Then
                    FailureCount += 1
                End If
            Next
        End If

        Dim Sdmax As Double, Sdmin As Double, Sdvmax As Double, Svmax As Double
        Dim SalphaPasMax As Double = 1000, SalphaProMax As Double = 1000, SalphaEmbedmax As Double = 1000
        Dim SalphaBasalmax As Double = 1000
        Dim salphaSlopemax As Double = 1000

        Dim SdmaxC As Double, SdminC As Double, SdvmaxC As Double, SVmaxC As Double
        Dim NsDvmaxC As Integer
        Dim SalphaPasMaxC As Double = 1000, SalphaProMaxC As Double = 1000, SalphaEmbedmaxC As Double = 1000
        Dim NsAlphaPasC As Integer, NsAlphaProC As Integer, NsAlphaEMBEDC As Integer
        Dim SalphaBasalmaxC As Double = 1000, NsAlphaBasalC As Integer
        Dim salphaSlopemaxC As Double = 1000, NsAlphaSlopeC As Integer
        Dim NsNo As Integer, NsNoC As Integer
        Dim Smax As Double, Smin As Double, SmaxC As Double, SminC As Double
        Dim Avg_dmax As Double, Avg_dmin As Double, Avg_Mmax As Double, Avg_Mmin As Double, Avg_Vmax As Double

        'This sub makes all needed calculations
        Dim CellText(4, 12) As String
        Dim Avg_dvmax As Double, NsNo_dvmax As Integer, Avg_FSEmbed As Double, NsNo_FSEmbed As Integer, Avg_FSPas As Double, NsNo_FSPas As Integer, Avg_FSPro As Double, NsNo_FSPro As Integer
        Dim AvgFSbasale As Double, NsNo_FSBasal As Integer
        Dim AvgFSSlopee As Double, NsNo_FSSlope As Integer
        ' MyN is used directly as a zero-based index into ST; a value outside 0 to ST.Count - 1
        ' throws when the stage is read.
        iSt = MyN

        For iSp = 0 To iMax
            ' The skip rule matches the pooled table: failed samples are dropped only when springs
            ' are used.
            If DS.UseSprings AndAlso ST.Item(iSt).STAT(iSp).SpringHasFailed Then 'Ignore stats for analysis
            Else
                'All calculations that are executed for each stage but for all data were calculated above now calculated for one stage below
                NsNo += 1
                'find Max/Min (used in tables)
                Smax = Math.Max(ST.Item(iSt).STAT(iSp).Mmax, Smax)
                Smin = Math.Min(ST.Item(iSt).STAT(iSp).Mmin, Smin)
                Sdmax = Math.Max(ST.Item(iSt).STAT(iSp).Dmax, Sdmax)
                Sdmin = Math.Min(ST.Item(iSt).STAT(iSp).Dmin, Sdmin)
                If ST.Item(iSt).SETTL_Calc Then Sdvmax = Math.Max(ST.Item(iSt).STAT(iSp).Dvmax, Sdvmax)
                Svmax = Math.Max(Svmax, ST.Item(iSt).STAT(iSp).Vmax)

                'Find Min/Max Factor of Safety:
                If ST.Item(iSt).Use_FS_Embed Then SalphaEmbedmax = Math.Min(SalphaEmbedmax, ST.Item(iSt).STAT(iSp).FSembed)
                If ST.Item(iSt).Use_FS_PAS Then SalphaPasMax = Math.Min(SalphaPasMax, ST.Item(iSt).STAT(iSp).FSpass)
                If ST.Item(iSt).Use_FS_ROT Then SalphaProMax = Math.Min(SalphaProMax, ST.Item(iSt).STAT(iSp).FSrot)
                If ST.Item(iSt).Calculate_BasalFS And ST.Item(iSt).FS_BasalIsCalculated Then SalphaBasalmax = Math.Min(SalphaBasalmax, ST.Item(iSt).STAT(iSp).FSbasal)
                If ST.Item(iSt).AnalyzeSlopeStability And ST.Item(iSt).SlopeStabIsCalculated Then salphaSlopemax = Math.Min(salphaSlopemax, ST.Item(iSt).STAT(iSp).FSslope)

                'Averages used in Calculation of standard deviation
                Avg_dmax += ST.Item(iSt).STAT(iSp).Dmax
                Avg_dmin += ST.Item(iSt).STAT(iSp).Dmin
                Avg_Mmax += ST.Item(iSt).STAT(iSp).Mmax
                Avg_Mmin += ST.Item(iSt).STAT(iSp).Mmin
                Avg_Vmax += ST.Item(iSt).STAT(iSp).Vmax

                'Averages
                If ST.Item(iSt).SETTL_Calc Then
                    Avg_dvmax += ST.Item(iSt).STAT(iSp).Dvmax
                    NsNo_dvmax += 1
                End If
                If ST.Item(iSt).Use_FS_Embed Then
                    Avg_FSEmbed += ST.Item(iSt).STAT(iSp).FSembed
                    NsNo_FSEmbed += 1
                End If
                If ST.Item(iSt).Use_FS_PAS Then
                    Avg_FSPas += ST.Item(iSt).STAT(iSp).FSpass
                    NsNo_FSPas += 1
                End If
                If ST.Item(iSt).Use_FS_ROT Then
                    Avg_FSPro += ST.Item(iSt).STAT(iSp).FSrot
                    NsNo_FSPro += 1
                End If
                If ST.Item(iSt).Calculate_BasalFS And ST.Item(iSt).FS_BasalIsCalculated Then
                    AvgFSbasale += ST.Item(iSt).STAT(iSp).FSbasal
                    NsNo_FSBasal += 1
                End If
                If ST.Item(iSt).AnalyzeSlopeStability And ST.Item(iSt).SlopeStabIsCalculated Then
                    AvgFSSlopee += ST.Item(iSt).STAT(iSp).FSslope
                    NsNo_FSSlope += 1
                End If
            End If
        Next iSp
        'Confidence Values
        If Not ST.Item(iSt).STAT_ConfidenceParameters.SpringHasFailed Then
            ' With one stage the confidence counters become 1 or stay 0, so each confidence cell
            ' shows either that stage's value or N/C. The comparison against the zero start values
            ' still applies; for example, a positive confidence Dmin of 0.3 shows as 0.
            NsNoC += 1
            'find Max/Min (used in tables)
            SmaxC = Math.Max(ST.Item(iSt).STAT_ConfidenceParameters.Mmax, SmaxC)
            SminC = Math.Min(ST.Item(iSt).STAT_ConfidenceParameters.Mmin, SminC)
            SdmaxC = Math.Max(ST.Item(iSt).STAT_ConfidenceParameters.Dmax, SdmaxC)
            SdminC = Math.Min(ST.Item(iSt).STAT_ConfidenceParameters.Dmin, SdminC)
            If ST.Item(iSt).SETTL_Calc Then
                NsDvmaxC += 1
                SdvmaxC = Math.Max(ST.Item(iSt).STAT_ConfidenceParameters.Dvmax, SdvmaxC)
            End If
            SVmaxC = Math.Max(SVmaxC, ST.Item(iSt).STAT_ConfidenceParameters.Vmax)

            'Find Min/Max Factor of Safety:
            If ST.Item(iSt).Use_FS_Embed Then
                NsAlphaEMBEDC += 1
                SalphaEmbedmaxC = Math.Min(SalphaEmbedmaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSembed)
            End If
            If ST.Item(iSt).Use_FS_PAS Then
                NsAlphaPasC += 1
                SalphaPasMaxC = Math.Min(SalphaPasMaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSpass)
            End If
            If ST.Item(iSt).Use_FS_ROT Then
                NsAlphaProC += 1
                SalphaProMaxC = Math.Min(SalphaProMaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSrot)
            End If
            If ST.Item(iSt).Calculate_BasalFS And ST.Item(iSt).FS_BasalIsCalculated Then
                SalphaBasalmaxC = Math.Min(SalphaBasalmaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSbasal)
                NsAlphaBasalC += 1
            End If
            If ST.Item(iSt).AnalyzeSlopeStability And ST.Item(iSt).SlopeStabIsCalculated Then
                salphaSlopemaxC = Math.Min(salphaSlopemaxC, ST.Item(iSt).STAT_ConfidenceParameters.FSslope)
                NsAlphaSlopeC += 1
            End If
        End If

        ' The divisions are guarded by the counts as in the pooled table; here NsNo is at most
        ' iMax + 1.
        If NsNo > 0 Then


            Avg_Mmax /= NsNo
            Avg_Mmin /= NsNo
            Avg_dmax /= NsNo
            Avg_dmin /= NsNo
            Avg_Vmax /= NsNo

        End If
        If NsNo_dvmax > 0 Then
            Avg_dvmax /= NsNo_dvmax
        End If
        If NsNo_FSEmbed > 0 Then
            Avg_FSEmbed /= NsNo_FSEmbed
        End If
        If NsNo_FSPas > 0 Then
            Avg_FSPas /= NsNo_FSPas
        End If
        If NsNo_FSPro > 0 Then
            Avg_FSPro /= NsNo_FSPro
        End If
        If NsNo_FSBasal > 0 Then
            AvgFSbasale /= NsNo_FSBasal
        End If
        If NsNo_FSSlope > 0 Then
            AvgFSSlopee /= NsNo_FSSlope
        End If

        CellText(0, 0) = "Parameter"
        CellText(1, 0) = "Units"
        CellText(2, 0) = "Average"
        CellText(3, 0) = "Confidence"
        CellText(4, 0) = "Number of"

        CellText(0, 1) = "Description"
        CellText(1, 1) = " - "
        CellText(2, 1) = "Value"
        CellText(3, 1) = "Level " & Math.Round(DS.STAT_Confidence, 1) & "%"
        CellText(4, 1) = "Data"
        CellText(0, 2) = "Max + Wall M"
        CellText(0, 3) = "Max - Wall M"
        CellText(0, 4) = "Max Shear V"
        CellText(0, 5) = "Max + Wall dx"
        CellText(0, 6) = "Max - Wall dx"
        CellText(0, 7) = "Max Settlement dv"
        CellText(0, 8) = "Toe FS Embedment"
        CellText(0, 9) = "Toe FS Passive"
        CellText(0, 10) = "Toe FS Rotation"
        CellText(0, 11) = "Basal FS Index"
        CellText(0, 12) = "Slope Stab. FS"
        ' Unit labels are built from DS.ProjectInfo strings. For example, UnitF "kN" and UnitL "m"
        ' give "kN-m/m" for moment and "kN/m" for shear, and the displacement rows use UnitD as
        ' given.
        CellText(1, 2) = DS.ProjectInfo.UnitF & "-" & DS.ProjectInfo.UnitL & "/" & DS.ProjectInfo.UnitL
        CellText(1, 3) = DS.ProjectInfo.UnitF & "-" & DS.ProjectInfo.UnitL & "/" & DS.ProjectInfo.UnitL
        CellText(1, 4) = DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL
        CellText(1, 5) = DS.ProjectInfo.UnitD
        CellText(1, 6) = DS.ProjectInfo.UnitD
        CellText(1, 7) = DS.ProjectInfo.UnitD
        CellText(1, 8) = " - "
        CellText(1, 9) = " - "
        CellText(1, 10) = " - "
        CellText(1, 11) = " - "
        CellText(1, 12) = " - "

        'average row
        If NsNo > 0 Then
            ' The rounding matches the pooled table: 2 decimals for forces and displacements, 3
            ' for safety factors.
            CellText(2, 2) = Math.Round(Avg_Mmax, 2)
            CellText(2, 3) = Math.Round(Avg_Mmin, 2)
            CellText(2, 4) = Math.Round(Avg_Vmax, 2)
            CellText(2, 5) = Math.Round(Avg_dmax, 2)
            CellText(2, 6) = Math.Round(Avg_dmin, 2)
        Else
            CellText(2, 2) = "N/C"
            CellText(2, 3) = "N/C"
            CellText(2, 4) = "N/C"
            CellText(2, 5) = "N/C"
            CellText(2, 6) = "N/C"
        End If

        If NsNo_dvmax > 0 Then
            CellText(2, 7) = Math.Round(Avg_dvmax, 2)
        Else
            CellText(2, 7) = "N/C"
        End If
        If NsNo_FSEmbed > 0 Then
            CellText(2, 8) = Math.Round(Avg_FSEmbed, 3)
        Else
            CellText(2, 8) = "N/C"
        End If
        If NsNo_FSPas > 0 Then
            CellText(2, 9) = Math.Round(Avg_FSPas, 3)
        Else
            CellText(2, 9) = "N/C"
        End If
        If NsNo_FSPro > 0 Then
            CellText(2, 10) = Math.Round(Avg_FSPro, 3)
        Else
            CellText(2, 10) = "N/C"
        End If

        If NsNo_FSBasal > 0 Then
            CellText(2, 11) = Math.Round(AvgFSbasale, 3)
        Else
            CellText(2, 11) = "N/C"
        End If

        If NsNo_FSSlope > 0 Then
            CellText(2, 12) = Math.Round(AvgFSSlopee, 3)
        Else
            CellText(2, 12) = "N/C"
        End If
        'Confidence Value row
        If NsNoC > 0 Then
            ' These cells hold the single stage's confidence values after the comparisons against
            ' the zero start values and the 1000 seeds.
            CellText(3, 2) = Math.Round(SmaxC, 2)
            CellText(3, 3) = Math.Round(SminC, 2)
            CellText(3, 4) = Math.Round(SVmaxC, 2)
            CellText(3, 5) = Math.Round(SdmaxC, 2)
            CellText(3, 6) = Math.Round(SdminC, 2)
        Else
            CellText(3, 2) = "N/C"
            CellText(3, 3) = "N/C"
            CellText(3, 4) = "N/C"
            CellText(3, 5) = "N/C"
            CellText(3, 6) = "N/C"
        End If

        If NsDvmaxC > 0 Then
            CellText(3, 7) = Math.Round(SdvmaxC, 2)
        Else
            CellText(3, 7) = "N/C"
        End If
        If NsAlphaEMBEDC > 0 Then
            CellText(3, 8) = Math.Round(SalphaEmbedmaxC, 3)
        Else
            CellText(3, 8) = "N/C"
        End If
        If NsAlphaPasC > 0 Then
            CellText(3, 9) = Math.Round(SalphaPasMaxC, 3)
        Else
            CellText(3, 9) = "N/C"
        End If
        If NsAlphaProC > 0 Then
            CellText(3, 10) = Math.Round(SalphaProMaxC, 3)
        Else
            CellText(3, 10) = "N/C"
        End If
        If NsAlphaBasalC > 0 Then
            CellText(3, 11) = Math.Round(SalphaBasalmaxC, 3)
        Else
            CellText(3, 11) = "N/C"
        End If
        If NsAlphaSlopeC > 0 Then
            CellText(3, 12) = Math.Round(salphaSlopemaxC, 3)
        Else
            CellText(3, 12) = "N/C"
        End If
        'No of data points
        CellText(4, 2) = NsNo
        ' Rows 2 to 6 share NsNo, while the optional rows show how many samples of this stage had
        ' each check enabled.
        CellText(4, 3) = NsNo
        CellText(4, 4) = NsNo
        CellText(4, 5) = NsNo
        CellText(4, 6) = NsNo
        CellText(4, 7) = NsNo_dvmax
        CellText(4, 8) = NsNo_FSEmbed
        CellText(4, 9) = NsNo_FSPas
        CellText(4, 10) = NsNo_FSPro
        CellText(4, 11) = NsNo_FSBasal
        CellText(4, 12) = NsNo_FSSlope
        ' MyN appears in the title exactly as passed, followed by a space and tempTitleADD; for
        ' example, MyN 2 gives "Statistical Analysis Results for Stage 2 " followed by the suffix.
        Dim strtemp As String = "Statistical Analysis Results for Stage " & MyN & " " & tempTitleADD
        MODgraphs.DrawTableGR(g, True, 2, 12, 1, MyXo, MyYo, CellText, True, strtemp, 10, 640, MyFontTitle, MyFontCells, False)

        strtemp = "Notes: N/C= Not Calculated"
        If FailureCount > 0 Then
            strtemp &= ControlChars.NewLine
            ' The percentage uses stage 0's samples; for example, 3 failures out of 60 gives 5%.
            strtemp &= "Warning: Above Results do not include " & Math.Round(FailureCount * 100 / (iMax + 1), 1) & "% Model Failure" & ControlChars.NewLine
            strtemp &= "Where results could not be obtained."
        End If
        ' As in the pooled table, the note is drawn 290 units below MyYo.
        g.DrawString(strtemp, myFont, SolidBrush1, MyXo, MyYo + (CellText.GetUpperBound(1) + 1) * 20 + 30)
        ' Only the local font and brush are released here, and the caller keeps ownership of g and
        ' the passed fonts.
        myFont.Dispose()
        SolidBrush1.Dispose()
    End Sub

End Module
