' Estimates soil design values from field test inputs: a corrected SPT blow count, a bond (unit
' side friction) from limit pressure under several empirical curves, and a clay friction angle. It
' also draws a table of per-layer statistical settings and rescales a Soil record between unit
' systems. The bond estimators share one flow: the input PL is converted to the TNM base (unit
' index 2, i.e. UnitConvert(1)) by a ratio of fc factors, and a curve chosen by GraphNumber is
' evaluated. The result is multiplied by 1000 to give kPa/m, converted back to unit system MyU and
' rounded to UnitConvert(MyU - 1).rS digits. Exceptions inside these estimators are swallowed, so
' the return value is whatever was assigned before the failure, or 0.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module MODsoils

    ''' <summary>
    ''' Scales Nspt by the energy ratio nEFF/60 and by (PA/sve)^0.58, with PA fixed at 98 kPa
    ''' expressed in unit system MyU. PA is ByRef and is overwritten, so the caller gets back the
    ''' reference pressure actually used.
    ''' </summary>
    Public Function Soil_EST_N60_Jamiolkowski(ByRef Nspt As Double, ByRef sve As Double, ByRef nEFF As Double, ByRef MyU As Integer, ByRef PA As Double) As Double
        '*** conversione in TNM ***
        Dim PaTNM As Double = 98                'kPa
        Dim CFPa As Double = 1
        If MyU <> 2 Then
            ' For any unit system other than 2, the ratio of stress factors rescales the 98 kPa
            ' reference into that system.
            CFPa = UnitConvert(1).S / UnitConvert(MyU - 1).S
        End If
        PA = PaTNM * CFPa
        Try
            ' With MyU = 2, Nspt = 20, nEFF = 60 and sve = 196, this gives 20 * 1 * 0.5^0.58 ≈
            ' 13.4. With sve = 98 it gives exactly 20.
            Soil_EST_N60_Jamiolkowski = Nspt * (nEFF / 60.0) * (PA / sve) ^ 0.58
        Catch ex As Exception
            Soil_EST_N60_Jamiolkowski = 0
        End Try
    End Function

    ''' <summary>
    ''' Bond from limit pressure as a parabola 14·PL·(6 − PL), with PL taken in TNM units and the
    ''' result returned in unit system MyU.
    ''' </summary>
    Public Function Soil_EST_BondPL_FHWA2003(ByRef PL As Double, ByVal MyU As Integer) As Double
        'here we assume that the user input is in the form of overburden canvert
        'and that the result is in USCS with the form of clay /sand as comparison

        Try
            Dim PL1 = PL
            ' PL is ByRef but only the local copy PL1 is converted, so the caller's value is left
            ' unchanged.
            If MyU <> 2 Then PL1 = PL1 * (UnitConvert(MyU - 1).fc / UnitConvert(1).fc) 'convert to TNM

            ' Peaks at PL1 = 3 (14·3·3 = 126). For example PL1 = 2 gives 14·2·4 = 112.
            Soil_EST_BondPL_FHWA2003 = 14 * PL1 * (6 - PL1)
            ' Outside 0 < PL1 < 6 the parabola goes negative, so it is clamped to 0.
            Soil_EST_BondPL_FHWA2003 = Max(Soil_EST_BondPL_FHWA2003, 0)


            If MyU > 2 Then

                ' Unit systems above 2 take the stress factor ratio, and system 5 gets an extra
                ' factor of 0.0001.
                Soil_EST_BondPL_FHWA2003 = Soil_EST_BondPL_FHWA2003 * (UnitConvert(1).S / UnitConvert(MyU - 1).S)

                If MyU = 5 Then Soil_EST_BondPL_FHWA2003 = Soil_EST_BondPL_FHWA2003 * 0.0001  ''''''''''''bugFIX v. 1.3.6.7.1.19 e

            ElseIf MyU = 1 Then
                'convert from stress to stress/L
                Soil_EST_BondPL_FHWA2003 = Soil_EST_BondPL_FHWA2003 * (UnitConvert(1).S / UnitConvert(MyU - 1).S)

                'convert to kPA/m 
                Soil_EST_BondPL_FHWA2003 = Soil_EST_BondPL_FHWA2003 * 1000 '*** risulta in kPa/m
                'convert in ft/in
                Soil_EST_BondPL_FHWA2003 = Soil_EST_BondPL_FHWA2003 * (1 / 12 / 12)
            End If
        Catch ex As Exception
            'do nothing

        End Try
        ' Rounding sits outside the Try, so it also applies to a partial result left by an
        ' exception.
        Soil_EST_BondPL_FHWA2003 = Math.Round(Soil_EST_BondPL_FHWA2003, UnitConvert(MyU - 1).rS)

    End Function
    ''' <summary>
    ''' Bond from limit pressure on one of seven curves picked by GraphNumber. Any other number
    ''' leaves PQ at 0, so the result is 0.
    ''' </summary>
    Public Function Soil_EST_BondPL_FranceProject62(ByRef PL As Double, ByVal MyU As Integer, ByVal GraphNumber As Integer) As Double


        Try
            Dim PL1 = PL
            If MyU <> 2 Then PL1 = PL1 * (UnitConvert(MyU - 1).fc / UnitConvert(1).fc) 'convert to TNM

            Dim PQ As Double
            If GraphNumber >= 1 And GraphNumber <= 4 Then
                ' Curves 1 to 4 rise as a parabola to a plateau c12 at PL1 = q2. For GraphNumber
                ' 2, c12 = 0.08 and q2 = 2, so PL1 = 1 gives 0.08·0.5·1.5 = 0.06, and any PL1 ≥ 2
                ' gives 0.08.
                Dim c12 As Double = GraphNumber * 0.04
                Dim q2 As Double = 1.0! + 0.5 * GraphNumber
                If PL1 / q2 < 1 Then
                    PQ = c12 * (PL1 / q2) * (2 - PL1 / q2)
                Else
                    PQ = c12
                End If
            ElseIf GraphNumber = 5 Then
                ' Curve 5 floors PL1 at 0.2, so the first line starts at 0. It then takes the
                ' lower of two straight lines.
                PL1 = Math.Max(0.2, PL1)
                PQ = Math.Min((PL1 - 0.2) / 9, (PL1 + 3.3) / 32)
            ElseIf GraphNumber = 6 Then
                ' Curve 6 floors PL1 at 1 before taking the lower of its two lines.
                PL1 = Math.Max(1, PL1)
                PQ = Math.Min((PL1 + 0.4) / 9, (PL1 + 4) / 32)
            ElseIf GraphNumber = 7 Then
                ' Curve 7 is a single line clamped so it never goes below 0.
                PQ = Math.Max((PL1 + 0.4) / 10, 0.0!)
            End If

            Soil_EST_BondPL_FranceProject62 = PQ * 1000 ''eq in kPa/m
            If MyU > 2 Then

                Soil_EST_BondPL_FranceProject62 = Soil_EST_BondPL_FranceProject62 * (UnitConvert(1).PR / UnitConvert(MyU - 1).PR)
            ElseIf MyU = 1 Then
                'convert from stress to stress/L
                Soil_EST_BondPL_FranceProject62 = Soil_EST_BondPL_FranceProject62 * 0.001  '' kips/ft^2
                ' For MyU = 1 the factor 0.001 and the *1000 cancel, so the net change is the fc
                ' ratio alone.
                Soil_EST_BondPL_FranceProject62 = Soil_EST_BondPL_FranceProject62 * (UnitConvert(1).fc / UnitConvert(MyU - 1).fc * 1000) ''YES (but why?)
            End If
        Catch ex As Exception
            'do nothing

        End Try
        Soil_EST_BondPL_FranceProject62 = Math.Round(Soil_EST_BondPL_FranceProject62, UnitConvert(MyU - 1).rS)

    End Function

    ''' <summary>
    ''' Bond from limit pressure on one of eight fitted curves: straight lines for 1, 2 and 5 to 8,
    ''' quartics for 3 and 4. An unmatched GraphNumber leaves the function value at its default 0.
    ''' </summary>
    Public Function Soil_EST_BondPL_Bustamante(ByRef PL As Double, ByVal MyU As Integer, ByVal GraphNumber As Integer) As Double

        Try
            Dim PL1 = PL
            If MyU <> 2 Then PL1 = PL1 * (UnitConvert(MyU - 1).fc / UnitConvert(1).fc) 'convert to TNM

            Select Case GraphNumber
                Case 1
                    ' For example PL1 = 2 gives 0.25, which becomes 250 after the *1000 below.
                    Soil_EST_BondPL_Bustamante = 0.1 * PL1 + 0.05
                Case 2
                    Soil_EST_BondPL_Bustamante = 0.1 * PL1
                Case 3
                    Soil_EST_BondPL_Bustamante = (-0.014617 * PL1 ^ 4) + (0.094583 * PL1 ^ 3) - (0.223903 * PL1 ^ 2) + (0.319505 * PL1) + 0.000231
                Case 4
                    Soil_EST_BondPL_Bustamante = (-0.0025 * PL1 ^ 4) + (0.021574 * PL1 ^ 3) - (0.068403 * PL1 ^ 2) + (0.149239 * PL1) - 0.00001
                Case 5
                    Soil_EST_BondPL_Bustamante = 0.0821 * PL1 + 0.1179
                Case 6
                    Soil_EST_BondPL_Bustamante = 0.0471 * PL1 + 0.1029
                Case 7
                    Soil_EST_BondPL_Bustamante = 0.119 * PL1 + 0.081
                Case 8
                    Soil_EST_BondPL_Bustamante = 0.0974 * PL1 + 0.0626
            End Select

            Soil_EST_BondPL_Bustamante = Soil_EST_BondPL_Bustamante * 1000 ''eq in kPa/m
            If MyU > 2 Then

                Soil_EST_BondPL_Bustamante = Soil_EST_BondPL_Bustamante * (UnitConvert(1).PR / UnitConvert(MyU - 1).PR)
            ElseIf MyU = 1 Then
                'convert from stress to stress/L
                Soil_EST_BondPL_Bustamante = Soil_EST_BondPL_Bustamante * 0.001  '' kips/ft^2
                Soil_EST_BondPL_Bustamante = Soil_EST_BondPL_Bustamante * (UnitConvert(1).fc / UnitConvert(MyU - 1).fc * 1000) ''YES (but why?)
            End If
        Catch ex As Exception
            'do nothing

        End Try
        Soil_EST_BondPL_Bustamante = Math.Round(Soil_EST_BondPL_Bustamante, UnitConvert(MyU - 1).rS)

    End Function
    ''' <summary>
    ''' Bond from limit pressure on six quadratic curves. Each curve caps PL1 at its own maximum, so
    ''' the bond stops growing past that pressure.
    ''' </summary>
    Public Function Soil_EST_BondPL_Xp_P_94_240(ByRef PL As Double, ByVal MyU As Integer, ByVal GraphNumber As Integer) As Double
        Try
            Dim PL1 = PL
            If MyU <> 2 Then PL1 = PL1 * (UnitConvert(MyU - 1).fc / UnitConvert(1).fc) 'convert to TNM

            Select Case GraphNumber
                Case 1
                    PL1 = Math.Min(PL1, 3.6)
                    ' PL1 = 5 is capped to 3.6, giving −0.0168·12.96 + 0.2384·3.6 ≈ 0.64 before
                    ' the *1000.
                    Soil_EST_BondPL_Xp_P_94_240 = -0.0168 * PL1 ^ 2 + 0.2384 * PL1
                Case 2
                    PL1 = Math.Min(PL1, 5.0)
                    Soil_EST_BondPL_Xp_P_94_240 = -0.0032 * PL1 ^ 2 + 0.1127 * PL1
                Case 3
                    PL1 = Math.Min(PL1, 4.0)
                    Soil_EST_BondPL_Xp_P_94_240 = -0.0134 * PL1 ^ 2 + 0.108 * PL1
                Case 4
                    PL1 = Math.Min(PL1, 3.0)
                    Soil_EST_BondPL_Xp_P_94_240 = -0.016 * PL1 ^ 2 + 0.0915 * PL1
                Case 5
                    PL1 = Math.Min(PL1, 3.0)
                    Soil_EST_BondPL_Xp_P_94_240 = -0.0082 * PL1 ^ 2 + 0.0598 * PL1
                Case 6
                    PL1 = Math.Min(PL1, 4.0)
                    Soil_EST_BondPL_Xp_P_94_240 = -0.0029 * PL1 ^ 2 + 0.0267 * PL1
            End Select

            Soil_EST_BondPL_Xp_P_94_240 = Soil_EST_BondPL_Xp_P_94_240 * 1000 ''eq in kPa/m
            If MyU > 2 Then

                Soil_EST_BondPL_Xp_P_94_240 = Soil_EST_BondPL_Xp_P_94_240 * (UnitConvert(1).PR / UnitConvert(MyU - 1).PR)
            ElseIf MyU = 1 Then
                'convert from stress to stress/L
                Soil_EST_BondPL_Xp_P_94_240 = Soil_EST_BondPL_Xp_P_94_240 * 0.001  '' kips/ft^2
                Soil_EST_BondPL_Xp_P_94_240 = Soil_EST_BondPL_Xp_P_94_240 * (UnitConvert(1).fc / UnitConvert(MyU - 1).fc * 1000) ''YES (but why?)
            End If
        Catch ex As Exception
            'do nothing

        End Try
        Soil_EST_BondPL_Xp_P_94_240 = Math.Round(Soil_EST_BondPL_Xp_P_94_240, UnitConvert(MyU - 1).rS)

    End Function
    ''' <summary>
    ''' Friction angle from clay content x1 in percent, using two quadratic curves. By default it
    ''' returns the lower-constant curve y2; with ReturnAverageVAL it returns the mean of both. x1
    ''' is not modified.
    ''' </summary>
    Public Function Soil_EST_FRcvClays(ByRef x1 As Double, Optional ReturnAverageVAL As Boolean = False) As Double
        '===============================
        '   X1 is reported in percentage for the clay content
        '   the curves fit the format y(x)= A(x^2) + B*x + C
        'A is positive, which yelds two vertexes(vertices)  but the x1 must be < 91% so only the final branch of the convex curve is considered after teh vertex (lowest attaine point). the relevant coordinates are
        'adn the y shellds the minimum value attainable
        '===============================

        'maybe also they typed two digits less after the comma

        Dim y2 As Double = 0.001224 * (x1 ^ 2) - 0.273287 * x1 + 33.572028 'friction angle
        Dim y1 As Double = 0.001265 * (x1 ^ 2) - 0.276911 * x1 + 38.565035 'friction angle
        ' At x1 = 40, y2 ≈ 24.60 and y1 ≈ 29.51, so the average is ≈ 27.06.
        Dim y3 = (y2 + y1) / 2
        Dim y4 As Double = y2
        If ReturnAverageVAL Then
            y4 = y3
        End If

        Return y4
    End Function


    ''' <summary>
    ''' Fills a grid of strings (first index is the field, second is the table line) with a header
    ''' and one line per soil layer, then hands it to DrawTableGR and writes a notation line
    ''' beneath.
    ''' </summary>
    Public Sub Print_SoilStatTable(ByRef SL() As Soil, ByRef g As Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, MyFontTitle As System.Drawing.Font, MyFontCells As System.Drawing.Font)
        '*** create the table of necessary steps
        '*** ***************************************************
        Dim MaxNumLayer = SL.GetUpperBound(0)
        Dim CellsString(9, MaxNumLayer + 2) As String
        Dim RowNo As Integer
        Dim ColNo As Integer
        ' ReDim reallocates the grid with one line fewer than the Dim: two header lines plus
        ' layers 1 to MaxNumLayer.
        ReDim CellsString(9, MaxNumLayer + 1)
        '*** Cells(col,riga)
        CellsString(0, 0) = "Soil"
        CellsString(0, 1) = "Type"
        CellsString(1, 0) = "Used"
        CellsString(1, 1) = "Vary"
        CellsString(2, 0) = "Stat"
        CellsString(2, 1) = "Type"
        CellsString(3, 0) = "STD"
        CellsString(3, 1) = "Fr"
        CellsString(4, 0) = "STD"
        CellsString(4, 1) = "c'"
        CellsString(5, 0) = "STD"
        CellsString(5, 1) = "Su"
        CellsString(6, 0) = "STD"
        CellsString(6, 1) = "E"
        CellsString(7, 0) = "STD"
        CellsString(7, 1) = "K"
        CellsString(8, 0) = "STD"
        CellsString(8, 1) = "EXP"
        CellsString(9, 0) = "STD"
        CellsString(9, 1) = "Rur"


        ' SL(0) is never shown. Layer k goes on line k + 1, below the two header lines.
        For RowNo = 1 To MaxNumLayer
            ColNo = RowNo + 1
            If SL(RowNo).Name <> "" Then
                CellsString(0, ColNo) = SL(RowNo).Name
            Else
                CellsString(0, ColNo) = " "
            End If
            If SL(RowNo).UseInVariation Then
                CellsString(1, ColNo) = "Yes"
            Else
                CellsString(1, ColNo) = "No"
            End If
            If SL(RowNo).Use_Percentages Then
                CellsString(2, ColNo) = "%"
            Else
                CellsString(2, ColNo) = "VAL."
            End If
            If SL(RowNo).UseInVariation Then
                ' Each stat cell reads "STD, lower+upper" at two decimals. For example 1.234, 2
                ' and 3 give "1.23, 2+3".
                CellsString(3, ColNo) = Math.Round(SL(RowNo).STD_Fr, 2) & ", " & Math.Round(SL(RowNo).LIMmD_Fr, 2) & "+" & Math.Round(SL(RowNo).LIMmU_Fr, 2)
                CellsString(4, ColNo) = Math.Round(SL(RowNo).STD_c, 2) & ", " & Math.Round(SL(RowNo).LIMmD_c, 2) & "+" & Math.Round(SL(RowNo).LIMmU_c, 2)
                CellsString(5, ColNo) = Math.Round(SL(RowNo).STD_Su, 2) & ", " & Math.Round(SL(RowNo).LIMmD_Su, 2) & "+" & Math.Round(SL(RowNo).LIMmU_Su, 2)
                CellsString(6, ColNo) = Math.Round(SL(RowNo).STD_E, 2) & ", " & Math.Round(SL(RowNo).LIMmD_E, 2) & "+" & Math.Round(SL(RowNo).LIMmU_E, 2)
                CellsString(7, ColNo) = Math.Round(SL(RowNo).STD_K, 2) & ", " & Math.Round(SL(RowNo).LIMmD_K, 2) & "+" & Math.Round(SL(RowNo).LIMmU_K, 2)
                CellsString(8, ColNo) = Math.Round(SL(RowNo).STD_mE, 2) & ", " & Math.Round(SL(RowNo).LIMmD_mE, 2) & "+" & Math.Round(SL(RowNo).LIMmU_mE, 2)
                CellsString(9, ColNo) = Math.Round(SL(RowNo).STD_Rur, 2) & ", " & Math.Round(SL(RowNo).LIMmD_Rur, 2) & "+" & Math.Round(SL(RowNo).LIMmU_Rur, 2)


            Else
                CellsString(3, ColNo) = "N/A"
                CellsString(4, ColNo) = "N/A"
                CellsString(5, ColNo) = "N/A"
                CellsString(6, ColNo) = "N/A"
                CellsString(7, ColNo) = "N/A"
                CellsString(8, ColNo) = "N/A"
                CellsString(9, ColNo) = "N/A"

            End If

        Next

        '*** entire table
        Dim MySTR As String = "Table: Statistical Parameters for Soils"
        ' ColNo holds the last filled line, MaxNumLayer + 1, after the loop. If SL has no layer
        ' beyond index 0, it stays 0.
        DrawTableGR(g, True, 0, ColNo, 1, MyXo, MyYo, CellsString, True, MySTR, 8, 700, MyFontTitle, MyFontCells, False)

        Dim fillBrush As New SolidBrush(Color.Black)
        Dim MyFont2 As New Font("Arial", 10, FontStyle.Regular)
        MySTR = "Notation: STD= Standard Deviation, - min Factor x STD + max factor x STD"
        ' The note is placed (MaxNumLayer + 3)·20 below MyYo, for example 160 for five layers.
        g.DrawString(MySTR, MyFont2, fillBrush, MyXo, MyYo + (MaxNumLayer + 3) * 20)
        ' Only the brush and font made here are disposed. The two fonts passed in belong to the
        ' caller.
        fillBrush.Dispose()
        MyFont2.Dispose()


    End Sub

    ''' <summary>
    ''' Multiplies every dimensional field of S by the matching factor of U (stress, cohesion, unit
    ''' weight, length, pressure and so on). It then optionally rounds a subset of the fields to U's
    ''' digit counts.
    ''' </summary>
    Public Sub ModifyUnits_Soil(ByRef S As Soil, ByVal U As UnitConversion, ByVal DoRound As Boolean)

        S.c *= U.c
        S.Su *= U.c
        S.gd *= U.g
        S.gt *= U.g
        S.Kx *= U.L
        S.Kz *= U.L
        S.Pa *= U.S
        S.E *= U.S
        S.Eu *= U.S
        S.Pref *= U.S
        S.RockQu *= U.S
        S.RockQt *= U.S
        S.qBearingULT *= U.S
        ' Quantities per length, such as f, Kwu and Ks_Nails, take the stress factor divided by
        ' the length factor.
        S.f *= U.S / U.L
        S.kReese *= U.Fsub
        S.Kwu *= U.S / U.L
        S.Ks_Nails *= U.S / U.L
        S.Bond *= U.PR
        S.BondNails *= U.PR
        S.qC *= U.S
        S.qS *= U.S
        S.SVeff *= U.S
        S.SVtot *= U.S
        S.PL *= U.fc
        S.SuStart *= U.S
        S.RockJoint_Thickness *= U.Dx
        S.RockJoint_Spacing *= U.Dx

        ' RockQu, RockQt, f, kReese, qC, qS, SVeff, SVtot and the joint sizes are converted but
        ' never rounded here.
        If DoRound Then

            S.c = Math.Round(S.c, U.rc)
            S.Su = Math.Round(S.Su, U.rc)
            S.gd = Math.Round(S.gd, U.rg)
            S.gt = Math.Round(S.gt, U.rg)
            ' Kx and Kz are rounded only above 0.1, so small values keep their precision instead
            ' of collapsing toward 0.
            If S.Kx > 0.1 Then
                S.Kx = Math.Round(S.Kx, U.rD)
            End If
            If S.Kz > 0.1 Then
                S.Kz = Math.Round(S.Kz, U.rD)
            End If
            S.Pa = Math.Round(S.Pa, U.rS)
            S.Pref = Math.Round(S.Pref, U.rS)
            S.E = Math.Round(S.E, U.rS)
            S.Eu = Math.Round(S.Eu, U.rS)
            S.qBearingULT = Math.Round(S.qBearingULT, U.rS)
            ' Ks_Nails and Kwu always round to two decimals, regardless of U.
            S.Ks_Nails = Math.Round(S.Ks_Nails, 2)
            S.Kwu = Math.Round(S.Kwu, 2)
            S.Bond = Math.Round(S.Bond, U.rfc)
            S.BondNails = Math.Round(S.BondNails, U.rfc)
            S.PL = Math.Round(S.PL, U.rfc)
            S.SuStart = Math.Round(S.SuStart, U.rc)

        End If

    End Sub

End Module
