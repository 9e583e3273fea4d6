' Checks the concrete hoop stresses of a wall against allowable compression and tension stresses
' at each elevation for one load case column, and adds the working steps to that elevation's
' report. The allowable stresses come from the wall's concrete strength, a unit factor, the code's
' strength factors (or 1/gConc when the code uses gamma) and the safety factor FS. Each
' elevation's ratio is merged into the stored stress ratio from earlier checks by taking the
' larger value, and the global maximum STRmax is raised to match. The report array is resized
' first if its row count does not match the hoop force rows.
Imports HelixPile.Mod_Math

Partial Module MOD_Walls
    ''' <summary>
    ''' MyN selects the column in the HoopI, HoopJ, StressCheck and MyXML arrays, so every read and
    ''' write in this routine affects only that column.
    ''' </summary>
    Public Sub HoopCheck_PassStressToCombinedRatios(ByRef W As MOD_WallResults.WallResults,
                                             ByRef MyN As Integer,
                                             ByRef C As MOD_ConcreteCode.ConcreteCode,
                                             ByRef FS As Double,
                                             ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef MyL As Double,
                                             ByRef Wsec As MOD_Walls.Wall,
                                             ByRef Wi As MOD_WallResults.WallInstance)

        ' Walls of type 1 are left untouched, so their earlier ratios and reports stay as they
        ' were.
        If Wsec.WallType = 1 Then Exit Sub
        Dim T As Double = Wsec.W
        ' A zero or negative thickness would make the stress division below meaningless, so the
        ' routine returns before changing anything.
        If T <= 0 Then Exit Sub
        Dim v1 As Integer
        Dim SC1 As Double
        Dim SC2 As Double
        Dim Fc As Double = Wsec.Fc
        ' FcTP is a percentage of Fc, so FcTP = 10 with Fc = 4 gives a base tension strength of
        ' 0.4.
        Dim FcT As Double = Wsec.Fc * Wsec.FcTP / 100

        Dim Dim1F As Double = 1
        ' Dim1F moves the strength into the units of the analysis stresses. For unit system 1 it
        ' is 144, and for any other system it is the project's ConvE factor.
        If MyI.UnitSystem = 1 Then
            Dim1F = 144 'convert ksi to ksf
        Else
            Dim1F = MyI.ConvE
        End If

        Dim Fc_Plain As Double = C.Fc_Plain
        Dim Fa As Double = C.Fa
        ' When the code uses gamma, both strength factors become 1/gConc. This replaces the
        ' separate plain and tension factors.
        If C.UsesGamma Then
            Fc_Plain = 1 / C.gConc
            Fa = 1 / C.gConc
        End If

        ' With hypothetical values Fc = 4, Dim1F = 144, Fc_Plain = 0.6 and FS = 2, the allowable
        ' compression is 4 * 144 * 0.6 / 2 = 172.8. Fc and FcT are overwritten here and hold
        ' allowable stresses from this point on.
        Fc *= Dim1F * Fc_Plain / FS
        FcT *= Dim1F * Fa / FS

        Dim StressCheck As Double   'stress changes for this check
        Dim v2 As Integer

        ' Results are appended only when MyXML already has one row per hoop force row. Otherwise
        ' the other branch resizes it first.
        v2 = W.RES.MyXML.GetUpperBound(0)   'if a previous check add results then append columns
        If v2 = W.RES.HoopI.GetUpperBound(0) Then
            For v1 = 0 To W.RES.HoopI.GetUpperBound(0)
                ' Each elevation's report gets the elevation, the thickness and the two allowable
                ' stresses before the stress ratios.
                W.RES.MyXML(v1, MyN).Add_SimpleText("Examine hoop stresses and checks at El. " & Math.Round(W.RES.EL(v1), 3) & MyI.UnitL)
                W.RES.MyXML(v1, MyN).Add_SimpleEqual("Equivalent wall hoop thickness T", "hoop", Math.Round(T, 3), MyI.UnitL)
                If C.UsesGamma Then
                    ' The gamma form reports fck divided by FS and gamma_c. The other form reports
                    ' phi times fck divided by FS, using the original code factors rather than the
                    ' converted Fc.
                    W.RES.MyXML(v1, MyN).Add_FractionOneByTwoExtended("Fc", "des.hoop.Comp", "f", "ck", "", "FS", "", "", GREEK_GAMMA, "c", "", Math.Round(Fc, 3), MyI.UnitS, Math.Round(Wsec.Fc * Dim1F, 3), 1, Math.Round(FS, 3), Math.Round(C.gConc, 3), 1, 1)
                    W.RES.MyXML(v1, MyN).Add_FractionOneByTwoExtended("Fc", "des.hoop.Tension", Math.Round(Wsec.FcTP / 100, 3) & "f", "ck", "", "FS", "", "", GREEK_GAMMA, "c", "", Math.Round(FcT, 3), MyI.UnitS, Math.Round(Wsec.FcTP / 100 * Wsec.Fc * Dim1F, 3), 1, Math.Round(FS, 3), Math.Round(C.gConc, 3), 1, 1)
                Else
                    W.RES.MyXML(v1, MyN).Add_FractionTwoByOneExtended("Fc", "des.hoop.Comp", GREEK_PHI, "c.plain", "", "f", "ck", "", "FS", "", "", Math.Round(Fc, 3), MyI.UnitS, Math.Round(C.Fc_Plain, 3), 1, 1, Math.Round(Wsec.Fc * Dim1F, 3), 1, Math.Round(FS, 3))
                    W.RES.MyXML(v1, MyN).Add_FractionTwoByOneExtended("Fc", "des.hoop.Tension", GREEK_PHI, "c.tension", "", Math.Round(Wsec.FcTP / 100, 3) & "f", "ck", "", "FS", "", "", Math.Round(FcT, 3), MyI.UnitS, Math.Round(C.Fa, 3), 1, 1, Math.Round(Wsec.FcTP / 100 * Wsec.Fc * Dim1F, 3), 1, Math.Round(FS, 3))
                End If
                StressCheck = 0
                SC1 = W.RES.HoopI(v1, MyN) / T  'hoop stress from analysis
                SC2 = W.RES.HoopJ(v1, MyN) / T  'hoop stress from analysis
                W.RES.MyXML(v1, MyN).Add_TwoParameterFractionExtended("Hoop stress " & GREEK_Sigma, "hoop.I", "Hoop force", "node.I", "", "T", "hoop", "", Math.Round(SC1, 3), MyI.UnitS, Math.Round(W.RES.HoopI(v1, MyN), 3), 1, 1, Math.Round(T, 3))
                W.RES.MyXML(v1, MyN).Add_TwoParameterFractionExtended("Hoop stress " & GREEK_Sigma, "hoop.J", "Hoop force", "node.J", "", "T", "hoop", "", Math.Round(SC2, 3), MyI.UnitS, Math.Round(W.RES.HoopJ(v1, MyN), 3), 1, 1, Math.Round(T, 3))

                ' A stress of zero or less counts as compression and is measured against Fc, and a
                ' positive stress is measured against FcT. A zero stress gives a ratio of 0.
                If SC1 <= 0 Then    'Is the worst case in compression?
                    StressCheck = Math.Abs(SC1 / Fc)
                    W.RES.MyXML(v1, MyN).Add_TwoParameterFractionExtended("Compression controls RAT", "hoop.I", GREEK_Sigma, "hoop.I", "", "Fc", "des.hoop.Comp", "", Math.Round(StressCheck, 3), " ", Math.Round(SC1, 3), 1, 1, Math.Round(Fc, 3))
                Else
                    StressCheck = Math.Abs(SC1 / FcT)
                    W.RES.MyXML(v1, MyN).Add_TwoParameterFractionExtended("Tension controls RAT", "hoop.I", GREEK_Sigma, "hoop.I", "", "Fc", "des.hoop.Tension", "", Math.Round(StressCheck, 3), " ", Math.Round(SC1, 3), 1, 1, Math.Round(FcT, 3))
                End If


                'Use the least favorable values of SC1 and SC2 to define StressCheck
                If SC2 <= 0 Then    'Is the worst case in compression?
                    StressCheck = Math.Max(StressCheck, Math.Abs(SC2 / Fc))
                Else                'It is in tension
                    StressCheck = Math.Max(StressCheck, Math.Abs(SC2 / FcT))
                End If
                ' The earlier ratio is reported before it is overwritten, so this line must stay
                ' ahead of the update two lines below.
                W.RES.MyXML(v1, MyN).Add_SimpleEqual("Stress check due to bending check RAT", "M-N", Math.Round(W.RES.StressCheck(v1, MyN), 3), " from previous checks")
                ' The controlling note appears only when the hoop ratio is strictly larger than
                ' the earlier one, so a tie leaves the earlier check as controlling.
                If StressCheck > W.RES.StressCheck(v1, MyN) Then W.RES.MyXML(v1, MyN).Add_SimpleText("Therefore, hoop stress check controls.")
                ' The stored ratio can only increase, so repeated calls never lower a result from
                ' an earlier check.
                W.RES.StressCheck(v1, MyN) = Math.Max(W.RES.StressCheck(v1, MyN), StressCheck)    'Report max stress check RAT
                ' STRmax keeps the largest ratio seen across all elevations and all calls that
                ' share these results.
                W.RES.STRmax = Math.Max(W.RES.STRmax, W.RES.StressCheck(v1, MyN))   'this load case is greater than other load case results
            Next v1
        Else        'we need to add elements to the xml array
            ' The report array is resized to the hoop force row count, keeping any entries it
            ' already has, so the loop below can index every elevation.
            MOD_XmlResults.MyXML_Result.RedimPreserveMyXML(W.RES.MyXML, W.RES.HoopI.GetUpperBound(0))
            ' This loop repeats the body of the loop above step for step, so any change to the
            ' checks or the report must be made in both loops.
            For v1 = 0 To W.RES.HoopI.GetUpperBound(0)
                W.RES.MyXML(v1, MyN).Add_SimpleText("Examine hoop stresses and checks at El. " & Math.Round(W.RES.EL(v1), 3) & MyI.UnitL)
                W.RES.MyXML(v1, MyN).Add_SimpleEqual("Equivalent wall hoop thickness T", "hoop", Math.Round(T, 3), MyI.UnitL)
                If C.UsesGamma Then
                    W.RES.MyXML(v1, MyN).Add_FractionOneByTwoExtended("Fc", "des.hoop.Comp", "f", "ck", "", "FS", "", "", GREEK_GAMMA, "c", "", Math.Round(Fc, 3), MyI.UnitS, Math.Round(Wsec.Fc * Dim1F, 3), 1, Math.Round(FS, 3), Math.Round(C.gConc, 3), 1, 1)
                    W.RES.MyXML(v1, MyN).Add_FractionOneByTwoExtended("Fc", "des.hoop.Tension", Math.Round(Wsec.FcTP / 100, 3) & "f", "ck", "", "FS", "", "", GREEK_GAMMA, "c", "", Math.Round(FcT, 3), MyI.UnitS, Math.Round(Wsec.FcTP / 100 * Wsec.Fc * Dim1F, 3), 1, Math.Round(FS, 3), Math.Round(C.gConc, 3), 1, 1)
                Else
                    W.RES.MyXML(v1, MyN).Add_FractionTwoByOneExtended("Fc", "des.hoop.Comp", GREEK_PHI, "c.plain", "", "f", "ck", "", "FS", "", "", Math.Round(Fc, 3), MyI.UnitS, Math.Round(C.Fc_Plain, 3), 1, 1, Math.Round(Wsec.Fc * Dim1F, 3), 1, Math.Round(FS, 3))
                    W.RES.MyXML(v1, MyN).Add_FractionTwoByOneExtended("Fc", "des.hoop.Tension", GREEK_PHI, "c.tension", "", Math.Round(Wsec.FcTP / 100, 3) & "f", "ck", "", "FS", "", "", Math.Round(FcT, 3), MyI.UnitS, Math.Round(C.Fa, 3), 1, 1, Math.Round(Wsec.FcTP / 100 * Wsec.Fc * Dim1F, 3), 1, Math.Round(FS, 3))
                End If
                StressCheck = 0
                SC1 = W.RES.HoopI(v1, MyN) / T  'hoop stress from analysis
                SC2 = W.RES.HoopJ(v1, MyN) / T  'hoop stress from analysis
                W.RES.MyXML(v1, MyN).Add_TwoParameterFractionExtended("Hoop stress " & GREEK_Sigma, "hoop.I", "Hoop force", "node.I", "", "T", "hoop", "", Math.Round(SC1, 3), MyI.UnitS, Math.Round(W.RES.HoopI(v1, MyN), 3), 1, 1, Math.Round(T, 3))
                W.RES.MyXML(v1, MyN).Add_TwoParameterFractionExtended("Hoop stress " & GREEK_Sigma, "hoop.J", "Hoop force", "node.J", "", "T", "hoop", "", Math.Round(SC2, 3), MyI.UnitS, Math.Round(W.RES.HoopJ(v1, MyN), 3), 1, 1, Math.Round(T, 3))

                ' Same sign convention as above: zero or less is checked as compression against
                ' Fc, and a positive stress as tension against FcT.
                If SC1 <= 0 Then    'Is the worst case in compression?
                    StressCheck = Math.Abs(SC1 / Fc)
                    W.RES.MyXML(v1, MyN).Add_TwoParameterFractionExtended("Compression controls RAT", "hoop.I", GREEK_Sigma, "hoop.I", "", "Fc", "des.hoop.Comp", "", Math.Round(StressCheck, 3), " ", Math.Round(SC1, 3), 1, 1, Math.Round(Fc, 3))
                Else
                    StressCheck = Math.Abs(SC1 / FcT)
                    W.RES.MyXML(v1, MyN).Add_TwoParameterFractionExtended("Tension controls RAT", "hoop.I", GREEK_Sigma, "hoop.I", "", "Fc", "des.hoop.Tension", "", Math.Round(StressCheck, 3), " ", Math.Round(SC1, 3), 1, 1, Math.Round(FcT, 3))
                End If


                'Use the least favorable values of SC1 and SC2 to define StressCheck
                If SC2 <= 0 Then    'Is the worst case in compression?
                    StressCheck = Math.Max(StressCheck, Math.Abs(SC2 / Fc))
                Else                'It is in tension
                    StressCheck = Math.Max(StressCheck, Math.Abs(SC2 / FcT))
                End If
                ' The earlier ratio is reported before the update, as in the branch above.
                W.RES.MyXML(v1, MyN).Add_SimpleEqual("Stress check due to bending check RAT", "M-N", Math.Round(W.RES.StressCheck(v1, MyN), 3), " from previous checks")
                If StressCheck > W.RES.StressCheck(v1, MyN) Then W.RES.MyXML(v1, MyN).Add_SimpleText("Therefore, hoop stress check controls.")
                ' The stored ratio keeps the larger of the earlier value and the hoop check value.
                W.RES.StressCheck(v1, MyN) = Math.Max(W.RES.StressCheck(v1, MyN), StressCheck)    'Report max stress check RAT
                ' The global maximum is updated from the merged ratio of each elevation.
                W.RES.STRmax = Math.Max(W.RES.STRmax, W.RES.StressCheck(v1, MyN))   'this load case is greater than other load case results
            Next v1
        End If

    End Sub

End Module
