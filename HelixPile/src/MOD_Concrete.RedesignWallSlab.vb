' Redesigns the main reinforcement of a rectangular wall or slab section by searching a grid of
' spacings and bar sizes. One function handles the bottom layer and the other the top layer. Each
' tries every spacing from Smin to Smax in steps of DS against a slice of the bar list R, and
' keeps only candidates that pass spacing, area and axial–moment interaction checks. The candidate
' with the smallest steel area is written back into S. All work happens on the scratch copy Sdum,
' which is thickened by DSslab up to Dmax and searched again when nothing passes and
' IncreaseThickness is set. Metric projects convert the copy and loads first and convert the
' result back before copying.
Option Explicit On
Partial Module MOD_Concrete
    ''' <summary>
    ''' Returns True when a passing bottom layout was found, or when M is zero, and False otherwise;
    ''' on False, S keeps its previous layout. The existing top layer is not searched here, but its
    ''' area counts toward the maximum-steel check.
    ''' </summary>
    Function Redesign_WallSlab_Bottom(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByRef MyFS As Double, ByRef Lu As Double, ByRef R() As MOD_Concrete.Rebar, _
                                        ByVal Smin As Double, ByVal Smax As Double, ByVal DS As Double, ByVal IncreaseThickness As Boolean, ByVal Dmax As Double, ByVal DSslab As Double, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim I, J As Integer
        Dim Fc, Mnc, Pnc As Double
        Dim PuMu() As Double
        Dim IntPuMu() As Boolean
        Dim MuPs(), Ps() As Double
        Dim Rests() As MOD_Concrete.Rebar
        Dim Warns() As Boolean
        Dim x, am, Asamin, Asamax, Bdummy, Fcy As Double
        Dim Ibest As Integer
        Dim CState As Boolean = False
        ' PuOld is the axial demand used in every check. Its sign decides which sign of Pnc counts
        ' as adequate, and a zero value switches to the pure-bending capacity.
        Dim PuOld As Double = P
        Dim Sdum As New MOD_ConcreteSections.ConcreteSection(0)
        ' The design code entry is taken from the project's first design section, whichever
        ' section S is. Its Fb is passed to every capacity routine below.
        Dim k As Integer = P3.DesignSections(0).ConcCodeIndex
        Try
            ' Fc is used only in the metric branch, where it is scaled by UnitC.g for the W_Slab
            ' call.
            Fc = MCONC(S.ConcMatIndex).g
            ' A zero moment needs no redesign, so the function returns True at once without
            ' touching S.
            If M = 0.0# Then
                CState = True
                Return CState
            End If

            ' ImStart..ImStop is the slice of R that is searched, chosen from the first character
            ' of the existing top bar's name. A '#' bar limits the slice to the entries before the
            ' first 'D' entry, a 'D' bar starts it at the first 'D' entry, and any other name
            ' searches all of R. For example, with R = #4,#5,#6,D10,D12, the slices are 0..2 and
            ' 3..4.
            Dim ImStart As Integer = 0
            Dim ImStop As Integer = R.GetUpperBound(0)
            If S.RStop(0).R.Name.Substring(0, 1) = "#" Then
                For J = 0 To R.GetUpperBound(0)
                    If R(J).Name.Substring(0, 1) = "D" Then
                        ' If R(0) itself is a 'D' bar, ImStop becomes -1, no candidate is ever
                        ' tried, and the function ends with False.
                        ImStop = J - 1
                        Exit For
                    End If
                Next J
            End If
            If S.RStop(0).R.Name.Substring(0, 1) = "D" Then
                ' The '#' scan did not run in this case, so ImStop still equals the last index of
                ' R and the whole list is scanned. When no 'D' bar exists, ImStart stays 0.
                Dim ImStopMin As Integer = ImStop
                For J = 0 To ImStopMin
                    If R(J).Name.Substring(0, 1) = "D" Then
                        ImStart = J
                        Exit For
                    End If
                Next J
            End If


            If MyI.UnitSystem = enuUnitSystem.US Then
                'U.S. UNITS
                'Converge on a twelve-incth width 
                S.Copy(Sdum)
Iterate1:
                Bdummy = 0.0#
                Asamin = (Sdum.Bf / 12)
                ' x is the factored moment demand that every candidate's capacity is compared
                ' with.
                x = M * MyFS
                I = -1
                ' Candidates are numbered spacing-major: each spacing tries every bar in the slice
                ' before moving on. With spacings s1,s2 and bars b1,b2, indexes 0..3 are
                ' (s1,b1),(s1,b2),(s2,b1),(s2,b2).
                For Am = Smin To Smax Step DS
                    For J = ImStart To ImStop
                        Sdum.RSbot(0).R = R(J)
                        ' Bars across width Bf at spacing Am give N = Bf / Am and Ast = bar area ×
                        ' N. For example, Bf 12, Am 6 and bar area 0.31 give N = 2 and Ast = 0.62.
                        Sdum.RSbot(0).Ast = Sdum.RSbot(0).R.Ast * Sdum.Bf / Am
                        Sdum.RSbot(0).N = Sdum.Bf / Am
                        I += 1
                        ReDim Preserve PuMu(I), IntPuMu(I), MuPs(I), Ps(I), Rests(I), Warns(I)
                        Ps(I) = Sdum.RSbot(0).N
                        Rests(I) = Sdum.RSbot(0).R
                        ' A spacing below 2.5 bar diameters rejects the candidate before any
                        ' strength work. For example, a bar with D = 0.75 needs Am of at least
                        ' 1.875.
                        If Am < Sdum.RSbot(0).R.D * 2.5 Then
                            IntPuMu(I) = False
                        Else
                            'Check max spacing of main bottom reinft.
                            Asamin = Concrete_Amin(0, Sdum)
                            ' In this branch, too little steel does not reject the candidate.
                            ' Instead it is flagged in Warns, and the interaction ratio below then
                            ' uses 4/3 of the moment demand.
                            If Sdum.RSbot(0).Ast < Asamin Then
                                Warns(I) = True
                            End If

                            Asamax = Concrete_Asmax_Comp(0, Sdum)
                            ' The maximum-area limit applies to the bottom and existing top steel
                            ' combined.
                            If Sdum.RSbot(0).Ast + Sdum.RStop(0).Ast > Asamax Then
                                IntPuMu(I) = False
                            Else
                                Try
                                    ' Capacities and the adequacy flag are computed only for Type
                                    ' 0 sections.
                                    If Sdum.Type = 0 Then
                                        ' With axial load, Mu_RectConc gives the moment capacity
                                        ' at that load and Pu_RectSlab gives the matching axial
                                        ' capacity; the flag passed is True here and False in the
                                        ' top routine. Without axial load only bending capacity is
                                        ' needed, and Pnc = 1 makes the axial term of the ratio
                                        ' zero.
                                        If PuOld <> 0.0# Then
                                            Mnc = Mu_RectConc(Sdum, PuOld * MyFS, True, 1, ConcreteCodes(k).Fb)
                                            Pnc = Pu_RectSlab(Sdum, x, PuOld * MyFS, Mnc, 1)
                                        Else
                                            Mnc = Mn_Conc_Rect(Sdum, False, ConcreteCodes(k).Fb, 1)
                                            Pnc = 1.0#
                                        End If

                                        'For Mn to be adequate.
                                        If PuOld >= 0.0# Then
                                            If Pnc >= 0.0# Then
                                                IntPuMu(I) = True
                                            Else
                                                IntPuMu(I) = False
                                            End If
                                        Else
                                            If Pnc < 0.0# Then
                                                IntPuMu(I) = True
                                            Else
                                                IntPuMu(I) = False
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' A failure in any capacity routine rejects the candidate and
                                    ' clears Pnc.
                                    Pnc = 0.0#
                                    IntPuMu(I) = False
                                End Try
                                Try
                                    ' Bdummy is the interaction ratio sqrt((Pu/Pnc)^2 +
                                    ' (Mu/Mnc)^2), with both demands multiplied by MyFS. For P =
                                    ' 0, x = 10 and Mnc = 12.5, the ratio is 0.8, which passes the
                                    ' <= 1 test below.
                                    If Not Warns(I) Then
                                        Bdummy = System.Math.Sqrt(System.Math.Pow(PuOld * MyFS / Pnc, 2) + System.Math.Pow(x / Mnc, 2))
                                    Else
                                        ' Under the minimum-area warning the moment term becomes
                                        ' 4x/3. The same x = 10 and Mnc = 12.5 then give about
                                        ' 1.07, which fails.
                                        Bdummy = System.Math.Sqrt(System.Math.Pow(PuOld * MyFS / Pnc, 2) + System.Math.Pow(4 * x / (3 * Mnc), 2))
                                    End If
                                Catch ex As Exception
                                    IntPuMu(I) = False
                                    ' An error in the ratio sets it far above 1, so the selection
                                    ' loop cannot pick this candidate.
                                    Bdummy = 100000.0#
                                End Try
                                ' MuPs stores the candidate's steel area, which is the quantity
                                ' minimised below; PuMu stores its ratio.
                                MuPs(I) = Sdum.RSbot(0).Ast
                                PuMu(I) = Bdummy
                            End If
                        End If
                    Next J
                Next Am
                'Check the interaction area.
                Fcy = 1000000.0#
                ' Fcy starts as a large ceiling and then tracks the least area found. Among
                ' candidates marked adequate with a ratio of at most 1, the smallest area wins.
                ' The strict < keeps the first such candidate in search order when areas tie.
                For J = 0 To I
                    If IntPuMu(J) And PuMu(J) <= 1# Then
                        If MuPs(J) < Fcy Then
                            Sdum.RSbot(0).R = Rests(J)
                            Sdum.RSbot(0).Ast = MuPs(J)
                            Sdum.RSbot(0).N = Ps(J)
                            CState = True
                            Fcy = MuPs(J)
                            ' Ibest records the winner so that the note below can check whether
                            ' that layout carried the minimum-area flag.
                            Ibest = J
                        End If
                    End If
                Next J
                'Increase the thickness of the slab/wall
                If Not CState And IncreaseThickness Then
                    ' Each retry adds DSslab to the copy's thickness until H reaches Dmax. A
                    ' thicker section reaches S only if a later pass finds a layout.
                    If Sdum.H < Dmax Then
                        Sdum.H += DSslab
                        GoTo Iterate1
                    End If
                End If


                If CState Then
                    ' The note appears only when the chosen layout was below the minimum area. The
                    ' whole copy, including any added thickness, then replaces S.
                    If Warns(Ibest) Then MsgBox("Minimum reinforcement for 4/3 max moment Controls" & vbCrLf & "Minimum required bottom reinforcement.", MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Note")
                    Sdum.Copy(S)
                End If
            End If

            ' Metric branch: the section, the thickness limit and step, the axial load and the
            ' moment are converted from the project's unit set (UnitConvert entry UnitSystem - 1)
            ' to entry 0. Dx scales lengths, F forces and M moments, while Smin, Smax and DS are
            ' used as given.
            If MyI.UnitSystem >= enuUnitSystem.Metric Then
                Dim UnitC As ModMain.UnitConversion
                UnitC = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(MyI.UnitSystem - 1), ModMain.UnitConvert(0))
                Dim DSslabNew As Double = DSslab * UnitC.Dx
                Dim DmaxNew As Double = Dmax * UnitC.Dx
                PuOld *= UnitC.F
                M *= UnitC.M

                S.Copy(Sdum)
                ' Only the scratch copy is converted; S stays in project units throughout the
                ' search.
                Sdum.ModifyUnits(UnitC, False)
Iterate:
                Bdummy = W_Slab(Sdum, 1, MyI, Fc * UnitC.g)
                x = M * MyFS
                I = -1
                'Check max spacing of main bottom reinft.
                For Am = Smin To Smax Step DS
                    For J = ImStart To ImStop
                        Sdum.RSbot(0).R = R(J)
                        Sdum.RSbot(0).Ast = Sdum.RSbot(0).R.Ast * Sdum.Bf / Am
                        Sdum.RSbot(0).N = Sdum.Bf / Am
                        I += 1
                        ' Warns is neither resized nor set in this branch.
                        ReDim Preserve PuMu(I), IntPuMu(I), MuPs(I), Ps(I), Rests(I)
                        Ps(I) = Sdum.RSbot(0).N
                        Rests(I) = Sdum.RSbot(0).R
                        'Check for spacing within the interaction
                        If Am < Sdum.RSbot(0).R.D * 2.5 Then
                            IntPuMu(I) = False
                        Else
                            'Check max spacing of main bottom reinft.
                            Asamin = Concrete_Amin(0, Sdum)
                            ' Here too little steel rejects the candidate outright, so no 4/3
                            ' factor ever applies in the metric search.
                            If Sdum.RSbot(0).Ast < Asamin Then
                                IntPuMu(I) = False
                            Else
                                Asamax = Concrete_Asmax_Comp(0, Sdum)
                                If Sdum.RSbot(0).Ast + Sdum.RStop(0).Ast > Asamax Then
                                    IntPuMu(I) = False
                                Else
                                    Try
                                        If Sdum.Type = 0 Then
                                            If PuOld <> 0.0# Then
                                                Mnc = Mu_RectConc(Sdum, PuOld * MyFS, True, 1, ConcreteCodes(k).Fb)
                                                Pnc = Pu_RectSlab(Sdum, x, PuOld * MyFS, Mnc, 1)
                                            Else
                                                Mnc = Mn_Conc_Rect(Sdum, False, ConcreteCodes(k).Fb, 1)
                                                Pnc = 1.0#
                                            End If

                                            'For Mn to be adequate.
                                            If PuOld >= 0.0# Then
                                                ' This branch needs Pnc > 0 for compression, so a
                                                ' zero axial capacity rejects a candidate that the
                                                ' U.S. branch would accept.
                                                If Pnc > 0.0# Then
                                                    IntPuMu(I) = True
                                                Else
                                                    IntPuMu(I) = False
                                                End If
                                            Else
                                                If Pnc < 0.0# Then
                                                    IntPuMu(I) = True
                                                Else
                                                    IntPuMu(I) = False
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Pnc = 0.0#
                                        IntPuMu(I) = False
                                    End Try
                                    Try
                                        Bdummy = System.Math.Sqrt(System.Math.Pow(PuOld * MyFS / Pnc, 2) + System.Math.Pow(x / Mnc, 2))
                                    Catch ex As Exception
                                        IntPuMu(I) = False
                                        Bdummy = 100000.0#
                                    End Try
                                    MuPs(I) = Sdum.RSbot(0).Ast
                                    PuMu(I) = Bdummy
                                End If
                            End If
                        End If
                    Next J
                Next Am
                'Check the interaction area.
                Fcy = 1000000.0#
                ' Selection uses the same smallest-area rule as the U.S. branch, but without Ibest
                ' or the minimum-reinforcement note.
                For J = 0 To I
                    If IntPuMu(J) And PuMu(J) <= 1# Then
                        If MuPs(J) < Fcy Then
                            Sdum.RSbot(0).R = Rests(J)
                            Sdum.RSbot(0).Ast = MuPs(J)
                            Sdum.RSbot(0).N = Ps(J)
                            CState = True
                            Fcy = MuPs(J)
                        End If
                    End If
                Next J

                'Increase the thickness of the slab/wall
                If Not CState And IncreaseThickness Then
                    ' The thickness limit and step are compared in the converted units, matching
                    ' Sdum.H.
                    If Sdum.H < DmaxNew Then
                        Sdum.H += DSslabNew
                        GoTo Iterate
                    End If
                End If

                Try
                    ' Sdum is converted back to the project's units before a passing layout is
                    ' copied into S. Errors here and in the copy are only shown to the user, and
                    ' the function still returns CState.
                    UnitC = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyI.UnitSystem - 1))
                    Sdum.ModifyUnits(UnitC, False)
                Catch ex As Exception
                    MsgBox(ex.ToString, , ModMain.MyProgName & ": ERROR CONVERTING UNITS TEMP SLABS")
                End Try

                Try
                    If CState Then Sdum.Copy(S)
                Catch ex As Exception
                    MsgBox(ex.ToString, , ModMain.MyProgName & ": ERROR PASSING PARAMETERS TO PERMANENT SLABS")
                End Try
            End If

        Catch ex As Exception
            ' Any unhandled error ends the search and shows the message. The function then returns
            ' whatever CState held at that point.
            MsgBox(ex.ToString, , ModMain.MyProgName & ": REDESIGN DIAPHRAGM WALL CONCRETE ERROR")
        End Try
        Return CState
    End Function

    ''' <summary>
    ''' Mirrors the bottom routine for the top layer RStop: the bottom layer counts toward the
    ''' maximum-steel check but is not searched. Like the bottom routine, it returns True for a
    ''' passing layout or a zero moment, and leaves S unchanged on False.
    ''' </summary>
    Function Redesign_WallSlab_Top(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByRef MyFS As Double, ByRef Lu As Double, ByRef R() As MOD_Concrete.Rebar, _
                                        ByVal Smin As Double, ByVal Smax As Double, ByVal DS As Double, ByVal IncreaseThickness As Boolean, ByVal Dmax As Double, ByVal DSslab As Double, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim I, J As Integer
        Dim Fc, Mnc, Pnc As Double
        Dim PuMu() As Double
        Dim IntPuMu() As Boolean
        Dim MuPs(), Ps() As Double
        Dim Rests() As MOD_Concrete.Rebar
        Dim Warns() As Boolean
        Dim x, am, Asamin, Asamax, Bdummy, Fcy As Double
        Dim Ibest As Integer
        Dim CState As Boolean = False
        Dim PuOld As Double = P
        Dim Sdum As New MOD_ConcreteSections.ConcreteSection(0)
        Dim k As Integer = P3.DesignSections(0).ConcCodeIndex
        Try
            Fc = MCONC(S.ConcMatIndex).g
            ' A zero moment returns True at once with S unchanged, as in the bottom routine.
            If M = 0.0# Then
                CState = True
                Return CState
            End If
            Dim ImStart As Integer = 0
            Dim ImStop As Integer = R.GetUpperBound(0)
            ' The bar family again follows the first character of the top layer's current bar
            ' name. The slicing rules are the same as in the bottom routine.
            If S.RStop(0).R.Name.Substring(0, 1) = "#" Then
                For J = 0 To R.GetUpperBound(0)
                    If R(J).Name.Substring(0, 1) = "D" Then
                        ImStop = J - 1
                        Exit For
                    End If
                Next J
            End If

            If S.RStop(0).R.Name.Substring(0, 1) = "D" Then
                Dim ImStopMin As Integer = ImStop
                For J = 0 To ImStopMin
                    If R(J).Name.Substring(0, 1) = "D" Then
                        ImStart = J
                        Exit For
                    End If
                Next J
            End If


            If MyI.UnitSystem = enuUnitSystem.US Then
                'U.S. UNITS
                'Converge on a twelve-incth width 
                S.Copy(Sdum)
Iterate1:
                Bdummy = 0.0#
                Asamin = (Sdum.Bf / 12)
                x = M * MyFS
                I = -1
                For Am = Smin To Smax Step DS
                    For J = ImStart To ImStop
                        Sdum.RStop(0).R = R(J)
                        ' Ast and N follow the same Bf / Am rule as the bottom search.
                        Sdum.RStop(0).Ast = Sdum.RStop(0).R.Ast * Sdum.Bf / Am
                        Sdum.RStop(0).N = Sdum.Bf / Am
                        I += 1
                        ReDim Preserve PuMu(I), IntPuMu(I), MuPs(I), Ps(I), Rests(I), Warns(I)
                        Ps(I) = Sdum.RStop(0).N
                        Rests(I) = Sdum.RStop(0).R
                        If Am < Sdum.RStop(0).R.D * 2.5 Then
                            IntPuMu(I) = False
                        Else
                            'Check max spacing of main top reinft.
                            Asamin = Concrete_Amin(0, Sdum)
                            ' A top area below the minimum is flagged rather than rejected, and
                            ' the moment term later uses 4x/3.
                            If Sdum.RStop(0).Ast < Asamin Then
                                Warns(I) = True
                            End If

                            Asamax = Concrete_Asmax_Comp(0, Sdum)
                            ' The maximum-area limit applies to the new top steel plus the
                            ' existing bottom steel.
                            If Sdum.RStop(0).Ast + Sdum.RSbot(0).Ast > Asamax Then
                                IntPuMu(I) = False
                            Else
                                Try
                                    If Sdum.Type = 0 Then
                                        If PuOld <> 0.0# Then
                                            ' The flags are the reverse of the bottom routine:
                                            ' False for Mu_RectConc and True for Mn_Conc_Rect.
                                            Mnc = Mu_RectConc(Sdum, PuOld * MyFS, False, 1, ConcreteCodes(k).Fb)
                                            Pnc = Pu_RectSlab(Sdum, x, PuOld * MyFS, Mnc, 1)
                                        Else
                                            Mnc = Mn_Conc_Rect(Sdum, True, ConcreteCodes(k).Fb, 1)
                                            Pnc = 1.0#
                                        End If

                                        'For Mn to be adequate.
                                        If PuOld >= 0.0# Then
                                            ' Sign rule for the U.S. branch: compression or zero
                                            ' load needs Pnc >= 0, and tension needs Pnc < 0.
                                            If Pnc >= 0.0# Then
                                                IntPuMu(I) = True
                                            Else
                                                IntPuMu(I) = False
                                            End If
                                        Else
                                            If Pnc < 0.0# Then
                                                IntPuMu(I) = True
                                            Else
                                                IntPuMu(I) = False
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    Pnc = 0.0#
                                    IntPuMu(I) = False
                                End Try
                                Try
                                    If Not Warns(I) Then
                                        ' Interaction ratio with both demands factored by MyFS;
                                        ' the moment term is raised by 4/3 when the minimum-area
                                        ' flag is set.
                                        Bdummy = System.Math.Sqrt(System.Math.Pow(PuOld * MyFS / Pnc, 2) + System.Math.Pow(x / Mnc, 2))
                                    Else
                                        Bdummy = System.Math.Sqrt(System.Math.Pow(PuOld * MyFS / Pnc, 2) + System.Math.Pow(4 * x / (3 * Mnc), 2))
                                    End If
                                Catch ex As Exception
                                    IntPuMu(I) = False
                                    Bdummy = 100000.0#
                                End Try
                                MuPs(I) = Sdum.RStop(0).Ast
                                PuMu(I) = Bdummy
                            End If
                        End If
                    Next J
                Next Am
                'Check the interaction area.
                Fcy = 1000000.0#
                For J = 0 To I
                    If IntPuMu(J) And PuMu(J) <= 1# Then
                        If MuPs(J) < Fcy Then
                            Sdum.RStop(0).R = Rests(J)
                            ' Only the stored area and bar count are rounded to three decimals.
                            ' Fcy still compares the unrounded areas, so rounding never changes
                            ' which candidate wins.
                            Sdum.RStop(0).Ast = System.Math.Round(MuPs(J), 3)
                            Sdum.RStop(0).N = System.Math.Round(Ps(J), 3)
                            CState = True
                            Fcy = MuPs(J)
                            Ibest = J
                        End If
                    End If
                Next J

                'Increase the thickness of the slab/wall
                If Not CState And IncreaseThickness Then
                    ' Thickening retries follow the same rule as the bottom search, stopping once
                    ' H reaches Dmax.
                    If Sdum.H < Dmax Then
                        Sdum.H += DSslab
                        GoTo Iterate1
                    End If
                End If
                If CState Then
                    ' On success, the note appears only for a flagged winner, and the whole copy
                    ' replaces S.
                    If Warns(Ibest) Then MsgBox("Minimum reinforcement for 4/3 max moment Controls" & vbCrLf & "Minimum required top reinforcement.", MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Note")
                    Sdum.Copy(S)
                End If
                ' The U.S. branch returns here, so the metric branch below is reached only for
                ' other unit systems.
                Return CState
            End If

            ' Metric top search: the same conversions as the bottom routine, but the minimum-area
            ' and spacing tests are combined into a single rejection.
            If MyI.UnitSystem >= enuUnitSystem.Metric Then
                Dim UnitC As ModMain.UnitConversion
                Dim MyIU As MODprojectInfo.ProjectInformation
                UnitC = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(MyI.UnitSystem - 1), ModMain.UnitConvert(0))
                MODprojectInfo.ResetProjectInfo(MyIU, 1)
                Dim DSslabNew As Double = DSslab * UnitC.Dx
                Dim DmaxNew As Double = Dmax * UnitC.Dx
                PuOld *= UnitC.F
                M *= UnitC.M

                S.Copy(Sdum)
                Sdum.ModifyUnits(UnitC, False)
Iterate:
                Bdummy = W_Slab(Sdum, 1, MyI, Fc * UnitC.g)
                x = M * MyFS
                I = -1
                'Check max spacing of main bottom reinft.
                For Am = Smin To Smax Step DS
                    For J = ImStart To ImStop
                        Sdum.RStop(0).R = R(J)
                        Sdum.RStop(0).Ast = Sdum.RStop(0).R.Ast * Sdum.Bf / Am
                        Sdum.RStop(0).N = Sdum.Bf / Am
                        I += 1
                        ReDim Preserve PuMu(I), IntPuMu(I), MuPs(I), Ps(I), Rests(I)
                        Ps(I) = Sdum.RStop(0).N
                        Rests(I) = Sdum.RStop(0).R
                        Asamin = Concrete_Amin(0, Sdum)
                        ' Either too little steel or spacing under 2.5 bar diameters rejects the
                        ' candidate; there is no warning path in this branch.
                        If Sdum.RStop(0).Ast < Asamin Or Am < Sdum.RStop(0).R.D * 2.5 Then
                            IntPuMu(I) = False
                        Else
                            Asamax = Concrete_Asmax_Comp(0, Sdum)
                            If Sdum.RStop(0).Ast + Sdum.RSbot(0).Ast > Asamax Then
                                IntPuMu(I) = False
                            Else
                                Try
                                    If Sdum.Type = 0 Then
                                        If PuOld <> 0.0# Then
                                            Mnc = Mu_RectConc(Sdum, PuOld * MyFS, False, 1, ConcreteCodes(k).Fb)
                                            Pnc = Pu_RectSlab(Sdum, x, PuOld * MyFS, Mnc, 1)
                                        Else
                                            Mnc = Mn_Conc_Rect(Sdum, True, ConcreteCodes(k).Fb, 1)
                                            Pnc = 1.0#
                                        End If

                                        'For Mn to be adequate.
                                        If PuOld >= 0.0# Then
                                            ' As in the bottom metric branch, compression requires
                                            ' Pnc strictly positive.
                                            If Pnc > 0.0# Then
                                                IntPuMu(I) = True
                                            Else
                                                IntPuMu(I) = False
                                            End If
                                        Else
                                            If Pnc < 0.0# Then
                                                IntPuMu(I) = True
                                            Else
                                                IntPuMu(I) = False
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    Pnc = 0.0#
                                    IntPuMu(I) = False
                                End Try
                                Try
                                    ' The ratio here never applies the 4/3 factor, since
                                    ' under-minimum layouts were already rejected.
                                    Bdummy = System.Math.Sqrt(System.Math.Pow(PuOld * MyFS / Pnc, 2) + System.Math.Pow(x / Mnc, 2))
                                Catch ex As Exception
                                    IntPuMu(I) = False
                                    Bdummy = 100000.0#
                                End Try
                                MuPs(I) = Sdum.RStop(0).Ast
                                PuMu(I) = Bdummy
                            End If
                        End If
                    Next J
                Next Am
                'Check the interaction area.
                Fcy = 1000000.0#
                For J = 0 To I
                    If IntPuMu(J) And PuMu(J) <= 1# Then
                        If MuPs(J) < Fcy Then
                            Sdum.RStop(0).R = Rests(J)
                            ' The rounded values are stored, while the comparison keeps the raw
                            ' area.
                            Sdum.RStop(0).Ast = System.Math.Round(MuPs(J), 3)
                            Sdum.RStop(0).N = System.Math.Round(Ps(J), 3)
                            CState = True
                            Fcy = MuPs(J)
                        End If
                    End If
                Next J

                'Increase the thickness of the slab/wall
                If Not CState And IncreaseThickness Then
                    ' The thickness limit and step are compared in converted units.
                    If Sdum.H < DmaxNew Then
                        Sdum.H += DSslabNew
                        GoTo Iterate
                    End If
                End If

                Try
                    ' The copy is converted back to project units, and S is overwritten only when
                    ' a layout passed. Conversion or copy errors are shown to the user without
                    ' changing the return value.
                    UnitC = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(0), ModMain.UnitConvert(MyI.UnitSystem - 1))
                    Sdum.ModifyUnits(UnitC, False)
                Catch ex As Exception
                    MsgBox(ex.ToString, , ModMain.MyProgName & ": ERROR CONVERTING UNITS TEMP SLABS")
                End Try

                Try
                    If CState Then Sdum.Copy(S)
                Catch ex As Exception
                    MsgBox(ex.ToString, , ModMain.MyProgName & ": ERROR PASSING PARAMETERS TO PERMANENT SLABS")
                End Try
            End If

        Catch ex As Exception
            ' Any unhandled error shows the message and returns the CState reached so far.
            MsgBox(ex.ToString, , ModMain.MyProgName & ": REDESIGN DIAPHRAGM WALL CONCRETE ERROR")
        End Try
        Return CState
    End Function

End Module
