' Reads a tab-delimited CPT log into the shared Samples array, converts its depths and stresses to
' the project's unit system, derives stresses by iteration, and draws an SBTn strip beside a
' design section. Import reads a header row of column names, then a row of unit labels, then data
' rows; each accepted row becomes a sample that starts where the previous one ended, and
' ConvertUnitsGeneralTab rescales every recognised column in place once all rows are in.
' ProcessProperties expects converted depths: it seeds unit weights, computes water pressure and
' total and effective vertical stress, repeats point processing until the deepest total stress
' settles, and then records the extreme readings. The class-level fields Samples, WaterDepth,
' Test_Depth and the Max/Min values are shared by all of these steps.
Imports System.Drawing.Drawing2D
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODgraphs

Partial Module MOD_ImportCPT

    Partial Public Class CPTlog

        ''' <summary>
        ''' Maps a unit label, with brackets removed, to the stress code ConvertPressure uses: 0
        ''' kPa, 1 tsf, 2 ksf, 3 psi, 4 MPa. For example, "(ksf)" becomes "ksf" and returns 2.
        ''' Matching is case-sensitive, so a label not listed, such as "Ksf", returns the default 1.
        ''' Length labels return 5 or 6.
        ''' </summary>
        Private Function ReturnUnitStress(ByRef s1 As String) As Integer
            Dim UnitStress As Integer = 1 'def tsf
            Dim s As String = s1.Replace("(", "")
            s = s.Replace(")", "")
            Select Case s
                Case "tsf", "TSF" : UnitStress = 1
                Case "ksf", "KSF" : UnitStress = 2
                Case "psi", "PSI" : UnitStress = 3
                Case "kPa", "KPA", "KPa" : UnitStress = 0
                Case "MPa", "MPA", "Mpa" : UnitStress = 4
                Case "m", "meters", "M" : UnitStress = 6
                Case "ft", "FT", "feet" : UnitStress = 5
            End Select
            Return UnitStress
        End Function
        ''' <summary>
        ''' Maps a length label, with brackets removed, to ConvertLength's codes: 0 for metres and 1
        ''' for feet. Any label not listed, including upper-case "M" or "FT", returns the default 1.
        ''' </summary>
        Private Function ReturnUnitLength(ByRef s1 As String) As Integer
            Dim UnitLength As Integer = 1 'def ft
            Dim s As String = s1.Replace("(", "")
            s = s.Replace(")", "")
            Select Case s
                Case "metres", "m", "meter", "meters" : UnitLength = 0
                Case "ft", "feet" : UnitLength = 1
            End Select
            Return UnitLength
        End Function
        ''' <summary>
        ''' The file number must already be open and positioned at the header line. The next line is
        ''' read as unit labels, and every later non-empty line is read as data. Values stay in file
        ''' units until the conversion at the end.
        ''' </summary>
        Public Sub ImportGeneralTab(ByRef nfile As Integer, ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim LineIn As String
            Const DEPTH As Integer = 0
            Const Qt As Integer = 1
            Const FS As Integer = 2
            Const U2 As Integer = 3
            Const QC As Integer = 4

            'first read the header line to identify columns
            Dim tmp() As String = LineInput(nfile).Split(vbTab)

            ' The unit row is indexed with the header's count, so it must have at least as many
            ' tab-separated fields as the header.
            Dim nSubLength As Integer = tmp.GetUpperBound(0)
            Dim TYPindex(nSubLength) As Integer
            Dim UNINDEX(nSubLength) As Integer

            For i As Integer = 0 To nSubLength
                Select Case tmp(i).ToUpper
                    ' A header that matches no case is marked -1, and its column is not
                    ' converted.
                    Case "DEPTH" : TYPindex(i) = DEPTH
                    Case "QT" : TYPindex(i) = Qt
                    Case "QC" : TYPindex(i) = QC
                    Case "FS" : TYPindex(i) = FS
                    Case "U", "U2", "WATER" : TYPindex(i) = U2
                    Case Else : TYPindex(i) = -1
                End Select
            Next i
            ' Depth is taken as metres (0) only when its label's first character is M; any other
            ' label gives feet (1).
            tmp = LineInput(nfile).Split(vbTab)
            For i As Integer = 0 To nSubLength
                Select Case TYPindex(i)
                    Case DEPTH
                        If tmp(i).ToUpper.StartsWith("M") = True Then
                            UNINDEX(i) = 0
                        Else
                            UNINDEX(i) = 1
                        End If
                    ' Columns marked -1 get no unit code and keep 0 in UNINDEX, but the conversion
                    ' step skips them.
                    Case Qt, QC, FS, U2
                        UNINDEX(i) = ReturnUnitStress(tmp(i))
                End Select
            Next i

            ' Holds the index of the newest sample, which lets each new sample link to the one
            ' before it.
            Dim nLength As Integer = -1

            Do While EOF(nfile) = False
                LineIn = LineInput(nfile)
                If LineIn.Length > 0 Then
                    tmp = LineIn.Split(vbTab)
                    ' A sample is added and filled only when the line has as many fields as
                    ' the header.
                    If tmp.GetUpperBound(0) = TYPindex.GetUpperBound(0) Then
                        AddCPTlogPoint()
                        nLength = Samples.GetUpperBound(0)
                        ReadTabFile(tmp, Samples(nLength), TYPindex)
                        ' From the second sample on, StartDepth is the previous EndDepth, so each
                        ' sample's thickness is the gap between two consecutive depth readings.
                        If nLength > 0 Then
                            Samples(nLength).StartDepth = Samples(nLength - 1).EndDepth
                        End If
                    End If
                End If
            Loop

            ' Runs once, after every row is read, because it walks the whole Samples array once
            ' per recognised column.
            ConvertUnitsGeneralTab(TYPindex, UNINDEX, MyI)
        End Sub
        ''' <summary>
        ''' Converts each recognised column of every sample in place, from the per-column codes in
        ''' MyUN to the target units. The targets are feet and ksf unless the project uses the kPa
        ''' SI system, which gives metres and kPa; the other listed systems keep the defaults. A
        ''' second call would convert the values again.
        ''' </summary>
        Public Sub ConvertUnitsGeneralTab(ByRef MyTYP() As Integer, ByRef MyUN() As Integer, ByRef MyI As MODprojectInfo.ProjectInformation)

            Const DEPTH As Integer = 0
            Const Qt As Integer = 1
            Const FS As Integer = 2
            Const U2 As Integer = 3
            Const QC As Integer = 4

            Dim UnitLength As Integer = 1 'ft
            Dim UnitStress As Integer = 2 'ksf
            Dim UnitStressFS As Integer
            Dim UnitStressU As Integer = 2 'ksf

            Select Case MyI.UnitSystem 'set for the 3 basic units in kPa
                Case SI.SI_N_m_kPa_C_kN : UnitLength = 0 : UnitStress = 0 : UnitStressU = 0
                Case SI.SI_N_m_MPa_C_kN ' define kN and m
                Case SI.SI_N_mm_MPa_C : 'define N mm Mpa
                Case SI.FPS_Lbf_ft_ksf_F_kip
                Case SI.FPS_Lbf_ft_psf_F_lb
            End Select

            ' Sleeve friction uses the same target unit as qt and qc.
            UnitStressFS = UnitStress

            For i As Integer = 0 To MyTYP.GetUpperBound(0)
                Select Case MyTYP(i)
                    ' Both ends of each depth are converted. StartDepth was copied from the
                    ' previous EndDepth while still in file units.
                    Case DEPTH
                        For j As Integer = 0 To Samples.GetUpperBound(0)
                            Samples(j).StartDepth = ConvertLength(Samples(j).StartDepth, MyUN(i), UnitLength)
                            Samples(j).EndDepth = ConvertLength(Samples(j).EndDepth, MyUN(i), UnitLength)
                        Next j
                    Case Qt
                        For j As Integer = 0 To Samples.GetUpperBound(0)
                            Samples(j).MyData.qt = ConvertPressure(Samples(j).MyData.qt, MyUN(i), UnitStress)
                        Next j
                    Case FS
                        For j As Integer = 0 To Samples.GetUpperBound(0)
                            Samples(j).MyData.fs = ConvertPressure(Samples(j).MyData.fs, MyUN(i), UnitStressFS)
                        Next j
                    Case U2
                        For j As Integer = 0 To Samples.GetUpperBound(0)
                            Samples(j).MyData.u2 = ConvertPressure(Samples(j).MyData.u2, MyUN(i), UnitStressU)
                        Next j
                    Case QC
                        For j As Integer = 0 To Samples.GetUpperBound(0)
                            Samples(j).MyData.qc = ConvertPressure(Samples(j).MyData.qc, MyUN(i), UnitStress)
                        Next j
                End Select
            Next i
        End Sub
        ''' <summary>
        ''' Does the same conversion with one unit code per quantity instead of one per column. Here
        ''' qt and qc share Unit_Qc, and all four quantities are converted for every sample.
        ''' </summary>
        Public Sub ConvertUnitsFromImportToLocal(ByVal Unit_D As Integer, ByVal Unit_Qc As Integer, ByVal Unit_fs As Integer, ByVal Unit_u2 As Integer,
                                                 ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim UnitLength As Integer = 1 'ft
            Dim UnitStressQt As Integer = 2 'ksf
            Dim UnitStressFS As Integer
            Dim UnitStressU As Integer = 2 'ksf

            Select Case MyI.UnitSystem 'set for the 3 basic units in kPa
                Case SI.SI_N_m_kPa_C_kN : UnitLength = 0 : UnitStressQt = 0 : UnitStressU = 0
                Case SI.SI_N_m_MPa_C_kN ' define kN and m
                Case SI.SI_N_mm_MPa_C : 'define N mm Mpa
                Case SI.FPS_Lbf_ft_ksf_F_kip
                Case SI.FPS_Lbf_ft_psf_F_lb
            End Select
            UnitStressFS = UnitStressQt

            For j As Integer = 0 To Samples.GetUpperBound(0)
                Samples(j).StartDepth = ConvertLength(Samples(j).StartDepth, Unit_D, UnitLength)
                Samples(j).EndDepth = ConvertLength(Samples(j).EndDepth, Unit_D, UnitLength)

                Samples(j).MyData.qt = ConvertPressure(Samples(j).MyData.qt, Unit_Qc, UnitStressQt)
                Samples(j).MyData.qc = ConvertPressure(Samples(j).MyData.qc, Unit_Qc, UnitStressQt)
                Samples(j).MyData.fs = ConvertPressure(Samples(j).MyData.fs, Unit_fs, UnitStressFS)
                Samples(j).MyData.u2 = ConvertPressure(Samples(j).MyData.u2, Unit_u2, UnitStressU)
            Next j
        End Sub
        ''' <summary>
        ''' Scales through metres: a1 is metres per input unit and a2 is metres per output unit. For
        ''' example, 10 ft to m gives 10 × 0.3048 / 1 = 3.048. A code other than 0 or 1 leaves its
        ''' factor at 0.
        ''' </summary>
        Public Shared Function ConvertLength(ByVal L1 As Double, ByRef U1 As Integer, ByRef U2 As Integer) As Double
            Dim Lout As Double = L1
            Dim a1 As Double
            Dim a2 As Double
            Select Case U1
                Case 0 : a1 = 1.0R
                Case 1 : a1 = 0.3048R
            End Select
            Select Case U2
                Case 0 : a2 = 1.0R
                Case 1 : a2 = 0.3048R
            End Select
            Lout *= a1 / a2
            Return Lout
        End Function
        ''' <summary>
        ''' Scales through kPa: a1 is kPa per input unit and a2 is kPa per output unit. For example,
        ''' 2 tsf to ksf gives 2 × 95.7605 / 47.88025888897925 ≈ 4.0.
        ''' </summary>
        Public Shared Function ConvertPressure(ByVal P1 As Double, ByRef U1 As Integer, ByRef U2 As Integer) As Double
            Dim Pout As Double = P1
            Dim a1 As Double
            Dim a2 As Double
            Select Case U1
                Case 0 : a1 = 1.0R                              'kpa
                Case 2 : a1 = 47.88025888897925R                'ksf
                Case 3 : a1 = 6.89475729R                       'psi
                Case 1 : a1 = 95.7605R                          'tsf
                Case 4 : a1 = 1000.0R                           'Mpa
            End Select
            Select Case U2
                Case 0 : a2 = 1.0R                              'kpa
                Case 2 : a2 = 47.88025888897925R                'ksf
                Case 3 : a2 = 6.89475729R                       'psi
                Case 1 : a2 = 95.7605R                          'tsf
                Case 4 : a2 = 1000.0R                           'Mpa
            End Select
            Pout *= a1 / a2
            Return Pout
        End Function
        ''' <summary>
        ''' Needs at least two samples, otherwise only the maxima are updated. Each pass recomputes
        ''' every point's properties and then the stresses. The loop stops once the deepest total
        ''' stress changes from the previous pass by less than 2% of the first estimate, or after
        ''' 30 passes.
        ''' </summary>
        Public Sub ProcessProperties(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef gammaW As Double)
            Dim dz As Double
            Dim gammaSat As Double
            Dim SVt1 As Double
            Dim SVt2 As Double
            Dim Eps As Double
            Dim nTrys As Integer
            Dim nIterations As Integer

            If Samples.GetUpperBound(0) >= 1 Then
                ' This water weight, scaled by ConvG, is passed to CalcTotalVerticalStress. That
                ' method uses it only for water lying above the first sample, when WaterDepth is
                ' negative.
                gammaSat = gammaW * MyI.ConvG
                dz = 0.02
                ' Every sample starts at 1.9 times the water unit weight, so the first stress
                ' profile can be built before any point has been processed.
                AssignInitalGammas(gammaW, 1.9)
                ' Water pressure depends only on depths and WaterDepth, so it is computed once,
                ' outside the loop.
                CalcWaterPress(gammaW, MyI)
                CalcTotalVerticalStress(MyI, gammaSat)
                CalcEffectVerticalStress(MyI)
                SVt1 = Samples(Samples.GetUpperBound(0)).SVt
                ' The tolerance is 2% of the first deepest total stress, and SVt1 then holds
                ' the previous pass. For example, an SVt1 of 400 allows a difference of 8.
                Eps = SVt1 * dz
                nTrys = 30

                Do
                    nIterations += 1
                    ' Each pass reprocesses the points with the current stresses, then rebuilds
                    ' the stresses from the results.
                    ProcessCPTpoints(MyI, gammaW)
                    CalcTotalVerticalStress(MyI, gammaSat)
                    CalcEffectVerticalStress(MyI)
                    SVt2 = Samples(Samples.GetUpperBound(0)).SVt

                    ' The pass limit is checked before the tolerance, so if the loop stops on the
                    ' 30th pass, Test_Depth is not set.
                    If nIterations >= nTrys Then Exit Do

                    If VAL_IsWithinTolerance(SVt1, SVt2, Eps) Then
                        Test_Depth = Samples(Samples.GetUpperBound(0)).EndDepth
                        Exit Do
                    End If
                    SVt1 = SVt2
                Loop
            End If
            ' These extremes are computed even when there are too few samples to iterate.
            Maxfs = ReturnMaxfs()
            Maxqt = ReturnMaxqt()
            MaxU = ReturnMaxu()
            MinU = ReturnMinu()
        End Sub
        ''' <summary>
        ''' Total stress accumulates downward: each sample adds thickness × MeanGamma × ConvG to the
        ''' value of the sample above. For example, a 0.05 thickness with MeanGamma 19 and ConvG 1
        ''' adds 0.95. With fewer than two samples, nothing is written.
        ''' </summary>
        Public Sub CalcTotalVerticalStress(ByRef MyI As MODprojectInfo.ProjectInformation, ByVal gammaw As Double)
            If Samples.GetUpperBound(0) >= 1 Then
                Samples(0).SVt = (Samples(0).EndDepth - Samples(0).StartDepth) * Samples(0).MeanGamma * MyI.ConvG
                ' A negative WaterDepth adds the weight of the water column above the first
                ' sample, and the running sum carries it to every deeper sample.
                If WaterDepth < 0.0R Then Samples(0).SVt += gammaw * Math.Abs(WaterDepth)
                For i As Integer = 1 To Samples.GetUpperBound(0)
                    Samples(i).SVt = Samples(i - 1).SVt + (Samples(i).EndDepth - Samples(i).StartDepth) * Samples(i).MeanGamma * MyI.ConvG
                Next
            End If
        End Sub
        ''' <summary>
        ''' Gives the hydrostatic pressure at each sample's EndDepth, and zero at or above
        ''' WaterDepth. For example, WaterDepth 2, EndDepth 5, gammaW 9.81 and ConvG 1 give 29.43.
        ''' </summary>
        Public Sub CalcWaterPress(ByVal gammaW As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            If Samples.GetUpperBound(0) >= 0 Then
                For i As Integer = 0 To Samples.GetUpperBound(0)
                    If Samples(i).EndDepth > WaterDepth Then
                        Samples(i).Ustatic = (Samples(i).EndDepth - WaterDepth) * gammaW * MyI.ConvG
                    Else
                        Samples(i).Ustatic = 0
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Subtracts static water pressure from total stress, so it must run after both
        ''' CalcWaterPress and CalcTotalVerticalStress. With fewer than two samples, nothing is
        ''' written.
        ''' </summary>
        Public Sub CalcEffectVerticalStress(ByRef MyI As MODprojectInfo.ProjectInformation)
            If Samples.GetUpperBound(0) >= 1 Then
                For i As Integer = 0 To Samples.GetUpperBound(0)
                    Samples(i).SVeffect = Samples(i).SVt - Samples(i).Ustatic
                Next i
            End If
        End Sub
        ''' <summary>
        ''' Sets every sample's MeanGamma to m times the water weight. For example, m of 1.9 with
        ''' 9.81 gives 18.639.
        ''' </summary>
        Private Sub AssignInitalGammas(ByRef gammaW As Double, ByRef m As Double)
            Dim gammaSat As Double = gammaW * m
            If Samples.GetUpperBound(0) >= 0 Then
                For i As Integer = 0 To Samples.GetUpperBound(0)
                    Samples(i).MeanGamma = gammaSat
                Next
            End If
        End Sub
        ''' <summary>
        ''' An exception from one point is caught and ignored, so the loop still processes the
        ''' remaining points.
        ''' </summary>
        Private Sub ProcessCPTpoints(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef gammaW As Double)
            For i As Integer = 0 To Samples.GetUpperBound(0)
                Try
                    ProcessCPTpoint(Samples(i), MyI, gammaW)
                Catch ex As Exception
                End Try
            Next i
        End Sub
        ''' <summary>
        ''' Hands the point its own readings and current stresses, together with the class-level
        ''' nKT.
        ''' </summary>
        Private Sub ProcessCPTpoint(ByRef C As CPTlogPoint, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef gammaW As Double)
            C.ProcessDataPoint(C.MyData, C.SVeffect, C.SVt, MyI, gammaW, nKT)
        End Sub

        ''' <summary>
        ''' The maximum starts at 0, so an empty array or all-negative values return 0. The same
        ''' holds for ReturnMaxfs and ReturnMaxu.
        ''' </summary>
        Public Function ReturnMaxqt() As Double
            Dim MaxV As Double = 0
            If Samples.GetUpperBound(0) >= 0 Then
                For i As Integer = 0 To Samples.GetUpperBound(0)
                    MaxV = Math.Max(MaxV, Samples(i).MyData.qt)
                Next
            End If
            Return MaxV
        End Function
        Public Function ReturnMaxfs() As Double
            Dim MaxV As Double = 0
            If Samples.GetUpperBound(0) >= 0 Then
                For i As Integer = 0 To Samples.GetUpperBound(0)
                    MaxV = Math.Max(MaxV, Samples(i).MyData.fs)
                Next
            End If
            Return MaxV
        End Function
        Public Function ReturnMaxu() As Double
            Dim MaxV As Double = 0
            If Samples.GetUpperBound(0) >= 0 Then
                For i As Integer = 0 To Samples.GetUpperBound(0)
                    MaxV = Math.Max(MaxV, Samples(i).MyData.u2)
                Next
            End If
            Return MaxV
        End Function
        ''' <summary>
        ''' The minimum starts at 0, so the result is never above 0. For example, pore pressures 5,
        ''' -2 and 8 return -2, and all-positive values return 0.
        ''' </summary>
        Public Function ReturnMinu() As Double
            Dim MaxV As Double = 0
            If Samples.GetUpperBound(0) >= 0 Then
                For i As Integer = 0 To Samples.GetUpperBound(0)
                    MaxV = Math.Min(MaxV, Samples(i).MyData.u2)
                Next
            End If
            Return MaxV
        End Function
        ''' <summary>
        ''' Draws an x axis from 0 to 10 to the right of the design section, then a coloured bar for
        ''' each sample whose length is its SBTn value, then text labels where the soil type
        ''' changes. Any error jumps to L0, which releases the font and pens. MyWidth is ByRef: it
        ''' is first set to the axis width and finally to 100, and the caller sees 100.
        ''' </summary>
        Public Sub DrawSBTNgraph(ByRef g As Graphics, ByRef MyInfo As ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, _
                 ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyGS As GraphSetting, ByRef DS As MOD_DesignSection.DesignSection,
                                 ByRef AddYtittle As Integer)

            'x0 to y1 = contains all plotted values
            Dim G0 As GraphSetting
            Dim vSBTn As Integer

            On Error GoTo L0

            G0.Xmax = 10.0R
            G0.Xmin = 0.0R
            G0.MajorGridX = 10.0R
            G0.MinorGridX = 5.0R


            G0.XaxisPen = New System.Drawing.Pen(Color.Black)
            G0.XaxisPen.Width = 1.0R

            G0.UseAutoScale = False

            G0.MajorGridPenX = New Pen(Color.DarkGray)
            G0.MajorGridPenX.Width = 1.0R

            G0.MajorGridPenY = New Pen(Color.LightGray)
            G0.MajorGridPenY.Width = 1.0R

            G0.MinorGridPenX = New Pen(Color.LightGray)
            G0.MinorGridPenX.Width = 1.0R

            G0.MinorGridPenY = New Pen(Color.DarkGray)
            G0.MinorGridPenY.Width = 1.0R

            G0.LegendLocate = LegendLocation.TopRight
            G0.ShowLegend = True

            G0.TickSizeX = 8
            G0.TickSizeY = 10

            G0.UseMajorGridX = True
            G0.UseMajorGridY = True
            G0.UseMajorTickX = True
            G0.UseMajorTickY = True
            G0.UseMinorGridX = False
            G0.UseMinorGridY = False
            G0.UseMinorTickX = True
            G0.UseMinorTickY = False

            G0.ReverseY = True
            G0.Xtitle = "STBn"

            G0.ScaleY = SCLy
            G0.UseAutoScale = False
            G0.ReverseX = False


            G0.Ymax = MyGS.Ymax
            G0.Ymin = MyGS.Ymin

            G0.CustomLocateZeroX = True

            ' The strip starts 125 pixels to the right of the section's left edge, mapped with the
            ' main graph's X scale.
            Dim x0 As Integer = Xo + (DS.ProjectInfo.Left - MyGS.Xmin) * MyGS.ScaleX + 125
            ' The width is a quarter of half the section's pixel width minus 125, with a minimum
            ' of 70. For example, a width of 10 at ScaleX 40 gives (200 − 125) × 0.25 = 18.75, so
            ' 70 is used.
            MyWidth = Math.Max(70, 0.25 * (0.5 * (DS.ProjectInfo.Right - DS.ProjectInfo.Left) * MyGS.ScaleX - 125))
            Dim y0 As Integer = Yo + (MyInfo.Top - Ymax) * SCLy
            G0.CustomLocation.X = x0
            G0.CustomLocation.Y = y0

            ' Pixels per SBTn unit. For example, a width of 70 over the range 10 gives 7.
            G0.ScaleX = MyWidth / (G0.Xmax - G0.Xmin)  'ScaleXmain is based on range of values

            ' The axis sits 40 pixels plus AddYtittle above the strip's top.
            DrawXAxis(g, x0, y0 - 40 - AddYtittle, G0, MyFontTitle, MyFont)
            MyWidth = 100

            'Draw the SBTn bars
            Dim nLast As Integer = Samples.GetUpperBound(0)

            For iy As Integer = 0 To nLast
                ' Samples with an SBTn of zero or below get no bar.
                If Samples(iy).SBTn > 0 Then
                    DrawCPTpoint_SBTn(Samples(iy), g, G0, Xo, Yo, MyInfo, SCLy, Ymax)
                End If
            Next

            Dim MinYheight As Integer = 20
            ' The first label must fall more than MinYheight below the first sample's top edge.
            Dim lastY As Integer = Yo + (MyInfo.Top - (Ymax - Samples(0).StartDepth)) * SCLy
            Dim lastX As Integer = G0.CustomLocation.X
            Dim FontSize As Integer = 0
            ' The label font grows from 6 to 10 when the last sample is taller than 15 pixels.
            If Samples(nLast).EndDepth - Samples(nLast).StartDepth > 0.0R Then
                If (Samples(nLast).EndDepth - Samples(nLast).StartDepth) * G0.ScaleY > MinYheight - 5 Then
                    FontSize = 4
                End If
            End If

            Dim MySmallFont As New Font(MyFontSmall.FontFamily.ToString(), 6 + FontSize)
            For iy As Integer = 0 To nLast
                ' vSBTn starts at 0, so the first positive type can be labelled. After that, a
                ' label appears only where the type differs from the last labelled one and lies
                ' more than 20 pixels below it.
                If Samples(iy).SBTn > 0 And Not (Samples(iy).SBTn = vSBTn) Then
                    Dim Y As Integer = Yo + (MyInfo.Top - (Ymax - Samples(iy).StartDepth)) * SCLy
                    If Y - lastY > MinYheight Then
                        ' Each label starts 5 pixels past the end of its sample's bar.
                        Dim x As Integer = lastX + G0.ScaleX * Samples(iy).SBTn + 5
                        g.DrawString(Samples(iy).SBTnDescription, MySmallFont, Brushes.Black, x, Y)
                        lastY = Y
                        vSBTn = Samples(iy).SBTn
                    End If
                End If
            Next iy
' Reached both after normal drawing and after an error. Each release is guarded because an error
' may occur before that object is created.
L0:
            If MySmallFont IsNot Nothing Then MySmallFont.Dispose()
            If G0.XaxisPen IsNot Nothing Then G0.XaxisPen.Dispose()
            If G0.MajorGridPenX IsNot Nothing Then G0.MajorGridPenX.Dispose()
            If G0.MajorGridPenY IsNot Nothing Then G0.MajorGridPenY.Dispose()
            If G0.MinorGridPenX IsNot Nothing Then G0.MinorGridPenX.Dispose()
            If G0.MinorGridPenY IsNot Nothing Then G0.MinorGridPenY.Dispose()
        End Sub
        ''' <summary>
        ''' Fills a rectangle from the axis origin out to SBTn × ScaleX, between the pixel rows of
        ''' StartDepth and EndDepth, in the colour the point returns for its SBTn. The vertical
        ''' position is Yo + (Top − (yMax − depth)) × SCLy.
        ''' </summary>
        Private Sub DrawCPTpoint_SBTn(ByRef P As CPTlogPoint, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, _
                                         ByRef MyInfo As ProjectInformation, ByRef SCLy As Double, ByRef yMax As Double)
            Dim GP As New GraphicsPath
            Dim cP As Color = P.ReturnColorBasedOnSBTn(P.SBTn)
            Dim FillBrush As SolidBrush
            FillBrush = New SolidBrush(cP)

            Dim y0 As Integer
            'Choose last picked value
            Dim X0 As Integer = MyG.CustomLocation.X
            Dim x1 As Integer = X0 + MyG.ScaleX * P.SBTn

            y0 = Yo + (MyInfo.Top - (yMax - P.StartDepth)) * SCLy 'modified 20130425

            Dim y1 As Integer = Yo + (MyInfo.Top - (yMax - P.EndDepth)) * SCLy 'modified 20130425
            GP.AddLine(X0, y0, x1, y0)
            GP.AddLine(x1, y0, x1, y1)
            GP.AddLine(x1, y1, X0, y1)

            GP.CloseFigure()
            g.FillPath(FillBrush, GP)
            FillBrush.Dispose()
            GP.Dispose()
        End Sub
        ''' <summary>
        ''' Draws the same rectangle, but places it vertically using the graph's own Ymax in place
        ''' of the project's Top.
        ''' </summary>
        Private Sub DrawCPTpoint_SBTnBase(ByRef P As CPTlogPoint, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, _
                                          ByRef SCLy As Double, ByRef yMax As Double)
            Dim GP As New GraphicsPath
            Dim cP As Color = P.ReturnColorBasedOnSBTn(P.SBTn)
            Dim FillBrush As SolidBrush
            FillBrush = New SolidBrush(cP)

            Dim y0 As Integer
            'Choose last picked value
            Dim X0 As Integer = MyG.CustomLocation.X
            Dim x1 As Integer = X0 + MyG.ScaleX * P.SBTn


            y0 = Yo + (MyG.Ymax - (yMax - P.StartDepth)) * SCLy 'modified 20130425

            Dim y1 As Integer = Yo + (MyG.Ymax - (yMax - P.EndDepth)) * SCLy 'modified 20130425
            GP.AddLine(X0, y0, x1, y0)
            GP.AddLine(x1, y0, x1, y1)
            GP.AddLine(x1, y1, X0, y1)

            GP.CloseFigure()
            g.FillPath(FillBrush, GP)


        End Sub

    End Class

End Module
