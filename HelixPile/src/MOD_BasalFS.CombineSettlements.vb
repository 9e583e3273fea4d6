' Computes, merges and tabulates ground settlement profiles for the excavation stages of a design
' section. CALC_SETTLEMENTS_ALLstages fills each stage's profile through an FE or a non-FE
' routine. Combine_Settlements_DS then pairs neighbouring wall stagings, and
' Combine_SETTLEMENTS_AllStages matches their stages by index so that Combine_SETTLEMENTS can sum
' the two profiles over the span between the walls and write the sum back into both stages.
' Combining skips any stage whose SETTL_Calculated is False, and the calculation pass resets that
' flag, so calculation must run first. STORER_EquivalentStrutStiffness averages strut stiffness
' for one wall, and GenerateTableForSettlementsVsStages turns the per-stage results into a string
' grid.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DevExpress.Utils.Drawing.Helpers.NativeMethods

Partial Module MOD_BasalFS
    'settlements
    Public Sub CALC_SETTLEMENTS_ALLstages(ByRef ST As List(Of Stage), ByRef SP As List(Of Support), ByRef MyW As WallResults, ByRef MyB As Boring, ByVal Windex As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyWinst As WallInstance, ByRef dsindex As Integer, ByRef P3 As Project3D_Deep)
        With ST
            For i = 0 To ST.Count - 1
                ' Cleared before any work so a stage that is skipped below does not keep a stale
                ' flag from an earlier run.
                ST(i).SETTL_Calculated = False
                If ST(i).SETTL_Calc And ST(i).Clough_Calculate Then
                    ' The design section's UseFE setting picks between the FE-based and the non-FE
                    ' routine for every stage. Both receive the stage index and write XML to that
                    ' stage's own MyXML.
                    If DS.UseFE = True Then
                        STORER_SETTLEMENTSFEM(i, MyW, ST(i), SP, MyB, Windex, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, tempECHO, MySpaceS, OptRecordXML, ST(i).MyXML, MyWinst, dsindex, P3)
                    Else
                        STORER_SETTLEMENTS(i, MyW, ST(i), SP, MyB, Windex, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, tempECHO, MySpaceS, OptRecordXML, ST(i).MyXML, MyWinst, dsindex, P3)
                    End If
                End If
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Sums the settlement profile of a left-wall stage ST and a right-wall stage STR over the
    ''' right-hand surface span of ST. The same summed profile is written into both stages.
    ''' </summary>
    Public Sub Combine_SETTLEMENTS(ByRef ST As Stage, ByRef STR As Stage, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
        ' Both stages must have a computed profile and be flagged for settlement, or nothing
        ' changes.
        If ST.SETTL_Calculated = False Or STR.SETTL_Calculated = False Then Exit Sub
        If ST.SETTL_Calc = False Or STR.SETTL_Calc = False Then Exit Sub

        Dim samex As Boolean = False
        Dim i, a As Integer
        Dim b As Integer = ST.SurfaceL.GetUpperBound(0)
        Dim myVal As Double = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        ' For ST, the last point of the left surface must lie below the first point of the right
        ' surface. Otherwise the method returns with both profiles unchanged.
        If myVal >= ST.SurfaceR(0).Y Then Exit Sub
        Dim upY As Double = ST.SETTL_xy(0).Y 'fixed, it must be stiff wall

        myVal = STR.SurfaceL(STR.SurfaceL.GetUpperBound(0)).Y
        ' STR needs the opposite arrangement: its left surface must end at or above the start of
        ' its right surface.
        If myVal < STR.SurfaceR(0).Y Then Exit Sub
        b = ST.SETTL_xy.GetUpperBound(0)
        Dim ys(b), xs(b) As Double
        Dim startX, endX As Double
        For i = 0 To b
            xs(i) = (ST.SETTL_xy(i).X)
            ys(i) = (ST.SETTL_xy(i).Y)
        Next i
        Dim xST As Integer = b
        ' Builds the union of both x sets. Matching uses exact Double equality, so x values that
        ' differ only by rounding become separate points.
        For j = 0 To STR.SETTL_xy.GetUpperBound(0)
            myVal = STR.SETTL_xy(j).X
            For i = 0 To b
                samex = False
                If myVal = xs(i) Then samex = True : Exit For
            Next i
            If Not samex Then
                xST = xST + 1
                ReDim Preserve xs(xST)
                xs(xST) = myVal
            End If
        Next j
        xST = xs.GetUpperBound(0)
        ' Pairwise swaps sort the merged x values in ascending order, which both clipping loops
        ' below depend on.
        For i = 0 To xST - 1
            For j = i + 1 To xST
                If xs(i) > xs(j) Then
                    SwapValues(xs(i), xs(j))
                End If
            Next j
        Next i
        myVal = xs(0)
        startX = xs(xST)
        ' The profile is clipped to the span from the first to the last x of ST.SurfaceR. Example:
        ' ST x = {10, 12, 14} and STR x = {16, 13, 11} merge to {10, 11, 12, 13, 14, 16}. With the
        ' surface running from 11 to 15, clipping leaves {11, 12, 13, 14}.
        endX = ST.SurfaceR(0).X
        myVal = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X

        ' The array is sorted, so any x above the limit sits at the end. Dropping the last element
        ' and restarting removes those values one at a time.
        Do
            xST = xs.GetUpperBound(0)
            For j = xST To 0 Step -1
                If xs(j) > myVal Then
                    xST = xST - 1
                    ' If two or fewer points would remain, control jumps to labelNomore and both
                    ' stages keep their original profiles.
                    If xST <= 1 Then GoTo labelNomore
                    ReDim Preserve xs(xST)
                    GoTo RestartWithNewDim
                End If
            Next j
            Exit Do
RestartWithNewDim:
        Loop
        ' Removes values below endX by shifting later entries left, then shrinking the array and
        ' rescanning.
        Do
            xST = xs.GetUpperBound(0)
            For j = 0 To xST
                If xs(j) < endX Then
                    For q = j To xST - 1
                        xs(q) = xs(q + 1)
                    Next q
                    xST = xST - 1
                    If xST <= 1 Then GoTo labelNomore
                    ReDim Preserve xs(xST)
                    GoTo RestartWithNewDimBis
                End If
            Next j
            Exit Do
RestartWithNewDimBis:
        Loop
        xST = xs.GetUpperBound(0)

        'calc dY
        ReDim ys(xs.GetUpperBound(0))
        ' ys is re-dimensioned without Preserve, so each point starts at zero. It then gains ST's
        ' settlement where an ST point has exactly the same x.
        For points = 0 To xs.GetUpperBound(0)
            myVal = xs(points)
            For i = 0 To ST.SETTL_xy.GetUpperBound(0)
                If myVal = ST.SETTL_xy(i).X Then
                    ys(points) += ST.SETTL_dv(i)
                    Exit For
                End If
            Next i
            ' The first and last points receive only exact-match contributions. Interior points
            ' also get the value Find_VALinBetweenX returns for the pair of ST points that
            ' brackets them, with x ascending.
            If points >= xs.GetUpperBound(0) Or points <= 0 Then GoTo nextp
            For j = 0 To ST.SETTL_xy.GetUpperBound(0) - 1
                If ST.SETTL_xy(j).X < myVal And ST.SETTL_xy(j + 1).X > myVal Then
                    Dim tempd As Double = Find_VALinBetweenX(xs(points), ST.SETTL_xy(j).X, ST.SETTL_dv(j), ST.SETTL_xy(j + 1).X, ST.SETTL_dv(j + 1))
                    ys(points) += tempd
                End If
            Next j
nextp:
        Next points
        For points = 0 To xs.GetUpperBound(0)
            myVal = xs(points)
            For i = 0 To STR.SETTL_xy.GetUpperBound(0)
                If myVal = STR.SETTL_xy(i).X Then
                    ys(points) += STR.SETTL_dv(i)
                    Exit For
                End If
            Next i
            If points >= xs.GetUpperBound(0) Or points <= 0 Then GoTo nextpR
            For j = 0 To STR.SETTL_xy.GetUpperBound(0) - 1
                ' This bracket test expects STR's x values to decrease along its array. If STR's x
                ' increase, no interpolated STR contribution is added.
                If STR.SETTL_xy(j).X > myVal And STR.SETTL_xy(j + 1).X < myVal Then
                    Dim tempd As Double = Find_VALinBetweenX(xs(points), STR.SETTL_xy(j).X, STR.SETTL_dv(j), STR.SETTL_xy(j + 1).X, STR.SETTL_dv(j + 1))
                    ys(points) += tempd
                End If
            Next j
nextpR:
        Next points

        Dim tempMax As Double = 0
        Dim tempMin As Double = 0
        For k = 0 To xs.GetUpperBound(0)
            tempMax = Math.Max(tempMax, ys(k))
        Next k
        b = xs.GetUpperBound(0)
        ' SETTL_dH is resized here but not refilled by this method.
        ReDim Preserve ST.SETTL_xy(b), STR.SETTL_xy(b), ST.SETTL_dv(b), STR.SETTL_dv(b), ST.SETTL_dH(b), STR.SETTL_dH(b)

        ' The extremes start at zero, so the stored maximum is never negative and the stored
        ' minimum is never positive.
        ST.SETTL_Max = 0
        STR.SETTL_Max = 0
        ST.SETTL_Min = 0
        For k = 0 To b
            ST.SETTL_xy(k).X = xs(k)
            ST.SETTL_xy(k).Y = upY
            STR.SETTL_xy(k).X = xs(k)
            STR.SETTL_xy(k).Y = upY
            ST.SETTL_dv(k) = ys(k)
            STR.SETTL_dv(k) = ys(k)
            ST.SETTL_Max = Math.Max(ST.SETTL_Max, ys(k))
            ST.SETTL_Min = Math.Min(ST.SETTL_Min, ys(k))
            ' STR's extremes are built from ST's running values, so both stages end with the same
            ' maximum, minimum, points and settlements.
            STR.SETTL_Max = Math.Max(ST.SETTL_Max, ys(k))
            STR.SETTL_Min = Math.Min(ST.SETTL_Min, ys(k))
        Next k

        ' Records only the heading and the combined maximum, rounded to the project's displacement
        ' precision.
        If OptRecordXML Then
            Dim tempString As String
            With MyXML
                tempString = "Combine settlement profiles on center region from left and right walls:"
                .Add_SimpleText(tempString)
                tempString = CStr(Math.Round(ST.SETTL_Max, MyI.RoundDX))
                .Add_SimpleEqual(GREEK_DELTA, "v.max", tempString, MyI.UnitD)
            End With
        End If

        Exit Sub

' Reached only when clipping leaves too few points; nothing has been written to either stage.
labelNomore:
        'done
    End Sub
    ''' <summary>
    ''' Pairs the stage list of each wall i with the stage list at Staging(i + 1), so indexes up to
    ''' the wall count are read.
    ''' </summary>
    Public Sub Combine_Settlements_DS(ByRef DS As DesignSection, ByRef OptRecordXML As Boolean)
        If DS.GetNumberOfWalls() = 0 Then Exit Sub

        For i = 0 To DS.GetNumberOfWalls() - 1
            ' Each call modifies both neighbouring stage lists in place. A later pair can
            ' therefore start from profiles already combined by an earlier pair.
            Combine_SETTLEMENTS_AllStages(DS.Staging(i).S, DS.Staging(i + 1).S, OptRecordXML, DS.ProjectInfo)
        Next i
    End Sub
    Public Sub Combine_SETTLEMENTS_AllStages(ByRef ST As List(Of Stage), ByRef STR As List(Of Stage), ByRef OptRecordXML As Boolean, ByRef MyI As ProjectInformation)
        For i = 0 To ST.Count - 1
            ' Any exception for one stage pair is swallowed and the loop moves on. This includes
            ' STR having fewer stages than ST. A pair that fails partway may keep partial changes.
            Try
                Combine_SETTLEMENTS(ST(i), STR(i), OptRecordXML, ST(i).MyXML, MyI)
            Catch ex As Exception
            End Try
        Next i
    End Sub

    ''' <summary>
    ''' Returns the summed horizontal stiffness of active struts and tiebacks on wall Windex. The
    ''' sum is divided by the strut count, the water unit weight and hSP. It returns -1 when there
    ''' are no supports, no qualifying supports, or an exception occurs.
    ''' </summary>
    Public Function STORER_EquivalentStrutStiffness(ByRef MyN As Integer, ByRef SP As List(Of Support), ByRef STR As List(Of Strut), ByRef ST As Stage, ByRef MyI As ProjectInformation, ByRef GWT As GroundWater, ByRef Windex As Integer, ByRef hSP As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result) As Double
        'calc Average distributed Ms from struts (needed in the stars method)
        'Ms from struts only scale... but we used loaded result for basal ms
        'hSP is the vertical support spacing
        If SP.Count = 0 Then STORER_EquivalentStrutStiffness = -1 : Exit Function
        Dim i As Integer
        Dim Am, Ams, E, Ems As Double
        Dim counter As Integer = 0
        Dim MsTOT As Double = 0

        Dim Gw, ans As Double
        ' ConvAE, ConvG and ConvE scale area, unit weight and modulus into consistent units. Gw is
        ' the groundwater unit weight after scaling.
        Am = MyI.ConvAE
        Ems = MyI.ConvG
        E = MyI.ConvE
        ans = -1
        Try
            Dim tempString, tempString1, tempString2, tempString3, tempString4, tempString5, tempString6 As String
            Gw = GWT.g * Ems

            For i = 0 To SP.Count - 1
                ' Supports count only if they are active in stage MyN, are not piles, have Type 1
                ' or 2, and attach to this wall at either end.
                If SP(i).IsActive(MyN) = True And SP(i).IsPile = False Then
                    If (SP(i).Type = 1 Or SP(i).Type = 2) And (SP(i).WallIndex = Windex Or SP(i).WallIndexEnd = Windex) Then
                        'Strut, tieback
                        Ams = STR(SP(i).Index).BM.A * Am
                        Dim tempDouble As Double
                        ' Stiffness = A·E·|cos(angle)| / (Lfree·S), with the angle in degrees.
                        ' Example with unit conversion factors: A 0.01, E 200e6, angle 0, Lfree 10
                        ' and S 5 give 0.01·200e6/50 = 40000. At 30° the result drops to about
                        ' 34641.
                        tempDouble = Ams * (STR(SP(i).Index).BM.E * E) * Math.Abs(Math.Cos((SP(i).Angle * Math.PI) / 180)) / (SP(i).Lfree * SP(i).S)
                        If OptRecordXML Then
                            tempString = "Strut at El. " & CStr(Math.Round(SP(i).Z, 3)) & MyI.UnitL & " stiffness m"
                            tempString1 = "i"
                            tempString2 = "E A"
                            tempString3 = "steel"
                            tempString4 = "L S"
                            tempString5 = "horizontal"
                            tempString6 = CStr(Math.Round(tempDouble, MyI.RoundF))
                            MyXML.Add_TwoParameterFraction(tempString, tempString1, tempString2,
                                                                tempString3, tempString4, tempString5,
                                                                            tempString6, MyI.UnitF)
                        End If
                        MsTOT += tempDouble
                        counter += 1
                    End If
                End If
            Next i

            If counter >= 1 Then
                ' Example: two struts of 40000 each, Gw 10 and hSP 4 give 80000 / (2·10·4) = 1000.
                ' An hSP of zero yields an infinite Double rather than an exception.
                ans = MsTOT / (counter * Gw * hSP) 'ms
                If OptRecordXML Then
                    tempString6 = "Total strut stiffness MS"
                    tempString5 = "total"
                    tempString4 = CStr(Math.Round(MsTOT, MyI.RoundF))
                    MyXML.Add_SimpleEqual(tempString6, tempString5, tempString4, MyI.UnitF)
                    tempString4 = "Average stiffness MS"
                    tempString5 = "ave"
                    tempString6 = "MS"
                    tempString3 = "total"
                    tempString2 = CStr(counter)
                    tempString1 = ""
                    tempString = CStr(Math.Round(MsTOT / counter, MyI.RoundF))
                    MyXML.Add_TwoParameterFraction(tempString4, tempString5, tempString6, tempString3, tempString2, tempString1, tempString, MyI.UnitF)
                    counter = CInt(tempString2)
                    tempString = "Maximum vertical support spacing h"
                    tempString1 = "sp"
                    tempString2 = CStr(Math.Round(hSP, 3))
                    MyXML.Add_SimpleEqual(tempString, tempString1, tempString2, MyI.UnitL)
                    tempString2 = "Strut stiffness factor A"
                    tempString1 = "s1"
                    tempString = "MS"
                    tempString3 = "ave"
                    tempString6 = ""
                    tempString5 = "w"
                    tempString4 = ""
                    Dim tempString7 As String = "h"
                    Dim tempString8 As String = "sp"
                    Dim tempString9 As String = ""
                    Dim tempString10 As String = CStr(Math.Round(ans, 3))
                    Dim tempString11 As String = ""
                    MyXML.Add_FractionOneByTwo(tempString2, tempString1, tempString, tempString3, tempString6, GREEK_GAMMA, tempString5, tempString4, tempString7, tempString8, tempString9, tempString10, tempString11)
                End If
            End If
        Catch ex As Exception
            ' Any failure while summing or logging discards partial results and reports -1.
            ans = -1
        End Try
        Return ans
    End Function
    ''' <summary>
    ''' Fills s with one column per field in the first index (0 to 19) and one row per stage in the
    ''' second. Row 0 holds the headers when IncludeHeaderB is set.
    ''' </summary>
    Public Sub GenerateTableForSettlementsVsStages(ByRef ST As List(Of Stage), ByRef s(,) As String, ByRef IncludeHeaderB As Boolean)
        Dim initRow As Integer = ST.Count - 1
        Dim initadderRow As Integer
        If IncludeHeaderB Then initadderRow = 1 Else initadderRow = 0
        ' ReDim discards whatever s held before. With no stages and no header, the row dimension
        ' is empty.
        ReDim s(19, initRow + initadderRow)
        If IncludeHeaderB Then
            s(0, 0) = "Stage"
            s(1, 0) = "Basal FS Calculated"
            s(2, 0) = "Basal FS"
            s(3, 0) = "System Stiffness Calc."
            s(4, 0) = "System Stiffness EI/(gw h^4)"
            s(5, 0) = "Predicted Max. Wall Dx Clough (with modifications)"
            s(6, 0) = "Predicted Max. Wall Dx Clough (% Hexcavation)"
            s(7, 0) = "Predicted Max. Settlement"
            s(8, 0) = "Factor Soil Modulus Am"
            s(9, 0) = "Factor Strut Stiffness As"
            s(10, 0) = "Factor Preloading Apl"
            s(11, 0) = "Factor Exc. Width Ab"
            s(12, 0) = "Factor tiebacks remain in place Acs"
            s(13, 0) = "Horizontal Dx at Surface"
            s(14, 0) = "Horizontal volume sprandel Ahs"
            s(15, 0) = "Horizontal volume concave Ahc"
            s(16, 0) = "Total horizontal volume Avx"
            s(17, 0) = "Vertical volume sprandel Avs"
            s(18, 0) = "Vertical volume concave Avc"
            s(19, 0) = "Total vertical volume Avz"
        End If
        For i = 0 To initRow
            Dim tempi As Integer = i + initadderRow
            Dim temps1, temps2, temps3, temps4 As String
            s(0, tempi) = ST(i).Name
            ' Each group of results shows "N/C" when its calculated flag is off. The Clough
            ' columns also include the system stiffness, rounded to one decimal.
            If ST(i).FS_BasalIsCalculated Then
                temps1 = "Yes"
                temps2 = CStr(Math.Round(ST(i).FS_BasalStability, 3))
            Else
                temps1 = "No"
                temps2 = "N/C"
            End If
            s(1, tempi) = temps1
            s(2, tempi) = temps2
            If ST(i).Clough_IsCalculated Then
                temps1 = "Yes"
                temps2 = CStr(Math.Round(ST(i).EI_Stiff, 1))
                temps3 = CStr(Math.Round(ST(i).DX_Clough, 3))
                temps4 = CStr(Math.Round(ST(i).DX_CloughP, 3))
            Else
                temps1 = "No"
                temps2 = "N/C"
                temps3 = "N/C"
                temps4 = "N/C"
            End If
            s(3, tempi) = temps1
            s(4, tempi) = temps2
            s(5, tempi) = temps3
            s(6, tempi) = temps4

            If ST(i).SETTL_Calculated Then
                temps2 = CStr(Math.Round(ST(i).SETTL_Max, 3))
            Else
                temps2 = "N/C"
            End If
            s(7, tempi) = temps2
            ' The five correction factors default to "1". They show stored values only when the
            ' Clough results exist and Clough_Factors is set.
            s(8, tempi) = "1"
            s(9, tempi) = "1"
            s(10, tempi) = "1"
            s(11, tempi) = "1"
            s(12, tempi) = "1"
            If ST(i).Clough_IsCalculated And ST(i).Clough_Factors Then
                s(8, tempi) = CStr(Math.Round(ST(i).SETTL_Am, 3))
                s(9, tempi) = CStr(Math.Round(ST(i).SETTL_As, 3))
                s(10, tempi) = CStr(Math.Round(ST(i).SETTL_Apl, 3))
                s(11, tempi) = CStr(Math.Round(ST(i).SETTL_Ab, 3))
                s(12, tempi) = CStr(Math.Round(ST(i).SETTL_Acs, 3))
            End If

            ' Surface displacement and the horizontal and vertical volumes depend only on
            ' SETTL_Calculated, rounded to three decimals.
            If ST(i).SETTL_Calculated Then
                s(13, tempi) = CStr(Math.Round(ST(i).SETTL_DxSurface, 3))
                s(14, tempi) = CStr(Math.Round(ST(i).SETTL_Ahs, 3))
                s(15, tempi) = CStr(Math.Round(ST(i).SETTL_Ahc, 3))
                s(16, tempi) = CStr(Math.Round(ST(i).SETTL_AVX, 3))
                s(17, tempi) = CStr(Math.Round(ST(i).SETTL_Avs, 3))
                s(18, tempi) = CStr(Math.Round(ST(i).SETTL_Avc, 3))
                s(19, tempi) = CStr(Math.Round(ST(i).SETTL_AVY, 3))
            Else
                s(13, tempi) = "N/C"
                s(14, tempi) = "N/C"
                s(15, tempi) = "N/C"
                s(16, tempi) = "N/C"
                s(17, tempi) = "N/C"
                s(18, tempi) = "N/C"
                s(19, tempi) = "N/C"
            End If

        Next i

    End Sub
End Module
