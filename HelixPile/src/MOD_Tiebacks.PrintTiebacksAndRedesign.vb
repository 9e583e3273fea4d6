' Prints a table of tieback properties and resizes the tieback shared by a group of supports.
' PrintTiebacks fills a string grid of labels, units and values and draws it cell by cell on a
' print page. Redesign_TiebackSupport groups every support whose Index matches the chosen one and
' finds the stage with the highest structural stress check. It passes that factored load to
' Tieback_Amin, which picks a bar or strand count and refreshes the tieback's Fall and Fmax. For a
' support on a single wall with a nonzero load, Tieback_GEO_Redesign then steps the fixed length
' up or down until the factored geotechnical capacity meets the load, and the grouped supports'
' capacities and stress checks are rewritten. Option Strict Off lets numbers become strings and
' Doubles serve as indices without explicit conversion.
Option Strict Off
Option Explicit On

Partial Module MOD_Tiebacks
    Partial Class Tieback


        ''' <summary>
        ''' Draws the table with its top-left corner at (MyXo, MyYo): a title, a 40-unit header row,
        ''' then one 20-unit row per tieback and one column per property. MyInfo only supplies the
        ''' unit system for the unit labels.
        ''' </summary>
        Public Function PrintTiebacks(ByVal MyTB As Tieback(), ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef ev As Printing.PrintPageEventArgs, ByRef MyInfo As ProjectInformation) As Integer


            '####################################################################
            'Printing the Table
            '####################################################################
            Dim MyNumSupports As Integer = MyTB.GetUpperBound(0) + 2
            Dim k As Integer
            Dim MY As Double = MyYo
            Dim MX As Double = MyXo

            Dim myFONTsizeTitle As Integer = Adhesion_Mode_RIL
            Dim myFONT As New Font("Arial", myFONTsizeTitle, FontStyle.Bold)
            Dim myPEN As New Pen(Color.Black)
            Dim Xo, Yo, W, H, YoCut As Single
            Dim xI, MidText As Integer
            Dim TITOLO As String
            Dim MyBrush As New SolidBrush(Color.Black)
            ' The first index is the printed column (1 to 15; index 0 is unused). The second is
            ' the printed row: 0 for the header, 1 for units, then one row per tieback from 2
            ' onward.
            Dim TBdata(15, MyNumSupports) As String

            Dim J As Integer
            ' Column widths in page units. Index 0 stays 0 so that the left-edge sum below can
            ' read MyDW(J - 1) for the first column.
            Dim MyDW(15) As Integer
            TBdata(1, 0) = "Name"
            TBdata(2, 0) = "Fy "
            TBdata(3, 0) = "Fc'"
            TBdata(4, 0) = "Dfix"
            TBdata(5, 0) = "Afix"
            TBdata(6, 0) = "Efix"
            TBdata(7, 0) = "Afree"
            TBdata(8, 0) = "Efree"

            TBdata(9, 0) = "Pa STR"
            TBdata(10, 0) = "Pu STR"
            TBdata(11, 0) = "PresGr"
            TBdata(12, 0) = "FSgeo"

            TBdata(13, 0) = "User Gcap"
            TBdata(14, 0) = "Pa GEO"
            TBdata(15, 0) = "Pu GEO"

            ' Only unit systems 1 and 2 fill the unit row, and each unit label sits under the
            ' header with the same index.
            Select Case MyInfo.UnitSystem
                Case 1
                    TBdata(1, 1) = "  "
                    TBdata(2, 1) = "(ksi)"
                    TBdata(3, 1) = "(ksi)"
                    TBdata(4, 1) = "(in)"
                    TBdata(5, 1) = "(in^2)"
                    TBdata(6, 1) = "(ksi)"
                    TBdata(7, 1) = "(in^2)"
                    TBdata(8, 1) = "(ksi)"

                    TBdata(9, 1) = "(k)"
                    TBdata(10, 1) = "(k)"
                    TBdata(11, 1) = "(psi)"
                    TBdata(12, 1) = " "
                    TBdata(13, 1) = " "

                    TBdata(14, 1) = "(k)"
                    TBdata(15, 1) = "(k)"
                Case 2

                    TBdata(1, 1) = "  "
                    TBdata(2, 1) = "(MPa)"
                    TBdata(3, 1) = "(MPa)"
                    TBdata(4, 1) = "(cm)"
                    TBdata(5, 1) = "(cm2)"
                    TBdata(6, 1) = "(MPa)"
                    TBdata(7, 1) = "(cm2)"
                    TBdata(8, 1) = "(MPa)"

                    TBdata(9, 1) = "(kN)"
                    TBdata(10, 1) = "(kN)"
                    TBdata(11, 1) = "(kPa)"
                    TBdata(12, 1) = " "
                    TBdata(13, 1) = " "


                    TBdata(14, 1) = "(kN)"
                    TBdata(15, 1) = "(kN)"
            End Select

            ' Numeric and Boolean properties are converted to text on assignment. Fall and Fmax
            ' are rounded to one decimal first, so 12.34 prints as 12.3.
            For k = 2 To MyNumSupports
                J = k - 2
                TBdata(1, k) = MyTB(J).Name
                TBdata(2, k) = MyTB(J).Fy
                TBdata(3, k) = MyTB(J).Fc
                TBdata(4, k) = MyTB(J).Dfix
                TBdata(5, k) = MyTB(J).Afix
                TBdata(6, k) = MyTB(J).Efix
                TBdata(7, k) = MyTB(J).Afree
                TBdata(8, k) = MyTB(J).Efree
                TBdata(9, k) = Math.Round(MyTB(J).Fall, 1)
                TBdata(10, k) = Math.Round(MyTB(J).Fmax, 1)

                ' The PresGr column shows a pressure only for pressure-grouted tiebacks; the
                ' others print N/A.
                If MyTB(J).IsPressured Then
                    TBdata(11, k) = MyTB(J).Pressure
                Else
                    TBdata(11, k) = "N/A"
                End If

                TBdata(12, k) = MyTB(J).FSgeo
                ' UserGeoCap is printed as its Boolean text (True or False). It also decides
                ' whether the user geotechnical capacities appear in the last two columns.
                TBdata(13, k) = MyTB(J).UserGeoCap
                If MyTB(J).UserGeoCap Then
                    TBdata(14, k) = Math.Round(MyTB(J).FallGEO, 1)
                    TBdata(15, k) = Math.Round(MyTB(J).FmaxGEO, 1)
                Else
                    TBdata(14, k) = "N/A"
                    TBdata(15, k) = "N/A"
                End If


            Next
            ' The widths add up to 80 + 7 × 40 + 7 × 50 = 710 units for the whole table.
            MyDW(1) = 80
            For J = 2 To 8
                MyDW(J) = 40
            Next
            For J = 9 To 15
                MyDW(J) = 50
            Next

            ' The font is rebuilt for each kind of text, and each replacement disposes the
            ' previous instance, so only one font is alive at a time.
            myFONT.Dispose()
            myFONT = New Font("Times New Roman", 12, FontStyle.Underline)

            TITOLO = "Table: Tieback Data"
            'Left justified text
            ev.Graphics.DrawString(TITOLO, myFONT, MyBrush, MX, MY)

            ' The header row starts 25 units below the title.
            MY = MY + 25
            '############# COLUMN TITLEs
            Dim STlen As Integer
            W = MX

            ' xI accumulates left edges: column J starts at MX plus the widths of columns 1 to J -
            ' 1. So column 1 is at MX, column 2 at MX + 80 and column 3 at MX + 120.
            xI = MX
            MyDW(0) = 0
            For J = 1 To 15
                ' Xo holds the column width and W the left edge; they are passed to DrawRectangle
                ' as width and x.
                Xo = MyDW(J)
                H = 40

                xI = xI + MyDW(J - 1)
                W = xI
                Yo = MY
                ev.Graphics.DrawRectangle(myPEN, W, Yo, Xo, H)

                myFONT.Dispose()
                myFONT = New Font("Times New Roman", 8, FontStyle.Italic)

                STlen = TBdata(J, 0).Length
                ' Text is centred by estimating 2.5 units per character at 8 points. For example,
                ' "Name" (4 characters) in the 80-wide first column starts at W + 40 - 10 = W +
                ' 30.
                MidText = W + Xo / 2 - STlen * 2.5

                ev.Graphics.DrawString(TBdata(J, 0), myFONT, MyBrush, MidText, MY + 10)

                myFONT.Dispose()
                myFONT = New Font("Times New Roman", 8, FontStyle.Regular)
                STlen = TBdata(J, 1).Length
                MidText = W + Xo / 2 - STlen * 2.5
                ev.Graphics.DrawString(TBdata(J, 1), myFONT, MyBrush, MidText, MY + 25)


                ' Cells are drawn column by column: in column J every tieback's cell is drawn
                ' before moving right. Each cell is 20 units below the previous one, starting
                ' right under the 40-unit header.
                For k = 2 To MyNumSupports

                    YoCut = Yo + H + 20 * (k - 2)

                    ev.Graphics.DrawRectangle(myPEN, W, YoCut, Xo, 20)

                    STlen = TBdata(J, k).Length
                    ' Data text uses an estimate of 3 units per character, wider than the 2.5 used
                    ' for the header.
                    MidText = W + Xo / 2 - STlen * 3
                    ev.Graphics.DrawString(TBdata(J, k), myFONT, MyBrush, MidText, YoCut + 5)

                Next

            Next

            myFONT.Dispose()
            myPEN.Dispose()
            MyBrush.Dispose()
            ' MyNumSupports is the tieback count plus one, so with two tiebacks the result is 40 +
            ' 60 = 100. The 25-unit gap between the title and the table is not included.
            Return H + 20 * MyNumSupports

        End Function

        ''' <summary>
        ''' Resizes TB(SPS(nSP).Index), the tieback shared by support nSP and every other support
        ''' with the same Index. Steel is sized first; then, for a support on a single wall, the
        ''' fixed length is redesigned. Afterwards each grouped support's stress checks are
        ''' recomputed. RED_SP is overwritten with the positions of the grouped supports in SPS.
        ''' </summary>
        Public Sub Redesign_TiebackSupport(ByRef ST As List(Of Stage), ByRef nSP As Integer, ByRef SPS As List(Of Support), ByRef TB As Tieback(), ByRef MyW As WallInstance, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyI As ProjectInformation, ByRef RED_SP As Integer(), ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)


            Dim i, J As Integer

            Dim MaxCat As Double

            Dim FP_STR As Boolean


            Dim FP_STRength As Double
            Dim AllowedSTR As Double
            Dim IDsp As Integer
            Dim JJ As Integer
            Dim k As Integer
            'Programming 2d Anchors:

            Dim FS_Custom As Double = 1
            Dim FSpermanent_Custom As Double = 1

            ' Set once any checked stage uses a soil code or multiple codes, and never cleared.
            ' One such stage is therefore enough to add the 1/0.9 strength factor below.
            Dim CustomFactorsExist As Boolean = False

            Dim UnitSlope As Double = 1

            ' Staging entry 0 supplies the code flags and the structural mode for every stage
            ' here, whatever wall the support is on.
            Const IND_RED As Integer = 0

            IDsp = SPS(nSP).Index
            k = -1
            '=================================================================================
            'Creating Database of all the supports with the same REC number
            '=================================================================================
            Dim KKK As Integer
            ' SPS(nSP) itself always matches, so RED_SP ends with at least one entry. ReDim
            ' Preserve grows it by one slot per match, in SPS order.
            For KKK = 0 To SPS.Count - 1

                If IDsp = SPS(KKK).Index Then
                    k = k + 1
                    ReDim Preserve RED_SP(k)
                    RED_SP(k) = KKK
                End If
            Next
            '=================================================================================
            'Finding Most Critical Stage
            '=================================================================================
            Dim StgNumSTR As Double
            ' McSTR starts at 0, so a stage is picked only when some active grouped support has a
            ' positive StressCheckSTR. Otherwise StgNumSTR stays 0.
            Dim McSTR As Double
            Dim MaxFx2allSTR As Double

            JJ = ST.Count - 1
            MaxFx2allSTR = 0

            For i = 0 To JJ

                'Find maximum stress check at the stage i
                For J = 0 To RED_SP.GetUpperBound(0)
                    If SPS(RED_SP(J)).IsActive(i) Then
                        '=================================================================================
                        'Checking if the design uses soil bonds
                        '================================================================================= 

                        If (DS.Staging(IND_RED).S(i).UseMultipleCodes) Or (DS.Staging(IND_RED).S(i).SoilCode_Use) Then
                            ' Under a soil code or multiple codes, the temporary (F_ANCH_T) and
                            ' permanent (F_ANCH_P) anchor factors come from tempUserCode case 0.
                            ' Otherwise both factors are 1.
                            UnitSlope = tempUserCode.S(0).F_ANCH_T
                            FSpermanent_Custom = tempUserCode.S(0).F_ANCH_P
                            CustomFactorsExist = True
                        Else
                            UnitSlope = 1
                            FSpermanent_Custom = 1
                        End If

                        'Checking if the tieback is permanent or temporary
                        '=================================================================================
                        FS_Custom = 1
                        If (SPS(RED_SP(J)).IsPermanent = False) Then
                            FS_Custom = UnitSlope
                        Else
                            FS_Custom = FSpermanent_Custom
                        End If

                        ' Load and stage are updated only when the stress check rises above the
                        ' best so far, and Fx is scaled by the temporary or permanent factor
                        ' chosen above. For example, with checks 0.6, 0.9 and 0.8 in stages 0 to
                        ' 2, stage 2's load is never read, even if it is larger.
                        If SPS(RED_SP(J)).StressCheckSTR(i) > McSTR Then
                            MaxFx2allSTR = Math.Max(MaxFx2allSTR, SPS(RED_SP(J)).Fx(i) * FS_Custom)
                            StgNumSTR = i
                            McSTR = SPS(RED_SP(J)).StressCheckSTR(i)
                        End If
                    End If
                Next

            Next

            '=================================================================================
            'ResizeTieback 
            '=================================================================================
            'Pressure Grouting Length Calculation
            If Math.Abs(MaxFx2allSTR) > 0 Then

                If CustomFactorsExist = True Then ' Custom code includes STR PresGROUT FS Factor. Lpressure Changes accordingly 'NCHRP 664
                    FP_STR = True
                    ' This factor is later divided by the allowable ratio, so Tieback_Amin works
                    ' with 0.9 times that ratio.
                    FP_STRength = 1 / 0.9
                    'Find the allowable Stress
                End If

                ' By default the allowable ratio is the tieback's own AllSTR. The critical stage's
                ' TiebackSTRmode can replace it: mode 1 uses the stage value, and mode 2 uses the
                ' stage value or a steel code profile. Both modes switch the custom factor on.
                AllowedSTR = TB(SPS(nSP).Index).AllSTR
                Select Case DS.Staging(IND_RED).S(StgNumSTR).TiebackSTRmode
                    Case 0
                    Case 1
                        AllowedSTR = DS.Staging(IND_RED).S(StgNumSTR).FS_TiebackSTR
                        FP_STR = True
                    Case 2
                        AllowedSTR = DS.Staging(IND_RED).S(StgNumSTR).FS_TiebackSTR

                        If SteelCodes(DS.SteelCodeIndex).HasAllowableTiebackProfile Then
                            If SteelCodes(DS.SteelCodeIndex).TiebackAllTensionProfile IsNot Nothing Then
                                AllowedSTR = SteelCodes(DS.SteelCodeIndex).TiebackAllTensionProfile.ReturnAlphaTieback(P3.Tiebacks(SPS(nSP).Index), DS.ProjectInfo)
                            End If
                        End If

                        FP_STR = True
                End Select

                ' Both factors are folded into one divisor. With custom factors and a ratio of
                ' 0.6, FP_STRength = (1/0.9)/0.6 ≈ 1.852, and Tieback_Amin uses 1/1.852 = 0.54.
                ' Without custom factors it is 1/0.6, and the ratio stays 0.6.
                If FP_STRength > 0 Then
                    FP_STRength = FP_STRength * 1 / AllowedSTR
                Else
                    FP_STRength = 1 / AllowedSTR
                End If


                ' Tieback_Amin rewrites the tieback's area, bar or strand count, Fall and Fmax in
                ' place, rounded to two decimals.
                Tieback_Amin(TB(SPS(nSP).Index), Math.Abs(MaxFx2allSTR), True, MyI, True, True, FP_STR, FP_STRength, DS.SizeStandard, DS.MySupportSteelCodeULT)
            End If

            Try ' Redesigning Wall Pressures and Lmin Lmax Restrictions

                ' A support on a single wall (start index set, no end index) gets the geotechnical
                ' redesign against that wall's stages. Any other support only has its own PallGEO
                ' and PultGEO set from the resized tieback's Fall and Fmax.
                If SPS(nSP).WallIndex >= 0 And SPS(nSP).WallIndexEnd < 0 Then

                    If Math.Abs(MaxFx2allSTR) > 0 Then
                        'Redesign Tieback LPRessure
                        Tieback_GEO_Redesign(SPS(nSP), nSP, TB(SPS(nSP).Index), DS.Staging(SPS(nSP).WallIndex).S, MyB, MyW, MyI, True, MySoils, tempUserCode, DS, UseCustomLineMode, DS.Staging(SPS(nSP).WallIndex).Wres, P3)
                        '+++++++++++++++++++' restores capacity of the tieback which has already been recalculated in the Tieback_GEO_Redesign function.
                        For i = 0 To JJ
                            For J = 0 To RED_SP.GetUpperBound(0)
                                If SPS(RED_SP(J)).IsActive(i) Then
                                    ' Every grouped support active in stage i receives the same
                                    ' Fall and Fmax, so all supports sharing the tieback carry
                                    ' equal structural capacities.
                                    SPS(RED_SP(J)).PallSTR(i) = TB(SPS(nSP).Index).Fall
                                    SPS(RED_SP(J)).PultSTR(i) = TB(SPS(nSP).Index).Fmax
                                End If
                            Next
                        Next
                    End If
                Else

                    For i = 0 To JJ
                        SPS(nSP).PallGEO(i) = TB(SPS(nSP).Index).Fall
                        SPS(nSP).PultGEO(i) = TB(SPS(nSP).Index).Fmax
                    Next
                End If
            Catch ex As Exception
                ' The error is shown but not rethrown, so the stress checks below still run on
                ' whatever values were written.
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "ERROR")
            End Try

            For i = 0 To JJ
                For J = 0 To RED_SP.GetUpperBound(0)
                    If SPS(RED_SP(J)).IsActive(i) Then
                        Try
                            ' The governing capacity is the smaller of the geotechnical and
                            ' structural allowables. For example, PallGEO 80, PallSTR 100 and Fx
                            ' 60 give a check of 0.75. An exception for one entry leaves that
                            ' entry's previous StressCheck.
                            MaxCat = Math.Min(SPS(RED_SP(J)).PallGEO(i), SPS(RED_SP(J)).PallSTR(i))
                            SPS(RED_SP(J)).StressCheck(i) = Math.Round(SPS(RED_SP(J)).Fx(i) / MaxCat, 3)
                        Catch ex As Exception
                        End Try
                    End If
                Next
            Next


        End Sub
        ''' <summary>
        ''' Sizes the steel of TB for the load RmaxALL and returns an area: the required area, or
        ''' the provided area once rounded up to whole strands. With ResetTB it writes the new size
        ''' and recomputes Fall and Fmax. DoROund rounds the results to two decimals. With DoLogical
        ''' off, the strand count is kept.
        ''' </summary>
        Public Shared Function Tieback_Amin(ByRef TB As Tieback, ByRef RmaxALL As Double, ByVal ResetTB As Boolean, ByVal MyI As ProjectInformation, ByVal DoROund As Boolean, ByVal DoLogical As Boolean, ByVal UseCustomFS As Boolean, ByVal FScustom As Double, ByRef MySizeStandard As Integer, ByRef MySupportSteelCodeULT As Integer) As Double

            Dim Rallowed As Double
            Dim N As Integer

            Dim iP As Integer
            Dim R_mcSTR As Double
            Dim newR_mcSTR As Double
            R_mcSTR = TB.AllSTR
            ' With UseCustomFS, the allowable ratio is the reciprocal of FScustom instead of
            ' TB.AllSTR. Fall below is computed with this same ratio.
            If UseCustomFS Then R_mcSTR = 1 / FScustom
            Dim RSnew As Double
            Dim GRADU As Double = 180

            Dim TomMin As Rebar

            ' Start value for the smallest excess area; it is large enough that the first
            ' qualifying bar is taken.
            RSnew = 1.0E+07
            Dim TbarFound As Integer = -1
            ' GRADU, a stress of 180 in unit system 1, is converted with the ratio of the fc
            ' factors of system 1 and the current system. In system 1 it stays 180.
            GRADU = GRADU * UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            ' Required area = load / (ratio × Fy × conversions). For example, 100 / (0.6 × 150) ≈
            ' 1.111 with conversions of 1.
            Rallowed = RmaxALL / (R_mcSTR * TB.Fy * MyI.ConvAE * MyI.ConvE)

            ' A single-bar tieback picks a rebar and skips the strand count. Any other tieback,
            ' including a multi-strand one whose Fy is at least GRADU, gets the strand count
            ' below.
            If DoLogical Then
                '########################################################################################################
                'Selecting the number of strands/bars by using a logical procedure to reduce the total number of bars
                '########################################################################################################
                If TB.Nstrands = 1 Or GRADU <= TB.Fy Then
                    N = TB.Nstrands
                    If N = 1 Then

                        ' Keeps the rebar whose Ast exceeds the required area by the least. It
                        ' searches all bars when MySizeStandard is 0, or only bars of that
                        ' standard otherwise. On equal excess the later bar wins because of <=. If
                        ' no bar is large enough, TbarFound stays -1.
                        For iP = 0 To Rebars.GetUpperBound(0)
                            '==================================================================================================
                            'ALL STANDARDS
                            '==================================================================================================
                            If MySizeStandard = 0 Then
                                'Finds all bar areas greater than demand
                                If Rebars(iP).Ast > Rallowed Then
                                    newR_mcSTR = Rebars(iP).Ast - Rallowed
                                    'Selects the minimum area that is larger than demand
                                    If newR_mcSTR <= RSnew Then
                                        RSnew = newR_mcSTR
                                        TbarFound = iP
                                    End If
                                End If

                            ElseIf Rebars(iP).Standard = MySizeStandard Then
                                'Finds all bar areas greater than demand
                                If Rebars(iP).Ast > Rallowed Then
                                    newR_mcSTR = Rebars(iP).Ast - Rallowed
                                    'Selects the minimum area that is larger than demand
                                    If newR_mcSTR <= RSnew Then
                                        RSnew = newR_mcSTR
                                        TbarFound = iP
                                    End If
                                End If
                            End If
                            '--------------------------------------------------------------------------------------------------
                        Next
                        ' Jumps past the strand count, so the single-bar tieback keeps N = 1.
                        GoTo RESET_TB
                    End If


                End If
                '###########################################################################################################
                N = Math.Round(Rallowed / TB.Astrand, 0)
                ' N was rounded to the nearest count and gains one if still short. For example,
                ' 1.111 / 0.217 ≈ 5.12 rounds to 5, and 5 × 0.217 = 1.085 is short, so N = 6 and
                ' the returned area is 1.302.
                If TB.Astrand * N < Rallowed Then
                    N = N + 1
                End If
                Rallowed = TB.Astrand * N
            Else
                N = TB.Nstrands
            End If
RESET_TB:
            If ResetTB Then
                TB.Nstrands = N
                ' Afree takes the returned area. When a rebar was found, the bar's area replaces
                ' it, and the bar's name, area and diameter are copied onto the tieback.
                TB.Afree = Rallowed
                If TbarFound >= 0 Then
                    TomMin = Rebars(TbarFound)
                    TB.Afree = N * TomMin.Ast
                    TB.BarName = TomMin.Name
                    TB.Astrand = TomMin.Ast
                    TB.Dstrand = TomMin.D
                End If

                ' Both values come from TiebackFmax on the updated steel: Fmax with the steel
                ' code's ultimate ratio Rtb, and Fall with the allowable ratio chosen above.
                TB.Fmax = TB.TiebackFmax(MyI, SteelCodes(MySupportSteelCodeULT).Rtb)
                TB.Fall = TB.TiebackFmax(MyI, R_mcSTR)
            End If


            ' Rounding applies even when ResetTB is False, to the values already on TB.
            If DoROund Then
                TB.Fall = Math.Round(TB.Fall, 2)
                TB.Afree = Math.Round(TB.Afree, 2)
                TB.Fmax = Math.Round(TB.Fmax, 2)
            End If

            Return Rallowed

        End Function

        ''' <summary>
        ''' Changes SP.Lfix so that the factored geotechnical capacity in the critical stage meets
        ''' the factored load, then recomputes PultGEO and PallGEO for every active stage. ST must
        ''' be the stage list whose indices match SP's stage arrays. Problems are collected in
        ''' MSG_OUT and shown only when MSG_ON is True.
        ''' </summary>
        Public Shared Sub Tieback_GEO_Redesign(ByRef SP As Support, ByVal nSP As Integer, ByRef TB As Tieback, ByRef ST As List(Of Stage), ByRef MyB As Boring, ByRef MyW As WallInstance, ByRef MyI As ProjectInformation, ByVal MSG_ON As Boolean, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep)

            Dim LpressureLAST As Double
            Dim Lpressure_increment As Double
            Dim FStieback As Double
            Dim AkSTG As Integer
            Dim k As Integer

            Dim IndexDG As Integer

            Dim LDG As Double
            Dim AcapGEO As Double

            Dim FP_Strength As Double
            Dim FP_Geometric As Double


            Dim LmaxLock As Double
            Dim MSG_OUT As String = ""
            Dim TB_DL As Double
            Dim FSgeo As Double
            Dim MaxCatGEO As Double
            Dim PROBLEM As Boolean = False

            '############ RITORNARE UN ERRORE SE I  TIEBACK HANNO CAPACITà come inPUT
            Dim MSG As String
            Dim StgNumGEO As Integer
            Dim IL2011 As Double
            Dim i As Integer

            Dim LminLock As Double

            IndexDG = 0

            AkSTG = ST.Count - 1

            '############
            'ritornare un errore se i tieback hanno capacita nepossibil
            MSG = ""

            ' A tieback with a user-given geotechnical capacity is left entirely unchanged.
            If TB.UserGeoCap Then

                MSG_OUT = "SUPPORT " & nSP & ", TIEBACK HAS USER DEFINED CAPACITY." & vbCrLf
                MSG_OUT = MSG_OUT & "REDESIGN CAN NOT BE PERFORMED." & vbCrLf
                PROBLEM = True

            Else
                'vesrsione 2011
                '##############################################################
                'version 2011
                Dim McGEO As Double
                '******************************************
                'trovare lo stadio con lo stess check maggiore
                '*******************************************
                For i = 0 To AkSTG
                    ' The critical stage is the active one with the largest Fx / PallGEO; for
                    ' example, 60 / 80 gives 0.75. If no ratio exceeds 0, stage 0 is used. A zero
                    ' PallGEO in any active stage stops the redesign before any length changes.
                    If SP.IsActive(i) Then
                        'SP.PallGEO(i) is the design anchor capacity

                        If SP.PallGEO(i) = 0 Then

                            MSG_OUT = "SUPPORT " & nSP & ", TIEBACK DOES NOT HAVE ANY CAPACITY BECAUSE IS IT NOT IN SOIL" & vbCrLf
                            MSG_OUT = MSG_OUT & "REDESIGN OF FIXED LENGTH NOT PERFORMED." & vbCrLf
                            PROBLEM = True
                            GoTo EXIT_TBDesign

                        End If

                        IL2011 = SP.Fx(i) / SP.PallGEO(i)
                        If IL2011 > McGEO Then
                            McGEO = IL2011
                            StgNumGEO = i
                        End If

                    End If
                Next
                ' The step, maximum and minimum lengths come from the redesign settings of DS.
                TB_DL = DS.DEEP_RED.TB_DL
                LmaxLock = DS.DEEP_RED.TB_Lmax

                LminLock = DS.DEEP_RED.TB_Lmin
                ' If the maximum does not exceed the user minimum plus the step, it becomes that
                ' minimum plus 10 (system 1) or plus 4 (other systems). This is computed before
                ' the minimum is fixed at 12 or 4. A zero step defaults to 5 or 0.5.
                ' Lpressure_increment only turns a length into IndexDG.
                Select Case MyI.UnitSystem
                    Case Is = 1
                        If LmaxLock <= LminLock + TB_DL Then LmaxLock = LminLock + 10
                        LminLock = 12
                        If TB_DL = 0 Then TB_DL = 5
                        Lpressure_increment = 1
                    Case Is >= 2
                        If LmaxLock <= LminLock + TB_DL Then LmaxLock = LminLock + 4
                        If TB_DL = 0 Then TB_DL = 0.5
                        Lpressure_increment = 0.25
                        LminLock = 4
                End Select

                '##############################################################################################################################
                'LIBERA TYPE ANCHOR                                                                                               |
                '##############################################################################################################################
                FSgeo = TB.FSgeo
                ' Capacity is divided by FP_Strength × FStieback, and the load is multiplied by
                ' FP_Geometric. FP_Geometric is the product of the temporary or permanent anchor
                ' factors of the codes in use.
                FP_Geometric = 1
                FP_Strength = 1
                FStieback = 1
                If ST(StgNumGEO).Use_UserTiebackGEOFS = True Then
                    FP_Strength = ST(StgNumGEO).FS_TiebackGEO
                Else
                    FP_Strength = TB.FSgeo
                End If
                If ST(StgNumGEO).UseMultipleCodes Then
                    If SP.IsPermanent = False Then
                        FP_Geometric = FP_Geometric * tempUserCode.S(0).F_ANCH_T
                    Else
                        FP_Geometric = FP_Geometric * tempUserCode.S(0).F_ANCH_P
                    End If

                End If
                If ST(StgNumGEO).SoilCode_Use Then
                    If SP.IsPermanent = False Then
                        FP_Geometric = FP_Geometric * SoilCodes(ST(StgNumGEO).SoilCode_Index).S(ST(StgNumGEO).SoilCode_Case).F_ANCH_T
                    Else
                        FP_Geometric = FP_Geometric * SoilCodes(ST(StgNumGEO).SoilCode_Index).S(ST(StgNumGEO).SoilCode_Case).F_ANCH_P
                    End If
                End If
                ' When a soil code is in use, its F_Su replaces the F_Qskin taken here.
                If ST(StgNumGEO).UseMultipleCodes Or ST(StgNumGEO).SoilCode_Use Then
                    FStieback = tempUserCode.S(0).F_Qskin
                End If
                If ST(StgNumGEO).Use_UserTiebackGEOFS = True Then
                    FP_Strength = ST(StgNumGEO).FS_TiebackGEO
                End If
                '#####
                'if a soil code is used, change the factor
                If ST(StgNumGEO).SoilCode_Use Then
                    FStieback = SoilCodes(ST(StgNumGEO).SoilCode_Index).S(ST(StgNumGEO).SoilCode_Case).F_Su
                    ' A code that does not allow a user FSgeo sets FP_Strength to 1, leaving only
                    ' the code factors.
                    If Not SoilCodes(ST(StgNumGEO).SoilCode_Index).S(ST(StgNumGEO).SoilCode_Case).AllowFSgeoUSER Then FP_Strength = 1
                End If
                If ST(StgNumGEO).UseMultipleCodes Then
                    If Not tempUserCode.S(0).AllowFSgeoUSER Then
                        FP_Strength = 1.0
                    End If
                End If

                '#####
                '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<
                'Capacity is lower than the factored load: increase the fixed length
                If SP.PultGEO(StgNumGEO) / (FP_Strength * FStieback) < Math.Abs(SP.Fx(StgNumGEO)) * FP_Geometric Then
                    ' Reached when the stage's current PultGEO, once factored, is below the
                    ' factored load. The length is then stepped up toward LmaxLock; otherwise it
                    ' is stepped down toward LminLock.
                    LDG = SP.Lfix
                    LpressureLAST = LDG

                    While LDG <= LmaxLock
                        ' IndexDG is length / increment stored as an Integer, with a floor of 10.
                        ' For example, 3.3 with step 0.25 gives 13, and 2.0 gives 8, which is
                        ' raised to 10.
                        IndexDG = LDG / Lpressure_increment
                        IndexDG = Math.Max(IndexDG, 10)
                        SP.Lfix = LpressureLAST

                        MSG = " "

                        'Calculate Anchor Capacity
                        AcapGEO = Tieback_CAPG(StgNumGEO, SP, ST(StgNumGEO), ST(StgNumGEO).Water, MyW, MyB, IndexDG, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, DS.UseSoilBonds, TB, UseCustomLineMode, False, MSG, Wres, P3)

                        'Safety factor

                        MaxCatGEO = AcapGEO

                        ' The capacity at the current Lfix passes when, after this division, it
                        ' reaches Fx × FP_Geometric. The factored value is then stored as PultGEO.
                        MaxCatGEO = MaxCatGEO / (FP_Strength * FStieback)

                        If MaxCatGEO >= SP.Fx(StgNumGEO) * FP_Geometric Then
                            MSG = " "
                            SP.PultGEO(StgNumGEO) = MaxCatGEO
                            GoTo ExitNOW
                        End If
                        ' Snaps up to the next multiple of the step. With Lfix 17 and step 5,
                        ' Int(22 / 5) × 5 = 20, then 25, 30 and so on, until the length passes
                        ' LmaxLock.
                        LDG = Int((LpressureLAST + TB_DL) / TB_DL) * TB_DL
                        LpressureLAST = LDG
                    End While
                    ' After passing LmaxLock, SP.Lfix keeps the last length tried. Control still
                    ' reaches ExitNOW, so capacities are refreshed before the failure message is
                    ' shown.
                    MSG_OUT = MSG_OUT & "Maximum practical fixed length " & LmaxLock & " for a tieback exceeded" & vbCrLf
                    MSG_OUT = MSG_OUT & "Recommendation: Change the support spacing or fixed body diameter." & vbCrLf
                    PROBLEM = True
                Else
                    '############################################################
                    'Reorder only if it is possible tp have a margin of safety
                    LDG = SP.Lfix
                    LpressureLAST = LDG
                    ' Each pass tests the current length and stops at the first one whose capacity
                    ' is too low.
                    While LDG >= LminLock
                        IndexDG = LDG / Lpressure_increment
                        IndexDG = Math.Max(IndexDG, 10)
                        SP.Lfix = LpressureLAST

                        MSG = " "
                        '=================================================================================
                        'Find Lmin that satisfies the Maximum Practical Pullout Force  
                        '=================================================================================  
                        AcapGEO = Tieback_CAPG(StgNumGEO, SP, ST(StgNumGEO), ST(StgNumGEO).Water, MyW, MyB, IndexDG, MyI.UnitSystem, MySoils, tempUserCode, DS, DS.UseSoilBonds, TB, UseCustomLineMode, False, MSG, Wres, P3)

                        'Safety factor
                        MaxCatGEO = AcapGEO

                        MaxCatGEO = MaxCatGEO / (FP_Strength * FStieback)

                        If MaxCatGEO < SP.Fx(StgNumGEO) * FP_Geometric Then

                            ' Lfix goes back one step above the failing length. The capacity is
                            ' recomputed with the failing length's IndexDG and stored in PultGEO
                            ' without the FP_Strength × FStieback division.
                            SP.Lfix = LpressureLAST + TB_DL
                            LDG = LpressureLAST + TB_DL
                            MSG = " "

                            AcapGEO = Tieback_CAPG(StgNumGEO, SP, ST(StgNumGEO), ST(StgNumGEO).Water, MyW, MyB, IndexDG, MyI.UnitSystem, MySoils, tempUserCode, DS, DS.UseSoilBonds, TB, UseCustomLineMode, False, MSG, Wres, P3)
                            SP.PultGEO(StgNumGEO) = AcapGEO
                            GoTo ExitNOW
                        End If

                        ' Snaps down to the multiple of the step below; for example, 17 with step
                        ' 5 gives Int(12 / 5) × 5 = 10. Once this falls below LminLock, the loop
                        ' ends with SP.Lfix still at the last length tested.
                        LDG = Int((LpressureLAST - TB_DL) / TB_DL) * TB_DL
                        LpressureLAST = LDG
                    End While
                    If LDG <= LminLock Then
                    Else
                        SP.Lfix = Math.Max(LDG, SP.Lfix)
                        Exit Sub
                    End If
                End If

                '=================================================================================
                'Redesign it all now
                '=================================================================================
ExitNOW:
                ' IndexDG is taken from LDG, which can differ from SP.Lfix by one step when a loop
                ' ended on a length limit.
                IndexDG = LDG / Lpressure_increment
                IndexDG = Math.Max(IndexDG, 10)

                For k = 0 To ST.Count - 1
                    If SP.IsActive(k) Then


                        MSG = " "
                        'Anchor Capacity
                        AcapGEO = Tieback_CAPG(k, SP, ST(k), ST(k).Water, MyW, MyB, IndexDG, MyI.UnitSystem, MySoils, tempUserCode, DS, DS.UseSoilBonds, TB, UseCustomLineMode, False, MSG, Wres, P3)
                        ' PultGEO is the capacity divided by FP_Geometric, and PallGEO is that
                        ' value divided by FP_Strength × FStieback, both to two decimals. For
                        ' example, capacity 300, FP_Geometric 1.5 and a product of 2 give 200 and
                        ' 100.
                        SP.PultGEO(k) = Math.Round(AcapGEO / FP_Geometric, 2)

                        SP.PallGEO(k) = Math.Round(SP.PultGEO(k) / (FP_Strength * FStieback), 2)

                    End If
                Next
            End If
' Reached from the user-capacity and zero-capacity cases as well as after the stage update, so the
' collected message is shown from one place.
EXIT_TBDesign:
            '#######################pressure grout redesignment

            If MSG_ON And PROBLEM Then MsgBox(MSG_OUT, MsgBoxStyle.OkOnly, MyProgName & ": SUPPORT REDESIGN FAILED")


        End Sub

    End Class
End Module
