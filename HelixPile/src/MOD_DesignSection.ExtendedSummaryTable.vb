' Builds a string table that summarises every design section, one column per section and 35 rows,
' for an extended results view. Row 0 holds the section name and row 1 the calculation state. The
' later rows hold peak displacement, settlement, moments, shears, structural ratios, support
' reactions and a series of safety factors. A single row counter r advances block by block, and
' skipped blocks still write placeholder rows, so a given row index means the same quantity in
' every column. Values are read from each section's Staging entries (index 0 for the first wall, 1
' to GetNumberOfWalls for the others), from its Supports, and, when requested, from
' WallElement_ReturnCriticalValues. Maxima start from a negative value and minima from a large
' one, and a start value that survives is shown as "N/A" or "N/C", in Italian when LangNumber is 1
' and in English otherwise.
Imports DeepExCloud
Imports DevExpress.XtraEditors
Imports HelixPile.General_Functions.VectorMath
Imports HelixPile.ModDeepSewage
Imports HelixPile.MOD_3D_Project

Partial Module MOD_DesignSection
    ''' <summary>
    ''' S is re-dimensioned inside and handed back through ByRef, indexed as S(row, section).
    ''' OptionIncludeWallElementsB lets wall-element results raise the force, ratio and hoop rows.
    ''' P3 supplies the unit system and rounding digits and is passed on to
    ''' WallElement_ReturnCriticalValues.
    ''' </summary>
    Public Sub CreateSummaryTableAllDesignSectionsExtendedView(ByRef DS() As DesignSection, ByRef S(,) As String, ByRef OptionIncludeWallElementsB As Boolean, ByRef P3 As Project3D_Deep)
        Dim NumberOfSections As Integer
        ' NumberOfSections is an upper bound, not a count: three sections give 2, and the loop
        ' below runs j from 0 to 2 with one column each.
        NumberOfSections = DS.GetUpperBound(0)

        'nr rows = 35
        ReDim S(34, NumberOfSections)

        ' VB names are case-insensitive, so every For K loop below reuses this Integer k. The
        ' not-analyzed branch also uses k to hold the last row index.
        Dim i As Integer, k As Integer
        Dim MaxDisp As Double
        Dim HhereM As Double
        Dim Settl As Double
        Dim s1 As String
        Dim r As Integer
        Dim EL As Boolean
        Dim MIGF, T_a, MMA, Load, N1c, N1t, N2c, N2t As Double
        ' Al is reused for unrelated jobs: first as the wall divisor for per-length forces, then
        ' as the last support index, then as the wall count, and finally as the 1001.101 start
        ' value for minima.
        Dim L_Top_Int, Al, LL, SigmaHor, Ts, Ns, NN_c, NN_t, MMm, VV, MnorV, NN As Double


        Dim PrecisionForces As Integer
        ' PrecisionForces only adds decimals to the displacement row: 2 decimals normally, 4 when
        ' UnitSystem is 6.
        PrecisionForces = 0
        If P3.GeneralInfo.UnitSystem = 6 Then
            PrecisionForces = 2
        End If

        'qui inizio a riempire un by una tutte le sezioni che esistono
        For j = 0 To NumberOfSections
            ' Row 0 gets the name for every section, calculated or not.
            S(0, j) = DS(j).Name

            ' Uncalculated sections skip all result blocks and go to the Else at the end, which
            ' fills rows 1 to 34 with the not-analyzed text.
            If DS(j).IsCalculated Then

                ' Row 1 carries the state text. The wall-dependent blocks then start with r += 1,
                ' so they begin at row 2.
                r = 1
                Try
                    s1 = "N/A"
                    ' A CalculationState outside 0 to 4 matches no Case and keeps the "N/A" set
                    ' just above.
                    Select Case DS(j).CalculationState
                        Case 0
                            If LangNumber = 1 Then
                                s1 = "Non analizzato"
                            Else
                                s1 = "Not analyzed"
                            End If

                        Case 1
                            If LangNumber = 1 Then
                                s1 = "Risolto con successo"
                            Else
                                s1 = "Calculation successful"
                            End If
                        Case 2
                            If LangNumber = 1 Then
                                s1 = "Risolto. Alcune verifiche non soddisfatte"
                            Else
                                s1 = "Calculation successful, however items may be unsafe"
                            End If
                        Case 3
                            If LangNumber = 1 Then
                                s1 = "Convergenza non raggiunta o collasso della paratia"
                            Else
                                s1 = "Analysis did not converge or model collapses"
                            End If

                        Case 4
                            If LangNumber = 1 Then
                                s1 = "Risolto.Alcune verifiche non soddisfatte"
                            Else
                                s1 = "Calculation successful, however some non-critical items may required review"
                            End If
                    End Select

                    ' The suffix is appended to whatever text was chosen, including "N/A", so the
                    ' row can read "N/A. Wall STR design not performed."
                    If DS(j).DoNotPerformStructuralDesign Then
                        If LangNumber = 1 Then
                            s1 &= ".Verifiche della paratia non eseguite."
                        Else
                            s1 &= ". Wall STR design not performed."
                        End If
                    End If

                    ' The Catch is empty, so if anything above throws, row 1 is left unassigned
                    ' for this section.
                    S(r, j) = s1
                Catch ex As Exception

                End Try
                'this if is really important
                If Not DS(j).Check_If_A_Wall_Is_Active_OneDS Then

                    ' With no active wall, all wall-dependent rows from 2 to 24 read "N/A".
                    For r = 2 To 24
                        S(r, j) = "N/A"
                    Next
                    ' The For loop exits with r at 25. Resetting it to 24 lets the shared blocks
                    ' below, which each begin with r += 1, start at row 25, exactly where the
                    ' active-wall path ends.
                    r = 24
                Else

                    'top
                    r += 1
                    ' Peak displacement is the largest absolute DXmax or DXmin over wall 0 and
                    ' then walls 1 to GetNumberOfWalls.
                    HhereM = Math.Max(Math.Abs(DS(j).Staging(0).Wres.DXmax), Math.Abs(DS(j).Staging(0).Wres.DXmin))
                    If DS(j).GetNumberOfWalls > 0 Then
                        For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                            MaxDisp = Math.Max(Math.Abs(DS(j).Staging(K).Wres.DXmax), Math.Abs(DS(j).Staging(K).Wres.DXmin))
                            HhereM = Math.Max(HhereM, MaxDisp)
                        Next
                    End If


                    ' Example: DXmax 0.0123 and DXmin -0.0456 give 0.0456, stored as 0.05, or as
                    ' 0.0456 when PrecisionForces is 2.
                    HhereM = Math.Round(HhereM, 2 + PrecisionForces)
                    ' Numbers reach the String table by implicit conversion, so their text follows
                    ' the current culture's number format.
                    S(r, j) = HhereM

                    'settl max
                    r += 1
                    s1 = "N/A"
                    ' -1000 marks that no stage had a calculated settlement. It survives rounding
                    ' and is turned into "N/A" below.
                    Settl = -1000
                    ' Stages run from 0 to GetNumberOfStages inclusive. A stage counts only when
                    ' both SETTL_Calc and SETTL_Calculated are set. Only walls 0 and 1 are read
                    ' here, so walls beyond index 1 add nothing to this row.
                    For i = 0 To DS(j).GetNumberOfStages
                        If DS(j).Staging(0).S(i).SETTL_Calc And DS(j).Staging(0).S(i).SETTL_Calculated Then

                            Settl = Math.Max(Settl, DS(j).Staging(0).S(i).SETTL_Max)
                        End If
                        If DS(j).GetNumberOfWalls > 0 Then
                            If DS(j).Staging(1).S(i).SETTL_Calc And DS(j).Staging(1).S(i).SETTL_Calculated Then
                                Settl = Math.Max(Settl, DS(j).Staging(1).S(i).SETTL_Max)
                            End If
                        End If
                        ' Rounding inside the loop means later stages are compared against an
                        ' already rounded maximum. Example: 0.0149 becomes 0.01, and a later 0.012
                        ' still leaves 0.01.
                        Settl = Math.Round(Settl, 2)
                    Next
                    If Settl <> -1000 Then s1 = Settl
                    S(r, j) = s1

                    'M/m
                    r += 1
                    ' Al divides the first wall's totals to per-length values; an RT wall is not
                    ' divided. Example: MmaxN -300, MmaxP 240, S 2 gives 300 / 2 = 150. Walls 1
                    ' and up divide by their own MyWall.S in the same way.
                    Al = DS(j).Staging(0).MyWall.S
                    If DS(j).Staging(0).MyWall.UseRT_Wall Then
                        Al = 1.0#
                    End If

                    MMA = Math.Max(Math.Abs(DS(j).Staging(0).Wres.RES.MmaxN), Math.Abs(DS(j).Staging(0).Wres.RES.MmaxP))
                    MMA = MMA / Al
                    ' HhereM is cleared so that the wall-element call starts from 0 rather than
                    ' from the displacement value left above.
                    HhereM = 0.0
                    ' With wall elements included, the call receives HhereM, the current MMA,
                    ' selector 1 and wall index 0. MMA then becomes the larger of itself and the
                    ' absolute HhereM.
                    If OptionIncludeWallElementsB Then
                        '........MAXIMUMS CHECK
                        Call WallElement_ReturnCriticalValues(HhereM, MMA, 1, 0, DS(j).WallElements, 0, True, True, False, False, False, P3)
                        MMA = Math.Max(MMA, Math.Abs(HhereM))
                        '.......................

                    End If

                    ' Each further wall contributes its own per-length peak. Its wall elements,
                    ' queried with index K, may raise MMA again.
                    If DS(j).GetNumberOfWalls > 0 Then
                        For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                            HhereM = Math.Max(Math.Abs(DS(j).Staging(K).Wres.RES.MmaxN), Math.Abs(DS(j).Staging(K).Wres.RES.MmaxP))
                            HhereM = HhereM / If(DS(j).Staging(K).MyWall.UseRT_Wall, 1.0#, DS(j).Staging(K).MyWall.S)

                            MMA = Math.Max(MMA, HhereM)
                            If OptionIncludeWallElementsB Then

                                ' At this call HhereM still holds wall K's per-length moment.
                                Call WallElement_ReturnCriticalValues(HhereM, MMA, 1, 0, DS(j).WallElements, K, True, True, False, False, False, P3)
                                MMA = Math.Max(MMA, Math.Abs(HhereM))

                            End If
                        Next
                    End If

                    ' Forces keep 2 decimals whatever PrecisionForces is.
                    MMA = Math.Round(MMA, 2)
                    S(r, j) = MMA

                    'M total
                    r += 1
                    ' The total-moment row repeats the per-length logic without dividing by S. It
                    ' also passes True instead of False as the last flag before P3 to
                    ' WallElement_ReturnCriticalValues.
                    MMA = Math.Max(Math.Abs(DS(j).Staging(0).Wres.RES.MmaxN), Math.Abs(DS(j).Staging(0).Wres.RES.MmaxP))
                    If OptionIncludeWallElementsB Then
                        HhereM = 0.0
                        '........MAXIMUMS CHECK
                        Call WallElement_ReturnCriticalValues(HhereM, MMA, 1, 0, DS(j).WallElements, 0, True, True, False, False, True, P3)
                        MMA = Math.Max(MMA, Math.Abs(HhereM))
                        '.......................

                    End If

                    If DS(j).GetNumberOfWalls > 0 Then
                        For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                            HhereM = Math.Max(Math.Abs(DS(j).Staging(K).Wres.RES.MmaxN), Math.Abs(DS(j).Staging(K).Wres.RES.MmaxP))

                            MMA = Math.Max(MMA, HhereM)
                            If OptionIncludeWallElementsB Then

                                Call WallElement_ReturnCriticalValues(HhereM, MMA, 1, 0, DS(j).WallElements, K, True, True, False, False, True, P3)
                                MMA = Math.Max(MMA, Math.Abs(HhereM))

                            End If
                        Next
                    End If

                    MMA = Math.Round(MMA, 2)
                    S(r, j) = MMA

                    'V/m
                    r += 1
                    HhereM = 0.0
                    ' Shear uses selector 2. It is divided by Al, which still holds wall 0's
                    ' divisor from the moment block, so shear and moment per length share the same
                    ' spacing.
                    VV = Math.Max(Math.Abs(DS(j).Staging(0).Wres.RES.VmaxN), Math.Abs(DS(j).Staging(0).Wres.RES.VmaxP))
                    VV = VV / Al
                    If OptionIncludeWallElementsB Then

                        '........MAXIMUMS CHECK
                        Call WallElement_ReturnCriticalValues(HhereM, VV, 2, 0, DS(j).WallElements, 0, True, True, False, False, False, P3)
                        VV = Math.Max(VV, Math.Abs(HhereM))
                        '.......................
                    End If

                    If DS(j).GetNumberOfWalls > 0 Then
                        For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                            ' As in the moment row, each further wall is divided by its own S
                            ' unless it is an RT wall.
                            HhereM = Math.Max(Math.Abs(DS(j).Staging(K).Wres.RES.VmaxN), Math.Abs(DS(j).Staging(K).Wres.RES.VmaxP))
                            HhereM = HhereM / If(DS(j).Staging(K).MyWall.UseRT_Wall, 1.0#, DS(j).Staging(K).MyWall.S)
                            VV = Math.Max(VV, HhereM)
                            If OptionIncludeWallElementsB Then

                                Call WallElement_ReturnCriticalValues(HhereM, VV, 2, 0, DS(j).WallElements, K, True, True, False, False, False, P3)
                                VV = Math.Max(VV, Math.Abs(HhereM))

                            End If
                        Next
                    End If

                    VV = Math.Round(VV, 2)
                    S(r, j) = VV

                    'V total
                    r += 1
                    ' The total-shear row uses the raw VmaxN and VmaxP with the True flag, just as
                    ' the total-moment row does.
                    VV = Math.Max(Math.Abs(DS(j).Staging(0).Wres.RES.VmaxN), Math.Abs(DS(j).Staging(0).Wres.RES.VmaxP))
                    If OptionIncludeWallElementsB Then
                        HhereM = 0.0
                        '........MAXIMUMS CHECK
                        Call WallElement_ReturnCriticalValues(HhereM, VV, 2, 0, DS(j).WallElements, 0, True, True, False, False, True, P3)
                        VV = Math.Max(VV, Math.Abs(HhereM))
                        '.......................

                    End If

                    If DS(j).GetNumberOfWalls > 0 Then
                        For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                            HhereM = Math.Max(Math.Abs(DS(j).Staging(K).Wres.RES.VmaxN), Math.Abs(DS(j).Staging(K).Wres.RES.VmaxP))
                            VV = Math.Max(VV, HhereM)
                            If OptionIncludeWallElementsB Then

                                Call WallElement_ReturnCriticalValues(HhereM, VV, 2, 0, DS(j).WallElements, K, True, True, False, False, True, P3)
                                VV = Math.Max(VV, Math.Abs(HhereM))

                            End If

                        Next
                    End If

                    VV = Math.Round(VV, 2)
                    S(r, j) = VV

                    'STR-str
                    r += 1

                    HhereM = 0.0
                    ' The structural ratio rows take the largest STRmax across walls, without any
                    ' division. When DoNotPerformStructuralDesign is set, the row is "N/A" and the
                    ' value read here is not used.
                    Ts = DS(j).Staging(0).Wres.RES.STRmax
                    If Not DS(j).DoNotPerformStructuralDesign Then

                        ' Unlike the force rows, no Math.Max with HhereM follows these calls. Ts
                        ' is merged only with the other walls' STRmax values.
                        If OptionIncludeWallElementsB Then
                            '........MAXIMUMS CHECK
                            Call WallElement_ReturnCriticalValues(HhereM, Ts, 30, 0, DS(j).WallElements, 0, True, True, False, False, True, P3)

                        End If
                        If DS(j).GetNumberOfWalls > 0 Then
                            For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                                Ts = Math.Max(Ts, DS(j).Staging(K).Wres.RES.STRmax)

                                If OptionIncludeWallElementsB Then

                                    Call WallElement_ReturnCriticalValues(HhereM, Ts, 30, 0, DS(j).WallElements, K, True, True, False, False, True, P3)

                                End If
                            Next
                        End If

                        ' Ratios keep 3 decimals: 0.87654 is shown as 0.877.
                        Ts = Math.Round(Ts, 3)
                        S(r, j) = Ts

                    Else
                        S(r, j) = "N/A"
                    End If

                    'STRm-str_M
                    r += 1

                    HhereM = 0.0
                    ' The same pattern is applied to STRmaxM, with wall-element selector 31.
                    Ts = DS(j).Staging(0).Wres.RES.STRmaxM
                    If Not DS(j).DoNotPerformStructuralDesign Then
                        If OptionIncludeWallElementsB Then
                            '........MAXIMUMS CHECK
                            Call WallElement_ReturnCriticalValues(HhereM, Ts, 31, 0, DS(j).WallElements, 0, True, True, False, False, True, P3)

                        End If

                        If DS(j).GetNumberOfWalls > 0 Then
                            For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                                Ts = Math.Max(Ts, DS(j).Staging(K).Wres.RES.STRmaxM)
                                If OptionIncludeWallElementsB Then

                                    Call WallElement_ReturnCriticalValues(HhereM, Ts, 31, 0, DS(j).WallElements, K, True, True, False, False, True, P3)

                                End If

                            Next
                        End If

                        Ts = Math.Round(Ts, 3)
                        S(r, j) = Ts
                    Else
                        S(r, j) = "N/A"
                    End If

                    'STRm-str_V
                    r += 1
                    HhereM = 0.0
                    If Not DS(j).DoNotPerformStructuralDesign Then
                        ' Here the STRmaxV read sits inside the design check. Selector 32 is used
                        ' for wall elements.
                        Ts = DS(j).Staging(0).Wres.RES.STRmaxV
                        If OptionIncludeWallElementsB Then
                            '........MAXIMUMS CHECK
                            Call WallElement_ReturnCriticalValues(HhereM, Ts, 32, 0, DS(j).WallElements, 0, True, True, False, False, True, P3)

                        End If

                        If DS(j).GetNumberOfWalls > 0 Then
                            For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                                Ts = Math.Max(Ts, DS(j).Staging(K).Wres.RES.STRmaxV)
                                If OptionIncludeWallElementsB Then

                                    Call WallElement_ReturnCriticalValues(HhereM, Ts, 32, 0, DS(j).WallElements, K, True, True, False, False, True, P3)

                                End If
                            Next
                        End If

                        Ts = Math.Round(Ts, 3)
                        S(r, j) = Ts
                    Else
                        S(r, j) = "N/A"
                    End If

                    'Ns/ Nsd concrete  traz
                    r += 1
                    HhereM = 0.0
                    ' Ts starts at -1. Only walls whose ServiceStressesExistB is set feed
                    ' FICmaxENV into it, so a section with no service stresses ends at -1.
                    Ts = -1
                    If Not DS(j).DoNotPerformStructuralDesign Then

                        If DS(j).Staging(0).Wres.RES.ServiceStressesExistB Then
                            Ts = DS(j).Staging(0).Wres.RES.FICmaxENV
                        End If
                        If OptionIncludeWallElementsB Then
                            '........MAXIMUMS CHECK
                            Call WallElement_ReturnCriticalValues(HhereM, Ts, 50, 0, DS(j).WallElements, 0, True, True, False, False, True, P3)

                        End If
                        If DS(j).GetNumberOfWalls > 0 Then
                            For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                                If DS(j).Staging(K).Wres.RES.ServiceStressesExistB Then
                                    Ts = Math.Max(Ts, DS(j).Staging(K).Wres.RES.FICmaxENV)
                                End If

                                If OptionIncludeWallElementsB Then

                                    Call WallElement_ReturnCriticalValues(HhereM, Ts, 50, 0, DS(j).WallElements, K, True, True, False, False, True, P3)

                                End If

                            Next
                        End If

                        ' Round(-1, 3) is still -1, which fails Ts >= 0 and gives "N/A". A genuine
                        ' 0 passes the test and is shown.
                        Ts = Math.Round(Ts, 3)
                        s1 = "N/A"
                        If Ts >= 0 Then s1 = Ts
                        S(r, j) = s1
                    Else
                        S(r, j) = "N/A"
                    End If

                    'Ns/ Nsf concrete  traz
                    r += 1
                    HhereM = 0.0
                    ' The row for FISmaxENV works the same way, with selector 51 and the same -1
                    ' start.
                    Ts = -1
                    If Not DS(j).DoNotPerformStructuralDesign Then
                        If DS(j).Staging(0).Wres.RES.ServiceStressesExistB Then
                            Ts = DS(j).Staging(0).Wres.RES.FISmaxENV
                        End If
                        If OptionIncludeWallElementsB Then
                            '........MAXIMUMS CHECK
                            Call WallElement_ReturnCriticalValues(HhereM, Ts, 51, 0, DS(j).WallElements, 0, True, True, False, False, True, P3)

                        End If
                        If DS(j).GetNumberOfWalls > 0 Then
                            For K = 1 To DS(j).GetNumberOfWalls() 'first wall
                                If DS(j).Staging(K).Wres.RES.ServiceStressesExistB Then
                                    Ts = Math.Max(Ts, DS(j).Staging(K).Wres.RES.FISmaxENV)
                                End If

                                If OptionIncludeWallElementsB Then

                                    Call WallElement_ReturnCriticalValues(HhereM, Ts, 51, 0, DS(j).WallElements, K, True, True, False, False, True, P3)

                                End If

                            Next
                        End If

                        Ts = Math.Round(Ts, 3)
                        s1 = "N/A"
                        If Ts >= 0 Then s1 = Ts
                        S(r, j) = s1
                    Else
                        S(r, j) = "N/A"
                    End If


                    'STRC top
                    MMA = 0.0
                    r += 1
                    Try
                        ' Al becomes the last support index. An empty Supports list gives -1, and
                        ' the thrown exception jumps to the Catch, which writes the no-supports
                        ' text. Any other exception in the loop ends there too.
                        Al = DS(j).Supports.Count - 1
                        If Al < 0 Then Throw New Exception
                        For K = 0 To Al
                            ' Each support's Rmax and Rmin are divided by that support's own S,
                            ' and the largest magnitude is kept. Example: Rmax 180, Rmin -60 and S
                            ' 2.5 give 72.
                            MMA = Math.Max(MMA, Math.Abs(DS(j).Supports(K).Rmax / DS(j).Supports(K).S))
                            MMA = Math.Max(MMA, Math.Abs(DS(j).Supports(K).Rmin / DS(j).Supports(K).S))

                        Next
                        S(r, j) = Math.Round(MMA, 2)
                    Catch ex As Exception
                        If LangNumber = 1 Then
                            S(r, j) = "Nessun vincolo"
                        Else
                            S(r, j) = "No supports"
                        End If

                    End Try

                    'R
                    MMA = 0.0
                    r += 1
                    Try
                        Al = DS(j).Supports.Count - 1
                        If Al < 0 Then Throw New Exception
                        For K = 0 To Al
                            ' This is the same loop without the division, so the example above
                            ' would give 180.
                            MMA = Math.Max(MMA, Math.Abs(DS(j).Supports(K).Rmax))
                            MMA = Math.Max(MMA, Math.Abs(DS(j).Supports(K).Rmin))

                        Next
                        S(r, j) = Math.Round(MMA, 2)
                    Catch ex As Exception
                        If LangNumber = 1 Then
                            S(r, j) = "Nessun vincolo"
                        Else
                            S(r, j) = "No supports"
                        End If

                    End Try

                    'FS-str anchor
                    MMA = -1
                    r += 1
                    Try
                        Al = DS(j).Supports.Count - 1
                        If Al < 0 Then Throw New Exception
                        For K = 0 To Al
                            ' Only supports whose Type is at most 3, or is 6 or 7, enter this
                            ' structural check.
                            If DS(j).Supports(K).Type <= 3 Or DS(j).Supports(K).Type = 6 Or DS(j).Supports(K).Type = 7 Then
                                MMA = Math.Max(MMA, DS(j).Supports(K).StressCheckMax)

                            End If
                        Next
                        ' MMA is still -1 when no support matched the type filter, and the row
                        ' shows "N/A".
                        If MMA >= 0 Then
                            S(r, j) = Math.Round(MMA, 3)
                        Else
                            S(r, j) = "N/A"
                        End If

                    Catch ex As Exception
                        If LangNumber = 1 Then
                            S(r, j) = "Nessun vincolo"
                        Else
                            S(r, j) = "No supports"
                        End If

                    End Try
                    ' The pile check writes to the same row as the anchor check, because r is not
                    ' advanced. When an RT wall of GeneralType 2 has piles, it replaces the cell
                    ' with the larger of the anchor and pile values. With no supports at all, MMA
                    ' is still -1, so the pile value replaces the no-supports text.
                    Try
                        'FS-str pile
                        Ns = -1
                        ' Here Al is the wall count, used as an inclusive upper index, so walls 0
                        ' to GetNumberOfWalls are checked. The Catch is empty, so a failure leaves
                        ' the anchor result in place.
                        Al = DS(j).GetNumberOfWalls
                        For K = 0 To Al
                            If DS(j).UseRT_Wall(K) Then
                                If DS(j).Staging(K).RT_Wal.GeneralType = 2 And DS(j).Staging(K).RT_Wal.Piles.Count > 0 Then
                                    Ns = Math.Max(Ns, DS(j).Staging(K).RT_Wal.ReturnMaxPileCheck)
                                End If

                            End If
                        Next

                        ' Ns >= 0 only when at least one pile value was read. MMA then keeps the
                        ' anchor ratio if that is larger.
                        If Ns >= 0 Then
                            MMA = Math.Max(MMA, Ns)
                            If MMA >= 0 Then
                                S(r, j) = Math.Round(MMA, 3)
                            Else
                                S(r, j) = "N/A"
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    'FS-str-STR anchor
                    MMA = -1
                    r += 1
                    Try
                        Al = DS(j).Supports.Count - 1
                        If Al < 0 Then Throw New Exception
                        For K = 0 To Al
                            If DS(j).Supports(K).Type <= 3 Or DS(j).Supports(K).Type = 6 Or DS(j).Supports(K).Type = 7 Then
                                ' This uses the same type filter as the row above, but reads
                                ' StressCheckMaxSTR.
                                MMA = Math.Max(MMA, DS(j).Supports(K).StressCheckMaxSTR)

                            End If
                        Next
                        If MMA >= 0 Then
                            S(r, j) = Math.Round(MMA, 3)
                        Else
                            S(r, j) = "N/A"
                        End If

                    Catch ex As Exception
                        If LangNumber = 1 Then
                            S(r, j) = "Nessun vincolo"
                        Else
                            S(r, j) = "No supports"
                        End If

                    End Try

                    ' The pile STR check shares the row just written, following the same rules as
                    ' the earlier pile block.
                    Try
                        'FS-str STR  pile
                        Ns = -1
                        Al = DS(j).GetNumberOfWalls
                        For K = 0 To Al
                            If DS(j).UseRT_Wall(K) Then
                                If DS(j).Staging(K).RT_Wal.GeneralType = 2 And DS(j).Staging(K).RT_Wal.Piles.Count > 0 Then
                                    Ns = Math.Max(Ns, DS(j).Staging(K).RT_Wal.ReturnMaxPileCheckSTR)
                                End If

                            End If
                        Next

                        If Ns >= 0 Then
                            MMA = Math.Max(MMA, Ns)
                            If MMA >= 0 Then
                                S(r, j) = Math.Round(MMA, 3)
                            Else
                                S(r, j) = "N/A"
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                    'FS-geot anchor


                    MMA = -1
                    r += 1
                    Try
                        Al = DS(j).Supports.Count - 1
                        If Al < 0 Then Throw New Exception
                        For K = 0 To Al
                            ' Geotechnical checks count supports of Type 0 and 7. Type 2 supports
                            ' count only when IsConnectedToHeelBlock is set.
                            If DS(j).Supports(K).Type = 0 Or DS(j).Supports(K).Type = 7 Then
                                MMA = Math.Max(MMA, DS(j).Supports(K).StressCheckMaxGEO)
                            End If
                            If DS(j).Supports(K).Type = 2 And DS(j).Supports(K).IsConnectedToHeelBlock Then
                                MMA = Math.Max(MMA, DS(j).Supports(K).StressCheckMaxGEO) '5-1-18
                            End If


                        Next
                        If MMA >= 0 Then
                            S(r, j) = Math.Round(MMA, 3)
                        Else
                            S(r, j) = "N/A"
                        End If

                    Catch ex As Exception
                        If LangNumber = 1 Then
                            S(r, j) = "Nessun vincolo"
                        Else
                            S(r, j) = "No supports"
                        End If

                    End Try

                    ' Geotechnical pile values merge into the same row as the anchors, in the same
                    ' way.
                    Try
                        'FS-geo pile
                        Ns = -1
                        Al = DS(j).GetNumberOfWalls
                        For K = 0 To Al
                            If DS(j).UseRT_Wall(K) Then
                                If DS(j).Staging(K).RT_Wal.GeneralType = 2 And DS(j).Staging(K).RT_Wal.Piles.Count > 0 Then
                                    Ns = Math.Max(Ns, DS(j).Staging(K).RT_Wal.ReturnMaxPileCheckGEO)
                                End If
                            End If
                        Next

                        If Ns >= 0 Then
                            MMA = Math.Max(MMA, Ns)
                            If MMA >= 0 Then
                                S(r, j) = Math.Round(MMA, 3)
                            Else
                                S(r, j) = "N/A"
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    'FS-basal (global)
                    Try
                        '..... 9-3-18 not considering Nc anchor for wall stability but pile only 
                        Al = 1001.101
                        ' Al starts at 1001.101 as the 'nothing found' value for a minimum. The
                        ' row is preset to "N/A" and overwritten only if some stage lowered Al.
                        ' Because r advances inside the Try, the Catch writes to this new row.
                        r += 1
                        S(r, j) = "N/A"
                        ' The minimum is taken over every stage and every wall 0 to
                        ' GetNumberOfWalls where both Calculate_BasalFS and FS_BasalIsCalculated
                        ' are set.
                        For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                            'I consider all walls...no need to perofrm calculation on eaach wall (10-3-19)

                            For K = 0 To DS(j).GetNumberOfWalls 'first wall
                                If DS(j).Staging(K).S(i).Calculate_BasalFS And DS(j).Staging(K).S(i).FS_BasalIsCalculated Then
                                    'need to use Not Double.IsNaN to avoid wrong reads for overall stbility.
                                    'when Psi = -!2*phi it is assigned an FS=NaN
                                    If Not Double.IsNaN(DS(j).Staging(K).S(i).FS_BasalStability) Then
                                        Al = Math.Min(Al, DS(j).Staging(K).S(i).FS_BasalStability)
                                    End If
                                End If
                            Next

                        Next
                        ' Example: stages giving 1.45 and 1.30214 leave 1.30214, which is shown as
                        ' 1.302.
                        If Al <> 1001.101 Then S(r, j) = Math.Round(Al, 3)
                    Catch ex As Exception
                        S(r, j) = "N/A"
                    End Try

                    'FS toe PAS -conventional new 21.16.229
                    If DS(j).UseConventional Then
                        ' Conventional analysis adds three minimum-FS rows, each built like the
                        ' basal row. The Else writes three "N/A" rows, so later rows keep their
                        ' positions.
                        Try
                            Al = 1001.101
                            r += 1
                            S(r, j) = "N/A"
                            For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                                'I consider all walls...no need to perofrm calculation on eaach wall (10-3-19)

                                For K = 0 To DS(j).GetNumberOfWalls 'first wall
                                    ' Use_FS_PAS alone selects the stage. Unlike the basal row,
                                    ' there is no separate calculated flag, and NaN values are
                                    ' skipped.
                                    If DS(j).Staging(K).S(i).Use_FS_PAS Then
                                        If Not Double.IsNaN(DS(j).Staging(K).S(i).ToeFSpas) Then
                                            Al = Math.Min(Al, DS(j).Staging(K).S(i).ToeFSpas)
                                        End If

                                    End If
                                Next

                            Next
                            If Al <> 1001.101 Then S(r, j) = Math.Round(Al, 3)
                        Catch ex As Exception
                            S(r, j) = "N/A"
                        End Try

                        'toe FS- ROT traz
                        Try
                            Al = 1001.101
                            r += 1
                            S(r, j) = "N/A"
                            For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                                'I consider all walls...no need to perofrm calculation on eaach wall (10-3-19)

                                For K = 0 To DS(j).GetNumberOfWalls 'first wall
                                    ' The ROT minimum follows the same rules, using Use_FS_ROT and
                                    ' ToeFSrot.
                                    If DS(j).Staging(K).S(i).Use_FS_ROT Then

                                        If Not Double.IsNaN(DS(j).Staging(K).S(i).ToeFSrot) Then
                                            Al = Math.Min(Al, DS(j).Staging(K).S(i).ToeFSrot)
                                        End If

                                    End If

                                Next
                            Next
                            If Al <> 1001.101 Then S(r, j) = Math.Round(Al, 3)
                        Catch ex As Exception
                            S(r, j) = "N/A"
                        End Try

                        'toe Fs-embed
                        Try
                            Al = 1001.101
                            r += 1
                            S(r, j) = "N/A"
                            For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                                'I consider all walls...no need to perofrm calculation on eaach wall (10-3-19)

                                For K = 0 To DS(j).GetNumberOfWalls 'first wall
                                    ' The embedment minimum follows the same rules, using
                                    ' Use_FS_Embed and ToeFSembed.
                                    If DS(j).Staging(K).S(i).Use_FS_Embed Then
                                        If Not Double.IsNaN(DS(j).Staging(K).S(i).ToeFSembed) Then
                                            Al = Math.Min(Al, DS(j).Staging(K).S(i).ToeFSembed)
                                        End If

                                    End If
                                Next

                            Next
                            If Al <> 1001.101 Then S(r, j) = Math.Round(Al, 3)
                        Catch ex As Exception
                            S(r, j) = "N/A"
                        End Try
                    Else
                        ' These are three rows, one for each of the three Try blocks in the
                        ' conventional branch.
                        r += 1
                        S(r, j) = "N/A"

                        r += 1
                        S(r, j) = "N/A"
                        r += 1
                        S(r, j) = "N/A"

                    End If

                    ' With springs, three rows follow: a governing level, the minimum ToeFS_Mob
                    ' and the minimum FS_Active. The Else fills the same three positions with
                    ' "N/A".
                    If DS(j).UseSprings Then
                        r += 1
                        S(r, j) = "N/A"

                        ' HhereM starts at wall 0's Top minus L. It is raised to any stage's Zcut
                        ' where springs were calculated and Use_Zcut is set. Example: Top 1 and L
                        ' 13 give -12, and a stage Zcut of -9.5 raises it to -9.5.
                        HhereM = DS(j).Staging(0).MyWall.Top - DS(j).Staging(0).MyWall.L
                        EL = False
                        For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                            If DS(j).Staging(0).S(i).SpringIsCalculated Then
                                If DS(j).Staging(0).S(i).Use_Zcut Then
                                    HhereM = Math.Max(HhereM, DS(j).Staging(0).S(i).Zcut)
                                    EL = True
                                    ' The second wall's Top minus L enters only once some stage of
                                    ' wall 0 uses Zcut.
                                    If DS(j).GetNumberOfWalls > 0 Then HhereM = Math.Max(HhereM, DS(j).Staging(1).MyWall.Top - DS(j).Staging(1).MyWall.L)
                                End If
                            End If
                        Next
                        ' EL records that at least one stage used Zcut. Without one, the row stays
                        ' "N/A" even though HhereM holds Top minus L.
                        If EL Then S(r, j) = Math.Round(HhereM, 3)


                        Try
                            Al = 1001.101
                            r += 1
                            S(r, j) = "N/A"
                            For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                                ' Only walls 0 and 1 are read. A stage counts only when wall 0's
                                ' SpringIsCalculated is set for it, and NaN values are skipped.
                                If DS(j).Staging(0).S(i).SpringIsCalculated Then
                                    If Not Double.IsNaN(DS(j).Staging(0).S(i).ToeFS_Mob) Then
                                        Al = Math.Min(Al, DS(j).Staging(0).S(i).ToeFS_Mob)
                                    End If

                                    If DS(j).GetNumberOfWalls > 0 Then
                                        If Not Double.IsNaN(DS(j).Staging(1).S(i).ToeFS_Mob) Then
                                            Al = Math.Min(Al, DS(j).Staging(1).S(i).ToeFS_Mob)
                                        End If

                                    End If

                                End If

                            Next
                            If Al <> 1001.101 Then S(r, j) = Math.Round(Al, 3)
                        Catch ex As Exception
                            S(r, j) = "N/A"
                        End Try
                        'active FS
                        Try
                            Al = 1001.101
                            r += 1
                            S(r, j) = "N/A"
                            For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                                ' FS_Active uses the same stage selection and the same NaN
                                ' handling as ToeFS_Mob above.
                                If DS(j).Staging(0).S(i).SpringIsCalculated Then
                                    If Not Double.IsNaN(DS(j).Staging(0).S(i).FS_Active) Then
                                        Al = Math.Min(Al, DS(j).Staging(0).S(i).FS_Active)
                                    End If

                                    If DS(j).GetNumberOfWalls > 0 Then
                                        If Not Double.IsNaN(DS(j).Staging(1).S(i).FS_Active) Then
                                            Al = Math.Min(Al, DS(j).Staging(1).S(i).FS_Active)
                                        End If

                                    End If

                                End If

                            Next
                            If Al <> 1001.101 Then S(r, j) = Math.Round(Al, 3)
                            ' A minimum of exactly -1 is replaced by the failed-stage text,
                            ' overwriting the number written just above.
                            If Al = -1 Then
                                If LangNumber = 1 Then
                                    S(r, j) = "Convergenza non raggiunta in una fase"
                                Else
                                    S(r, j) = "Calc. failed at one stage"
                                End If
                            End If
                        Catch ex As Exception
                            S(r, j) = "N/A"
                        End Try
                    Else
                        r += 1
                        S(r, j) = "N/A"

                        r += 1
                        S(r, j) = "N/A"
                        r += 1
                        S(r, j) = "N/A"

                    End If
                End If

                'fs-hyd
                Try
                    Al = 1001.101
                    ' From here on, rows are written for calculated sections whether or not a wall
                    ' is active. Both paths arrive with r at 24, so the hydraulic FS lands on row
                    ' 25.
                    r += 1
                    S(r, j) = "N/A"
                    ' This is the minimum FShyd over every stage and wall where FShydIsCalculated
                    ' is set, with NaN values skipped.
                    For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                        For K = 0 To DS(j).GetNumberOfWalls 'first wall

                            If DS(j).Staging(K).S(i).FShydIsCalculated Then
                                If Not Double.IsNaN(DS(j).Staging(K).S(i).FShyd) Then
                                    Al = Math.Min(Al, DS(j).Staging(K).S(i).FShyd)
                                End If
                            End If

                        Next

                    Next
                    If Al <> 1001.101 Then S(r, j) = Math.Round(Al, 3)
                Catch ex As Exception
                    S(r, j) = "N/A"
                End Try

                'Q_wat
                Try
                    ' Water flow is the largest positive QwaterFlow over wall 0's stages. With the
                    ' -1 start and the > 0 test, a section whose flows are all zero shows "N/A".
                    MMA = -1
                    r += 1
                    For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                        If DS(j).Staging(0).S(i).QwaterFlow > 0 Then
                            MMA = Math.Max(MMA, DS(j).Staging(0).S(i).QwaterFlow)

                        End If
                    Next
                    If MMA > 0 Then
                        ' Eight decimals keep very small flows visible; for example, 0.00000345
                        ' stays 0.00000345.
                        S(r, j) = Math.Round(MMA, 8)
                    Else
                        S(r, j) = "N/A"
                    End If
                Catch ex As Exception
                    S(r, j) = "N/A"
                End Try
                'FS slope
                Try

                    r += 1
                    ' Slope FS uses its own start value, 1011.11, and reads only wall 0's stages
                    ' where SlopeStabIsCalculated is set. An exception here writes "N/C" rather
                    ' than "N/A".
                    Ns = 1011.11
                    For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                        If DS(j).Staging(0).S(i).SlopeStabIsCalculated Then

                            ' This row has no NaN check, unlike the FS rows above.
                            Ns = Math.Min(Ns, DS(j).Staging(0).S(i).SLPcrit.FSrot)

                        End If

                    Next
                    If Ns <> 1011.11 Then
                        S(r, j) = Math.Round(Ns, 3)
                    Else
                        S(r, j) = "N/A"
                    End If
                Catch ex As Exception
                    S(r, j) = "N/C"
                End Try

                'costo sezione
                Try

                    ' Cost comes only from wall 0's last stage, at index GetNumberOfStages, and is
                    ' rounded to whole units. r advances before anything that can throw, so the
                    ' Catch's "N/C" lands on the cost row.
                    r += 1
                    If DS(j).Staging(0).S(DS(j).GetNumberOfStages).CostIsCalculated Then
                        S(r, j) = Math.Round(DS(j).Staging(0).S(DS(j).GetNumberOfStages).Cost_S.C_Total, 0)
                    Else
                        S(r, j) = "N/C"
                    End If
                Catch ex As Exception
                    S(r, j) = "N/C"
                End Try

                'hoop stress buckling cylinder section
                If DS(j).ShapeType = 2 And DS(j).UseSprings Then
                    ' Only sections with ShapeType 2 and springs get the three hoop rows: buckling
                    ' FS, hoop value and its stress. Other sections get three "N/C" rows at the
                    ' same positions.
                    r += 1
                    ' Ns starts at 100, so the shown FS never exceeds 100. The cell is rewritten
                    ' after each qualifying stage and ends as the running minimum, or stays "N/C"
                    ' when no stage has HasFS_Buckling_Hoop.
                    Ns = 100
                    S(r, j) = "N/C"
                    For i = 0 To DS(j).GetNumberOfStages 'per ogni stage
                        If DS(j).Staging(0).S(i).SpringIsCalculated Then
                            If DS(j).Staging(0).S(i).HasFS_Buckling_Hoop Then
                                Ns = Math.Min(Ns, DS(j).Staging(0).S(i).FS_BucklingHoop)

                                S(r, j) = Math.Round(Ns, 3)

                            End If
                        End If

                    Next

                    ' The hoop row keeps the sign of whichever of HoopMaxALL and HoopMinAll has
                    ' the larger magnitude, and a tie goes to HoopMinAll. Example: 120 and -150
                    ' give -150, and HoopMinSigmaAll then goes in the next row.
                    r += 1

                    'check is an anchor is critical 0r the wall is critical
                    If Math.Abs(DS(j).Staging(0).Wres.RES.HoopMaxALL) > Math.Abs(DS(j).Staging(0).Wres.RES.HoopMinAll) Then
                        MMA = DS(j).Staging(0).Wres.RES.HoopMaxALL
                        ' The wall-element call uses selector 62 and wall 0 only. Its result is
                        ' not merged through Math.Max here.
                        If OptionIncludeWallElementsB Then
                            '........MAXIMUMS CHECK
                            Call WallElement_ReturnCriticalValues(HhereM, MMA, 62, 0, DS(j).WallElements, 0, True, True, False, False, True, P3)

                        End If
                        ' The hoop value is rounded to the project's RoundF digits, and the stress
                        ' on the next row to RoundF plus 2.
                        S(r, j) = Math.Round(MMA, P3.GeneralInfo.RoundF)
                        r += 1
                        S(r, j) = Math.Round(DS(j).Staging(0).Wres.RES.HoopMaxSigmaALL, P3.GeneralInfo.RoundF + 2)
                    Else
                        MMA = DS(j).Staging(0).Wres.RES.HoopMinAll
                        If OptionIncludeWallElementsB Then
                            '........MAXIMUMS CHECK
                            Call WallElement_ReturnCriticalValues(HhereM, MMA, 62, 0, DS(j).WallElements, 0, True, True, False, False, True, P3)

                        End If

                        S(r, j) = Math.Round(MMA, P3.GeneralInfo.RoundF)
                        r += 1
                        S(r, j) = Math.Round(DS(j).Staging(0).Wres.RES.HoopMinSigmaAll, P3.GeneralInfo.RoundF + 2)

                    End If



                Else
                    ' These are three "N/C" rows matching the buckling, hoop and stress rows of
                    ' the branch above.
                    r += 1
                    S(r, j) = "N/C"
                    r += 1
                    S(r, j) = "N/C"
                    r += 1
                    S(r, j) = "N/C"


                End If

                'circular sections: FS
                r += 1

                ' Any negative value returned by ReturnCriticalDS_FScircular is shown as "N/A"; a
                ' zero or positive value is rounded to 3 decimals.
                MMA = DS(j).ReturnCriticalDS_FScircular
                If MMA >= 0 Then
                    S(r, j) = Math.Round(MMA, 3)
                Else
                    S(r, j) = "N/A"
                End If

                'equivalent wedge sections: FS
                r += 1

                ' This applies the same negative-means-"N/A" rule to ReturnCriticalDS_FStipWedge.
                MMA = DS(j).ReturnCriticalDS_FStipWedge

                If MMA >= 0 Then
                    S(r, j) = Math.Round(MMA, 3)
                Else
                    S(r, j) = "N/A"
                End If

                'FEM FS C-phi
                r += 1
                ' Row 34 is assigned only when UseFE is set. The FS is read from the last stage,
                ' at index GetNumberOfStages, and only when its Analysistype is 2; otherwise the
                ' row reads "N/A".
                If DS(j).UseFE Then
                    Al = DS(j).GetNumberOfStages
                    If DS(j).Stages(Al).Analysistype = 2 Then
                        S(r, j) = Math.Round(DS(j).Stages(Al).FS_FEM_C_PHI, 3)
                    Else
                        S(r, j) = "N/A"
                    End If

                End If

            Else
                ' k is the table's last row index, 34, so every row after the name gets the
                ' not-analyzed text in the chosen language.
                k = S.GetUpperBound(0)

                For i = 1 To k
                    If LangNumber = 1 Then
                        S(i, j) = "Non analizzato"
                    Else
                        S(i, j) = "Not analyzed"
                    End If

                Next
            End If

        Next j

    End Sub

End Module
