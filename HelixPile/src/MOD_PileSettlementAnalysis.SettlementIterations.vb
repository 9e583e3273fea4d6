' Builds pile-head load-settlement curves for helical piles. For each prescribed displacement it
' starts at plate 0, reads that plate's load from its load-displacement curve, then marches
' element by element along the shaft. Each element's axial shortening is added to the displacement
' and each side-friction spring's load to the axial force, and further plate loads are picked up
' where their positions are reached. The linear-stiffness and nonlinear-section variants share
' this marching through IterateShaftSprings_P and IterateShaftSprings_P_NLshaft, and both read
' curves with ReturnPatY and ReturnYatP. Curves are PYresponse pairs of y and P arrays, indexed
' from zero with a zero origin, sized by ResizePYresponse and assumed ascending for interpolation.
' The remaining functions supply averaged moduli, footing and spring settlements, curve generation
' and softening, and trapezoidal friction between stress-point nodes.
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        '______________________________________________________________________________________________________________
        '
        '               DETAILED METHOD AXIAL LOAD TRANSFER CURVES CALCULATOR SUBROUTINES
        '______________________________________________________________________________________________________________
        '
        Public Sub IterateSettlementsDetailedMethod(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef PYplates() As MOD_HelicalPileResults.PYresponse, ByRef PYshaft() As MOD_HelicalPileResults.PYresponse, ByRef kShaft() As Double, ByRef kfree As Double, ByRef yInput() As Double, Optional PerformCheckAbovePlates As Boolean = False, Optional nDivsAbove As Integer = 25)
            ' Produces one point of the head curve for each yInput entry above index 0. Each pass
            ' restarts at plate 0 with displacement yInput(i), so yInput(0) is not read and PY(0)
            ' is forced to the origin. Element compression uses the linear kShaft stiffness
            ' through DX_Spring. Order matters: plate v's load is added only after the shaft
            ' between the previous plate and plate v has been marched, so the plate sees the
            ' displacement accumulated up to it.
            Dim v As Integer = 0
            Dim Ph As Double, yh As Double
            Dim Ptemp As Double, yTemp As Double, Pshaft As Double
            Dim y As Double, P As Double, i As Integer, nP As Integer
            Dim MYjshaft0 As Integer, Mji As Integer
            '
            Dim iD As Integer = yInput.GetUpperBound(0)
            ' nPY is the highest plate index; plates 1 to nPY are added during the march, while
            ' plate 0 only seeds the load.
            Dim nPY As Integer = PYplates.GetUpperBound(0)
            '
            ResizePYresponse(PY, iD)
            Dim nShaft As Integer = PYshaft.GetUpperBound(0)
            '
            PY.y(0) = 0.0 : PY.P(0) = 0.0
            '
            For i = 1 To iD
                ' Indices reset on each pass: MYjshaft0 is the first element of the next segment
                ' to march, Mji its last, and v = 0 selects the starting plate.
                MYjshaft0 = 0 : Mji = 0 : v = 0
                y = yInput(i)
                Ph = ReturnPatY(PYplates(v), y)
                '
                If PYshaft.Count = 0 Then Exit Sub
                If nPY > 0 Then
                    For v = 1 To nPY
                        ' Advances Mji to the shaft element at plate v's position. It stops on a
                        ' match rounded to three decimals, at the first element past the plate, or
                        ' at nShaft. Example: with elements at 0.0, 0.5 and 1.0 and a plate at
                        ' 1.0004, rounding makes 1.0 match, so Mji stops at 2.
                        Do While PYshaft(Mji).POS <= PYplates(v).POS
                            If Math.Round(PYplates(v).POS, 3) = Math.Round(PYshaft(Mji).POS, 3) Then Exit Do
                            Mji = Mji + 1
                            If Mji = nShaft Then Exit Do
                        Loop
                        ' IterateShaftSprings_P returns the axial load and hands back the
                        ' displacement through its last argument, so yTemp holds a load and Pshaft
                        ' a displacement here. The next segment starts one element past the plate
                        ' so that element is not marched twice.
                        yTemp = IterateShaftSprings_P(Ph, y, PYshaft, kShaft, MYjshaft0, Mji, Pshaft)
                        Ph = yTemp : y = Pshaft : MYjshaft0 = Mji + 1
                        ' Plate v's load is read at the displacement accumulated so far and added
                        ' on top of the shaft load.
                        yTemp = ReturnPatY(PYplates(v), y)
                        Ph = Ph + yTemp
                    Next
                End If
                ' Marches any elements past the last plate up to nShaft; skipped when the plate
                ' loop has already reached nShaft.
                If MYjshaft0 <= nShaft Then
                    Mji = nShaft
                    yTemp = IterateShaftSprings_P(Ph, y, PYshaft, kShaft, MYjshaft0, Mji, Pshaft)
                    Ph = yTemp : y = Pshaft
                End If
                '
                If kfree > 0.0 Then
                    Ptemp = DX_Spring(Ph, kfree)
                    y = y + Ptemp
                End If
                '
                PY.y(i) = y : PY.P(i) = Ph
            Next i
            '
            '____________________________________________________________________________________
            'If requested perform check for strain hardening when the snow above LTR >= 1.5 DLTR
            '____________________________________________________________________________________
            '
            If PerformCheckAbovePlates Then
                ' i1 becomes the first shaft element positioned past the last plate; it stays 0 if
                ' there is none.
                Dim i1 As Integer = 0
                For i = 0 To nShaft
                    If PYshaft(i).POS > PYplates(nPY).POS Then i1 = i : Exit For
                Next i
                ' The check runs only when more than three times nDivsAbove elements lie past the
                ' last plate, which keeps each step at least 3 elements. Example: nShaft 200, i1
                ' 100 and nDivsAbove 25 give 100 > 75 and DLstrh 4.
                If nShaft - i1 > nDivsAbove * 3 Then
                    Dim DLstrh As Integer = nShaft - i1
                    ' CInt rounds to the nearest integer (halves to even), so DLstrh times
                    ' nDivsAbove can exceed the available elements. For example, 90/25 = 3.6
                    ' becomes 4, and the trial loop then stops at i = 23 when Mji falls below i1.
                    DLstrh = CInt(DLstrh / nDivsAbove)
                    Dim PYstrh As New MOD_HelicalPileResults.PYresponse
                    ReDim PYstrh.P(nDivsAbove)
                    ReDim PYstrh.y(nDivsAbove)
                    'COMPLETE THE TRIAL RUN TO COMPUTE ALL BASE STRAIN HARDENING ACCELERATIONS
                    For i = 1 To nDivsAbove
                        yTemp = 0.0
                        MYjshaft0 = nShaft - (i - 1) * DLstrh : Mji = MYjshaft0 - DLstrh
                        ' When the segment start would fall before i1, the trial arrays are cut to
                        ' the trials already run and the loop ends.
                        If Mji < i1 Then ReDim Preserve PYstrh.P(i - 1) : ReDim Preserve PYstrh.y(i - 1) : Exit For
                        yh = 0.0 : y = yInput(1)
                        PYstrh.P(i) = IterateShaftSprings_P(yh, y, PYshaft, kShaft, Mji, nShaft, yTemp)
                        PYstrh.y(i) = yTemp
                    Next i
                    Dim MaxIi As Integer = -1
                    ' Searches back from the longest segment for the last trial whose load and
                    ' displacement are both below the first point of the full-pile curve, so the
                    ' prepended points keep the combined curve increasing.
                    For i = PYstrh.P.GetUpperBound(0) To 1 Step -1
                        If PYstrh.P(i) < PY.P(1) And PYstrh.y(i) < PY.y(1) Then MaxIi = i : Exit For
                    Next i
                    If MaxIi >= 1 Then
                        ' Keeps the origin and the trials up to MaxIi, then appends every
                        ' full-pile point after index 0, giving MaxIi + iD + 1 entries that
                        ' Array_Copy writes back into PY.
                        ReDim Preserve PYstrh.y(MaxIi) : ReDim Preserve PYstrh.P(MaxIi)
                        For i = 1 To PY.P.GetUpperBound(0)
                            MaxIi = MaxIi + 1
                            ReDim Preserve PYstrh.y(MaxIi) : ReDim Preserve PYstrh.P(MaxIi)
                            PYstrh.y(MaxIi) = PY.y(i) : PYstrh.P(MaxIi) = PY.P(i)
                        Next i
                        '
                        Array_Copy(PYstrh.P, PY.P, -1.0)
                        Array_Copy(PYstrh.y, PY.y, -1.0)
                        '
                    End If
                End If
            End If
            '
        End Sub
        ''' <summary>
        ''' Same marching as IterateSettlementsDetailedMethod, for the tension case, without the
        ''' above-plate check. It has no early return for an empty shaft array, so PYshaft must hold
        ''' at least one element.
        ''' </summary>
        Public Sub IterateSettlementsDetailedMethod_TENSION(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef PYplates() As MOD_HelicalPileResults.PYresponse, ByRef PYshaft() As MOD_HelicalPileResults.PYresponse, ByRef kShaft() As Double, ByRef kfree As Double, ByRef yInput() As Double)
            '
            Dim v As Integer = 0
            Dim Ph As Double, yh As Double
            Dim Ptemp As Double, yTemp As Double, Pshaft As Double
            Dim y As Double, P As Double, i As Integer, nP As Integer
            Dim MYjshaft0 As Integer, Mji As Integer
            '
            Dim iD As Integer = yInput.GetUpperBound(0)
            Dim nPY As Integer = PYplates.GetUpperBound(0)
            '
            ResizePYresponse(PY, iD)
            Dim nShaft As Integer = PYshaft.GetUpperBound(0)
            '
            PY.y(0) = 0.0 : PY.P(0) = 0.0
            '
            For i = 1 To iD
                MYjshaft0 = 0 : Mji = 0 : v = 0
                y = yInput(i)
                Ph = ReturnPatY(PYplates(v), y)
                'Solve for all soil springs top down
                If nPY > 0 Then
                    For v = 1 To nPY
                        Do While PYshaft(Mji).POS <= PYplates(v).POS
                            If Math.Round(PYplates(v).POS, 3) = Math.Round(PYshaft(Mji).POS, 3) Then Exit Do
                            Mji = Mji + 1
                            If Mji = nShaft Then Exit Do
                        Loop
                        yTemp = IterateShaftSprings_P(Ph, y, PYshaft, kShaft, MYjshaft0, Mji, Pshaft)
                        Ph = yTemp : y = Pshaft : MYjshaft0 = Mji + 1
                        yTemp = ReturnPatY(PYplates(v), y)
                        Ph = Ph + yTemp
                    Next
                End If
                If MYjshaft0 <= nShaft Then
                    Mji = nShaft
                    yTemp = IterateShaftSprings_P(Ph, y, PYshaft, kShaft, MYjshaft0, Mji, Pshaft)
                    Ph = yTemp : y = Pshaft
                End If
                If kfree > 0.0 Then
                    Ptemp = DX_Spring(Ph, kfree)
                    y = y + Ptemp
                End If
                '
                PY.y(i) = y : PY.P(i) = Ph
            Next i
            '
        End Sub
        ''' <summary>
        ''' Builds a curve from plate 0 and shaft element 0 only. IgnoreSoilSprings is passed as
        ''' True, so Ph stays the plate load and only element 0's nonlinear shortening, taken from
        ''' its kShaft curve, is added to the displacement stored in PY.y.
        ''' </summary>
        Public Sub IterateSettlementsPlateBaseNoShaft_NLstrSECTION(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef PYplates() As MOD_HelicalPileResults.PYresponse, ByRef PYshaft() As MOD_HelicalPileResults.PYresponse, ByRef kShaft As List(Of MOD_HelicalPileResults.PYresponse), ByRef kfree As Double, ByRef yInput() As Double, Optional PerformCheckAbovePlates As Boolean = False, Optional nDivsAbove As Integer = 25)
            Dim v As Integer = 0
            Dim Ph As Double, yh As Double
            Dim Ptemp As Double, yTemp As Double, Pshaft As Double
            Dim y As Double, P As Double, i As Integer, nP As Integer
            Dim MYjshaft0 As Integer, Mji As Integer
            '
            Dim iD As Integer = yInput.GetUpperBound(0)
            Dim nPY As Integer = PYplates.GetUpperBound(0)
            '
            ResizePYresponse(PY, iD)
            Dim nShaft As Integer = PYshaft.GetUpperBound(0)
            '
            PY.y(0) = 0.0 : PY.P(0) = 0.0
            '
            nShaft = PYshaft.GetUpperBound(0)
            '
            For i = 1 To iD
                MYjshaft0 = 0 : Mji = 0 : v = 0
                y = yInput(i)
                Ph = ReturnPatY(PYplates(v), y)
                IterateShaftSprings_P_NLshaft(Ph, y, PYshaft, kShaft, MYjshaft0, Mji, yTemp, True)
                PY.y(i) = yTemp : PY.P(i) = Ph
            Next i
        End Sub
        '______________________________________________________________________________________________________________
        '
        '               DETAILED METHOD NON-LINEAR STRUCTURAL RESPONSE SECTION 
        '______________________________________________________________________________________________________________
        '
        Public Sub IterateSettlementsDetailedMethod_NLstrSECTION(ByVal IgnoreSoilSprings As Boolean, ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef PYplates() As MOD_HelicalPileResults.PYresponse, ByRef PYshaft() As MOD_HelicalPileResults.PYresponse, ByRef kShaft As List(Of MOD_HelicalPileResults.PYresponse), ByRef kfree As Double, ByRef yInput() As Double, Optional PerformCheckAbovePlates As Boolean = False, Optional nDivsAbove As Integer = 25)
            ' Nonlinear-section version of IterateSettlementsDetailedMethod: each element's
            ' shortening comes from its kShaft load-displacement curve through ReturnYatP. When
            ' IgnoreSoilSprings is True all shaft friction is dropped, so only plate loads and
            ' section compression shape the curve. The marching, free-length spring and
            ' above-plate check follow the linear version step for step.
            Dim v As Integer = 0
            Dim Ph As Double, yh As Double
            Dim Ptemp As Double, yTemp As Double, Pshaft As Double
            Dim y As Double, P As Double, i As Integer, nP As Integer
            Dim MYjshaft0 As Integer, Mji As Integer
            '
            Dim iD As Integer = yInput.GetUpperBound(0)
            Dim nPY As Integer = PYplates.GetUpperBound(0)
            '
            ResizePYresponse(PY, iD)
            Dim nShaft As Integer = PYshaft.GetUpperBound(0)
            '
            PY.y(0) = 0.0 : PY.P(0) = 0.0
            '
            For i = 1 To iD
                MYjshaft0 = 0 : Mji = 0 : v = 0
                y = yInput(i)
                Ph = ReturnPatY(PYplates(v), y)
                'Solve for all soil springs top down
                If nPY > 0 Then
                    For v = 1 To nPY
                        Do While PYshaft(Mji).POS <= PYplates(v).POS
                            If Math.Round(PYplates(v).POS, 3) = Math.Round(PYshaft(Mji).POS, 3) Then Exit Do
                            Mji = Mji + 1
                            If Mji = nShaft Then Exit Do
                        Loop
                        yTemp = IterateShaftSprings_P_NLshaft(Ph, y, PYshaft, kShaft, MYjshaft0, Mji, Pshaft, IgnoreSoilSprings)
                        Ph = yTemp : y = Pshaft : MYjshaft0 = Mji + 1
                        yTemp = ReturnPatY(PYplates(v), y)
                        Ph = Ph + yTemp
                    Next
                End If
                If MYjshaft0 <= nShaft Then
                    Mji = nShaft
                    yTemp = IterateShaftSprings_P_NLshaft(Ph, y, PYshaft, kShaft, MYjshaft0, Mji, Pshaft, IgnoreSoilSprings)
                    Ph = yTemp : y = Pshaft
                End If
                If kfree > 0.0 Then
                    Ptemp = DX_Spring(Ph, kfree)
                    y = y + Ptemp
                End If
                '
                PY.y(i) = y : PY.P(i) = Ph
            Next i
            '
            '____________________________________________________________________________________
            'If requested perform check for strain hardening when the snow above LTR >= 1.5 DLTR
            '____________________________________________________________________________________
            '
            If PerformCheckAbovePlates Then
                Dim i1 As Integer = 0
                For i = 0 To nShaft
                    If PYshaft(i).POS > PYplates(nPY).POS Then i1 = i : Exit For
                Next i
                If nShaft - i1 > nDivsAbove * 3 Then
                    Dim DLstrh As Integer = nShaft - i1
                    DLstrh = CInt(DLstrh / nDivsAbove)
                    Dim PYstrh As New MOD_HelicalPileResults.PYresponse
                    ReDim PYstrh.P(nDivsAbove)
                    ReDim PYstrh.y(nDivsAbove)
                    'COMPLETE THE TRIAL RUN TO COMPUTE ALL BASE STRAIN HARDENING ACCELERATIONS
                    For i = 1 To nDivsAbove
                        yTemp = 0.0
                        MYjshaft0 = nShaft - (i - 1) * DLstrh : Mji = MYjshaft0 - DLstrh
                        If Mji < i1 Then ReDim Preserve PYstrh.P(i - 1) : ReDim Preserve PYstrh.y(i - 1) : Exit For
                        yh = 0.0 : y = yInput(1)
                        ' Trials use the nonlinear sections and the same IgnoreSoilSprings setting
                        ' as the main curve, so the spliced points are consistent with it.
                        PYstrh.P(i) = IterateShaftSprings_P_NLshaft(yh, y, PYshaft, kShaft, Mji, nShaft, yTemp, IgnoreSoilSprings)
                        PYstrh.y(i) = yTemp
                    Next i
                    Dim MaxIi As Integer = -1
                    For i = PYstrh.P.GetUpperBound(0) To 1 Step -1
                        If PYstrh.P(i) < PY.P(1) And PYstrh.y(i) < PY.y(1) Then MaxIi = i : Exit For
                    Next i
                    If MaxIi >= 1 Then
                        ReDim Preserve PYstrh.y(MaxIi) : ReDim Preserve PYstrh.P(MaxIi)
                        For i = 1 To PY.P.GetUpperBound(0)
                            MaxIi = MaxIi + 1
                            ReDim Preserve PYstrh.y(MaxIi) : ReDim Preserve PYstrh.P(MaxIi)
                            PYstrh.y(MaxIi) = PY.y(i) : PYstrh.P(MaxIi) = PY.P(i)
                        Next i
                        '
                        Array_Copy(PYstrh.P, PY.P, -1.0)
                        Array_Copy(PYstrh.y, PY.y, -1.0)
                        '
                    End If
                End If
            End If
            '
        End Sub
        ''' <summary>
        ''' Marches elements i1 through i2 inclusive. Each element first shortens under the load
        ''' carried so far, then its friction spring adds load at the displacement that includes
        ''' that shortening. Friction is skipped where the curve's y(1) is not positive, and
        ''' compression where the stiffness is not positive. Example: Pbot 10 and yBot 0.010; an
        ''' element whose DX_Spring gives 0.001 moves y to 0.011, and if its curve gives 2 there, p
        ''' becomes 12. i1 and i2 are not changed.
        ''' </summary>
        Public Function IterateShaftSprings_P(ByRef Pbot As Double, ByRef yBot As Double, ByRef PYshaft() As MOD_HelicalPileResults.PYresponse, ByRef kShaft() As Double, ByRef i1 As Integer, ByRef i2 As Integer, ByRef yTop As Double) As Double
            Dim y As Double = yBot, p As Double = Pbot
            '
            Dim Pi As Double, yi As Double
            Dim Ptemp(i2) As Double
            For i = i1 To i2
                If kShaft(i) > 0.0 Then
                    yi = DX_Spring(p, kShaft(i))
                    Ptemp(i) = yi : y = y + yi
                End If
                If PYshaft(i).y(1) > 0.0 Then
                    Pi = ReturnPatY(PYshaft(i), y)
                    p = p + Pi
                End If
            Next i
            yTop = y
            Return p
        End Function
        ''' <summary>
        ''' Nonlinear counterpart of IterateShaftSprings_P: shortening is read from each element's
        ''' kShaft curve at the current load, and only curves with more than one point take part.
        ''' When IgnoreSoilSprings is True no friction is added, so the return value equals Pbot and
        ''' only yTop changes.
        ''' </summary>
        Public Function IterateShaftSprings_P_NLshaft(ByRef Pbot As Double, ByRef yBot As Double, ByRef PYshaft() As MOD_HelicalPileResults.PYresponse, ByRef kShaft As List(Of MOD_HelicalPileResults.PYresponse), ByRef i1 As Integer, ByRef i2 As Integer, ByRef yTop As Double, ByVal IgnoreSoilSprings As Boolean) As Double
            Dim p As Double = Pbot
            Dim y As Double = yBot
            Dim Pi As Double, yi As Double
            Dim Ptemp(i2) As Double
            '
            If Not IgnoreSoilSprings Then
                'DESCRIPTION:  THIS OPTION USES THE EXACT CURRENT LINE LOADING AND IS NOT OPTIMIZED FOR THE MOST ACCURATE AND EFFICIENT ANALYSIS
                For i = i1 To i2
                    If kShaft(i).P.GetUpperBound(0) > 0 Then
                        ' Loads beyond the curve's last point return its last displacement instead
                        ' of extrapolating.
                        yi = ReturnYatP(kShaft(i), p)
                        Ptemp(i) = yi : y = y + yi
                    End If
                    If PYshaft(i).y(1) > 0.0 Then
                        Pi = ReturnPatY(PYshaft(i), y)
                        p = p + Pi
                    End If
                Next i
                yTop = y
            Else
                For i = i1 To i2
                    If kShaft(i).P.GetUpperBound(0) > 0 Then
                        yi = ReturnYatP(kShaft(i), p)
                        Ptemp(i) = yi : y = y + yi
                    End If
                Next i
                yTop = y
            End If
            '
            Return p
            '
        End Function
        ''' <summary>
        ''' Averages, over every soil layer at stress point MyN, the modulus SoilModel_ReturnE gives
        ''' at that layer's effective vertical stress. It also averages the shear modulus G =
        ''' E/(2(1+v)) from each layer's Poisson ratio and returns it through Gave. Example: E 20000
        ''' with v 0.25 gives G 8000. Without stress points both results are 0.
        ''' </summary>
        Public Function ReturnAverageE(ByRef MyN As Integer, ByRef Gave As Double, ByRef IsForSideB As Boolean, ByRef HRES As MOD_HelicalPileResults.HelicalPileResults) As Double
            '
            Dim i As Integer, ib As Integer
            Dim SL_G() As Double, SLE() As Double
            Dim SL_E As Double = 0.0, SL_Eave As Double = 0.0, SL_Gave As Double = 0.0, SL_Eins As Double = 0.0
            '
            If HRES.StressPoints Is Nothing = False Then
                ib = HRES.StressPoints(MyN).SL.GetUpperBound(0)
                ReDim SLE(ib) : ReDim SL_G(ib)
                For i = 0 To ib
                    SLE(i) = SoilModel_ReturnE(HRES.StressPoints(MyN).SL(i), HRES.StressPoints(MyN).SVeff(i), IsForSideB)
                    SL_G(i) = SLE(i) / (2.0 * (1 + HRES.StressPoints(MyN).SL(i).v))
                    SL_Eins = SL_Eins + SLE(i) : SL_Gave = SL_Gave + SL_G(i)
                Next i
                ' These are plain means over ib + 1 layers, not weighted by layer thickness.
                SL_Eave = SL_Eins / (1 + ib)
                SL_Gave = SL_Gave / (1 + ib)
            End If
            Gave = SL_Gave
            Return SL_Eave
        End Function

        '           CIRCULAR FOOTING
        Public Function CircularFooting_Settlement(ByRef qA As Double, ByRef Eb As Double, ByRef Dbase As Double, ByRef v As Double)
            '
            'PURPOSE:   To determine the settlement for a circular footing.
            '
            Dim As1 As Double = 0.85
            ' Returns (π/4)(qA/Eb)·Dbase·(1−v²)·0.85, or 0 when Eb is 0. The function has no
            ' declared type, so the Double comes back as Object. Example: qA 100, Eb 10000, Dbase
            ' 1 and v 0.3 give 0.7854 × 0.01 × 0.91 × 0.85 ≈ 0.00608.
            Dim St As Double
            If Eb <> 0.0 Then St = (Math.PI / 4.0) * (qA / Eb) * Dbase * (1 - (v ^ 2)) * As1 Else St = 0.0
            Return St
            '
        End Function
        ''' <summary>
        ''' Strain from a hyperbola with asymptote qa/rF, raised to exp: ε =
        ''' (qa/rF)/(2·E50)·(Δσ/(qa/rF − Δσ))^exp, where Δσ = s1 − s3. Example: qa 100, rF 0.9, E50
        ''' 5000, Δσ 50 and exp 1 give 111.1/10000 × 0.818 ≈ 0.0091. The ratio grows without bound
        ''' as Δσ nears qa/rF.
        ''' </summary>
        Public Shared Function ExponentialModel_Strain(ByRef E50 As Double, ByRef rF As Double, ByRef s1 As Double, ByRef s3 As Double, ByRef qa As Double, ByRef exp As Double) As Double
            '
            'DESCRIPTION:   Hyperbolic Strain Equation
            '
            Return qa / rF / (2.0 * E50) * ((s1 - s3) / (qa / rF - (s1 - s3))) ^ exp
            '
        End Function
        ''' <summary>
        ''' Modulus from the remaining deviator capacity over strain, (qa − (s1 − s3))/e1. Example:
        ''' qa 100, Δσ 40 and e1 0.01 give 6000. For e1 of 0 or less, E stays at its default 0.
        ''' </summary>
        Public Shared Function ExponentialModel_EquivalentE(ByRef qa As Double, ByRef s1 As Double, ByRef s3 As Double, ByRef e1 As Double) As Double
            '
            'DESCRIPTION:   Hyperbolic Strain Equation
            '
            Dim E As Double
            If e1 > 0.0 Then E = (qa - (s1 - s3)) / e1
            Return E
            '
        End Function
        ''' <summary>
        ''' Spring displacement ln(RATj)·τ/(2G)·Ds·ratio^MyEXP, with τ as a load over the area
        ''' PER·DL. Type 0 uses the capacity Us for τ and Ps/Us as the ratio; any other type uses Ps
        ''' for τ and Ps/(Us − Ps). Example, type 0: RATj 10, Us 50, PER 1, DL 0.5, G 10000, Ds 0.3,
        ''' Ps 25 and MyEXP 0.5 give 2.303 × 0.005 × 0.3 × 0.707 ≈ 0.00244. RATj must be positive
        ''' for the logarithm.
        ''' </summary>
        Public Function VerticalSoilSpringSettlement(ByRef PER As Double, ByRef Ps As Double, ByRef Ds As Double, ByRef Us As Double, ByRef G As Double, ByRef DL As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef RATj As Double, ByRef MyEXP As Double, ByRef SpringType As Integer) As Double
            '
            Dim CJ As Double = Math.Log(RATj), tz As Double
            If SpringType = 0 Then
                Dim ty1 As Double = Us / (PER * DL)
                tz = CJ * (ty1 / (2 * G)) * Ds * (Ps / Us) ^ MyEXP
            ElseIf SpringType = 2 Then
                Dim ty1 As Double = Ps / (PER * DL)
                tz = CJ * (ty1 / (2 * G)) * Ds * (Ps / (Us - Ps)) ^ MyEXP
            Else
                Dim ty1 As Double = Ps / (PER * DL)
                tz = CJ * (ty1 / (2 * G)) * Ds * (Ps / (Us - Ps)) ^ MyEXP
            End If
            Return tz
            '
        End Function
        ''' <summary>
        ''' ReDim without Preserve replaces both arrays with n + 1 zeros, discarding any previous
        ''' points.
        ''' </summary>
        Public Shared Sub ResizePYresponse(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef n As Integer)
            ReDim PY.y(n) : ReDim PY.P(n)
        End Sub
        ''' <summary>
        ''' Fills only P with ascending load levels; y stays zero for the caller. Index 0 is 0,
        ''' indices 1–11 are tiny fractions of P(12) to refine the curve near the origin, and 12 to
        ''' nDIV+11 step evenly toward myPult. Then come the midpoint to myPult, PmaxPercent·myPult
        ''' and myPult. Example: nDIV 9 and myPult 100 give P(12..20) = 10…90, P(21) = 95, P(23) =
        ''' 100, P(11) = 2.5 and P(10) = 1. The order stays ascending only if PmaxPercent·myPult
        ''' lies between P(nDIV+12) and myPult.
        ''' </summary>
        Public Shared Sub PassPtoPYresponse(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef myPult As Double, ByRef nDIV As Integer, ByRef PmaxPercent As Double, ByRef OptConsiderOCR As Boolean, ByRef PPastMax As Double, Optional ExtraInitialRefinement As Double = 1.0)
            '
            Dim n0 As Integer = 12
            ResizePYresponse(PY, nDIV + n0 + 2)
            For i = n0 To nDIV + n0 - 1
                PY.P(i) = myPult * (i - n0 + 1) / (nDIV + 1)
            Next i
            ' An ExtraInitialRefinement above 1 pushes P(1)–P(7) closer to zero, most strongly for
            ' P(1), which is divided by its cube.
            PY.P(1) = PY.P(n0) / (500.0 * 10 ^ 6 * ExtraInitialRefinement ^ 3)
            PY.P(2) = PY.P(n0) / (200.0 * 10 ^ 6 * ExtraInitialRefinement ^ 2)
            PY.P(3) = PY.P(n0) / (100.0 * 10 ^ 6 * ExtraInitialRefinement ^ 1.5)
            PY.P(4) = PY.P(n0) / (10.0 * 10 ^ 6 * ExtraInitialRefinement)
            PY.P(5) = PY.P(n0) / (1 * 10 ^ 6 * ExtraInitialRefinement)
            PY.P(6) = PY.P(n0) / (500 * 10 ^ 3 * ExtraInitialRefinement ^ 0.75)
            PY.P(7) = PY.P(n0) / (1 * 10 ^ 3 * ExtraInitialRefinement ^ 0.5)
            PY.P(8) = PY.P(n0) / (1 * 10 ^ 2)
            PY.P(9) = PY.P(n0) / (5 * 10 ^ 1)
            PY.P(10) = PY.P(n0) / (1 * 10 ^ 1)
            PY.P(11) = PY.P(n0) / (4 * 10 ^ 0)
            PY.P(nDIV + n0) = 0.5 * (myPult + PY.P(nDIV + n0 - 1))
            PY.P(nDIV + n0 + 1) = PmaxPercent * myPult
            PY.P(nDIV + n0 + 2) = myPult
            If OptConsiderOCR Then
                ' When PPastMax is inserted into P, the y array is recreated at the new length,
                ' still all zero.
                If Array_InsertSequenceValue(PY.P, PPastMax) >= 0 Then ReDim PY.y(PY.P.GetUpperBound(0))
            End If
            '
        End Sub
        ''' <summary>
        ''' Turns a hardening curve into one that peaks at myPult at displacement eLIMIT =
        ''' ePeak·Rshear and then softens. The curve is scaled by the factor myPult over its load at
        ''' eLIMIT and cut at that point. It is then extended by nDIVs softening points toward
        ''' eFinal·Rshear and a two-point residual plateau out to the original last displacement.
        ''' Nothing changes when no positive load is found at eLIMIT.
        ''' </summary>
        Private Sub AdjustPYresponseSoftening(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef myPult As Double, ByRef ResidualRedRat As Double, ByRef ePeak As Double, ByRef eFinal As Double, ByRef Rshear As Double, ByRef nDIVs As Integer)
            '
            'PURPOSE:   To allow for softening of the py curve. Currently this is only applied to tension and uplift analysis.
            '
            Dim p As Double
            Dim eLIMIT As Double = ePeak * Rshear
            If Find_VALatX(PY.y, PY.P, eLIMIT, p, 0) AndAlso p > 0.0 Then
                Dim eStart As Integer = Find_StartPointInX(PY.y, eLIMIT)
                '
                Dim adf As Double = myPult / p
                MultiplyPY(PY, adf)
                ' The original last displacement is saved before truncation so the plateau can
                ' reach back to it.
                Dim eresidual As Double = PY.y(PY.y.GetUpperBound(0))
                '
                Dim ii As Integer = eStart
                ' An exact hit reuses eStart; otherwise the peak point goes in the next slot. The
                ' arrays are then cut so the peak is their last point.
                If PY.y(eStart) = eLIMIT Then
                    ii = eStart
                Else
                    ii = eStart + 1
                End If
                ReDim Preserve PY.P(ii), PY.y(ii)
                PY.P(ii) = myPult : PY.y(ii) = eLIMIT
                '
                Dim eFIN As Double = eFinal * Rshear
                Dim es As Double = 1.0
                ' eok is the slot after the last softening point, and it plus one more slot hold
                ' the plateau, so the arrays end at ii + nDIVs + 2.
                Dim eok As Integer = ii + nDIVs + 1 : ReDim Preserve PY.P(eok + 1), PY.y(eok + 1)
                For i = 1 To nDIVs
                    Dim [iF] As Integer = ii + i
                    Dim tX As Double = Math.PI * i / nDIVs, cX As Double = i / nDIVs
                    Dim cosTx As Double = Math.Cos(tX)
                    ' Displacement spacing follows cX^(1+cX), bunching points near the peak and
                    ' reaching eFIN exactly at cX = 1. Load follows a half cosine from myPult down
                    ' to myPult·(1 − ResidualRedRat). Example: ResidualRedRat 0.4 at cX 0.5 gives
                    ' 0.8·myPult at eLIMIT + 0.354·(eFIN − eLIMIT), ending at 0.6·myPult.
                    PY.y([iF]) = eLIMIT + (eFIN - eLIMIT) * cX ^ (es + cX)
                    PY.P([iF]) = myPult * (1 - 0.5 * ResidualRedRat + 0.5 * ResidualRedRat * cosTx)
                Next i
                ' Both plateau points keep the final softened load; the midpoint keeps
                ' displacement ascending only if eresidual exceeds eFIN.
                PY.y(eok) = 0.5 * (eFIN + eresidual) : PY.P(eok) = PY.P(eok - 1)
                PY.y(eok + 1) = eresidual : PY.P(eok + 1) = PY.P(eok - 1)
            End If
        End Sub
        ''' <summary>
        ''' Interpolates P at y with Find_VALatX over the ascending y values. Beyond the last y it
        ''' returns the last P, so the curve is held flat past its end.
        ''' </summary>
        Public Shared Function ReturnPatY(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef y As Double) As Double
            '
            Dim Pt As Double
            Dim ymax As Double = PY.y(PY.y.GetUpperBound(0))
            '
            If y <= ymax Then Find_VALatX(PY.y, PY.P, y, Pt, 0) Else Pt = PY.P(PY.P.GetUpperBound(0))
            Return Pt
            '
        End Function
        ''' <summary>
        ''' Inverse lookup of y at load p over the ascending P values; loads above the last P return
        ''' the last y, capping the displacement.
        ''' </summary>
        Public Shared Function ReturnYatP(ByRef PY As MOD_HelicalPileResults.PYresponse, ByRef p As Double) As Double
            '
            Dim y As Double
            Dim Pmax As Double = PY.P(PY.P.GetUpperBound(0))
            '
            If p <= Pmax Then Find_VALatX(PY.P, PY.y, p, y, 0) Else y = PY.y(PY.P.GetUpperBound(0))
            Return y
            '
        End Function
        ''' <summary>
        ''' Trapezoidal side friction between stress-point nodes i1 and i2. The node spacing is
        ''' written back through DL, then the result is 0.5·DL·PER·(tf1 + tf2). Example: DL 0.5, PER
        ''' 0.6 and tf 20 and 30 give 7.5.
        ''' </summary>
        Private Function IntegrateStressPointsShaftFriction(ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef i1 As Integer, ByRef i2 As Integer, ByRef PER As Double, ByRef DL As Double) As Double
            DL = StressPointDistanceFromNodes(i1, i2, STRP)
            Return 0.5 * DL * PER * (STRP.tf_shaft(i1) + STRP.tf_shaft(i2))
        End Function
        ''' <summary>
        ''' Same trapezoid for the cylinder surface: the perimeter is π times the mean cylinder
        ''' diameter converted by ConvDX. The result is reduced by the cosine of the taper angle
        ''' atan((ΔD/2)/DL). Example: diameters 0.4 and 0.3, ConvDX 1 and DL 0.5 give a taper of
        ''' atan(0.1), so about 0.995 of the untapered value.
        ''' </summary>
        Private Function IntegrateStressPointsCylinderFriction(ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef i1 As Integer, ByRef i2 As Integer, ByRef DL As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            DL = StressPointDistanceFromNodes(i1, i2, STRP)
            Dim PER As Double = (Math.PI / 2) * (STRP.D_Cylinder(i1) + STRP.D_Cylinder(i2)) * MyI.ConvDX
            Dim psi As Double = Math.Atan((STRP.D_Cylinder(i1) - STRP.D_Cylinder(i2)) * MyI.ConvDX * 0.5 / DL)
            Return 0.5 * DL * PER * (STRP.tf_cylinder(i1) + STRP.tf_cylinder(i2)) * Math.Cos(psi)
        End Function

    End Class
End Module
