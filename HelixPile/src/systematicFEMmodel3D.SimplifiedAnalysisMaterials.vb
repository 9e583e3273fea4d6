' Writes one material definition line to an open text stream for the soil layer
' `project.Soils(id)`, labelled with the material number `i`. The soil type, the model index and
' the `FE_HardeningSoil_Solution` setting choose the keyword: MohrCoulombSmoothOpt,
' HardeningSmoothOpt, HardeningSmallOpt or HoekBrown. Cohesion and angle values shared by several
' branches are computed once at the start, then each branch writes its parameters space-separated.
' Every line except HoekBrown ends with "drained" or "undrained". Undrained lines also append the
' bulk value `Kund`.
Imports HelixPile.frmMain

Partial Friend Class systematicFEMmodel3D

    ''' <summary>
    ''' `id` indexes `project.Soils`, and `outputfile` must already be open for writing. Nothing is
    ''' written when no branch matches, for example when `Model` is outside 0 to 3 outside the
    ''' HoekBrown case, or when `Model` is 1 and `FE_HardeningSoil_Solution` is not 0, 1 or 2.
    ''' </summary>
    Sub simplifiedAnalysisCorellatedMaterials(ByVal i As Integer, ByVal id As Integer, ByVal outputfile As System.IO.StreamWriter)
        ' Used only by the `FE_HardeningSoil_Solution` 0 paths. There the stiffness is written as
        ' E*2*0.85 = 1.7E in all three stiffness slots, so E = 20000 becomes 34000.
        Dim coeffEh As Double = 0.85
        ' Stays 0 unless `UseMinimumCohesion` is set, so by default `Math.Max` below leaves the
        ' layer cohesion unchanged.
        Dim Cmin As Double = 0
        If project.FEM3D_modelproperties.UseMinimumCohesion = True Then
            Cmin = project.FEM3D_modelproperties.MinCohesion
        End If
        'properties of rigid; chosen material properties in order to speed up calculations
        Dim phi As Double = Math.Min(Math.Max(5.0, project.Soils(id).yAngle), project.Soils(id).FR)
        ' The line above sets `phi` to `yAngle` raised to at least 5 and then capped at `FR`:
        ' `yAngle` 2 with `FR` 30 gives 5, and `yAngle` 40 with `FR` 30 gives 30. If `FR` is below
        ' 5, `phi` equals `FR`. Here `c` is the layer cohesion floored at `Cmin` and scaled by
        ' `ConvC`, so c = 0, Cmin = 1 and ConvC = 1 give 1.
        Dim c As Double = Math.Max(project.Soils(id).c, Cmin) * project.GeneralInfo.ConvC

        ' SoilType 0. For Models 0 and 2 the MohrCoulombSmoothOpt line writes E in all three
        ' stiffness slots and 0.0*m, which is always 0, in the m slot. Poisson's ratio is capped
        ' at 0.495 on every line in this branch.
        If project.Soils(id).SoilType = 0 Then
            'sand
            If project.Soils(id).Model = 0 Or project.Soils(id).Model = 2 Then
                'Mohr-coulomb
                outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & 0.0 * project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & c & " " & project.Soils(id).FR & " " & phi & " " & project.Soils(id).RFhs & " drained ")

            ElseIf project.Soils(id).Model = 1 Then
                'hardening soil

                If project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 0 Then
                    'classical HS with nonlinear


                    outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E * 2 * coeffEh & " " & project.Soils(id).E * 2 * coeffEh & _
                                         " " & project.Soils(id).E * 2 * coeffEh & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                         Math.Min(0.495, project.Soils(id).v) & " " & Math.Max(project.Soils(id).c, Cmin) * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & phi & " " & _
                                         project.Soils(id).RFhs & " drained ")

                ElseIf project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 1 Then
                    'limit curve for hardening model not considering extensions of stres-strain 
                    phi = Math.Min(Math.Max(5.0, project.Soils(id).yAngle), project.Soils(id).FR)

                    ' HardeningSmoothOpt fields are E, E, rEur*E, m, Pref, capped v, c, FR, phi
                    ' and RFhs. With rEur 3 and E 20000 the third value is 60000. Solution 1
                    ' recomputes `phi` with the same floor of 5 used at the start, so `phi` is
                    ' unchanged here.
                    outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & _
                                         " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                         Math.Min(0.495, project.Soils(id).v) & " " & c & " " & project.Soils(id).FR & " " & phi & " " & _
                                         project.Soils(id).RFhs & " drained ")
                ElseIf project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 2 Then
                    'limit curve for hardening model not considering extensions of stres-strain 
                    phi = Math.Min(Math.Max(10.0, project.Soils(id).yAngle), project.Soils(id).FR)

                    ' Solution 2 writes the same fields as solution 1 but raises the `phi` floor
                    ' to 10. `yAngle` 6 with `FR` 30 gives 10 here, against 6 under solution 1.
                    outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & _
                                         " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                         Math.Min(0.495, project.Soils(id).v) & " " & c & " " & project.Soils(id).FR & " " & phi & " " & _
                                         project.Soils(id).RFhs & " drained ")
                End If

            ElseIf project.Soils(id).Model = 3 Then
                'Hardening small strains
                phi = Math.Min(Math.Max(10.0, project.Soils(id).yAngle), project.Soils(id).FR)
                ' HardeningSmallOpt fields are E, rEur*E, Go, g70, m, Pref, capped v, c, FR, phi
                ' and RFhs. This is the only keyword that carries `Go` and `g70`, and `phi` was
                ' just floored at 10.
                outputfile.WriteLine("HardeningSmallOpt " & i & " " & project.Soils(id).E & _
                                    " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).Go & " " & _
                                    project.Soils(id).g70 & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                    Math.Min(0.495, project.Soils(id).v) & " " & c & " " & project.Soils(id).FR & " " & phi & " " & _
                                    project.Soils(id).RFhs & " drained ")
            End If
        ElseIf project.Soils(id).SoilType = 1 Then
            'clay soils

            If project.Soils(id).IsUndrained = True Then
                ' Both values use v capped at 0.495, which keeps 1 - 2v at least 0.01 so the
                ' division stays finite. `Kund`, on the next line, is 300*(0.499 - capped
                ' v)*Eodom/(1 + v), where the denominator uses the uncapped v. For E = 10000 and v
                ' = 0.3: Eodom = 10000/3/0.4 = 8333.3 and Kund = 300*0.199*8333.3/1.3 ≈ 382692. At
                ' v ≥ 0.495 the factor 300*0.004 = 1.2 applies.
                Dim Eodom As Double = project.Soils(id).E / 3 / (1 - 2 * Math.Min(0.495, project.Soils(id).v))
                'undrained cohesive materials
                Dim Kund As Double = 300 * (0.499 - Math.Min(0.495, project.Soils(id).v)) * Eodom / (1 + project.Soils(id).v)
                ' `cu`, `phiu` and `phiunhs` take the slots that c, FR and phi fill in drained
                ' lines. If `UnDrainedType` is neither 0 nor 1, they keep the Double default of 0.
                Dim cu As Double
                Dim phiu As Double 'phiu is used for hardening soil
                Dim phiunhs As Double  'phiu is used for hardening soil
                If project.Soils(id).UnDrainedType = 0 Then
                    ' Type 0 uses the layer cohesion scaled by `ConvC` but not floored at `Cmin`,
                    ' unlike `c` above. The layer `FR` is used as is, and `phi` is the clamped
                    ' angle from the start of the method.
                    cu = project.Soils(id).c * project.GeneralInfo.ConvC
                    phiu = project.Soils(id).FR
                    phiunhs = phi
                ElseIf project.Soils(id).UnDrainedType = 1 Then
                    ' Type 1 writes `Su` scaled by `ConvC` as the strength and fixes both angles
                    ' at 0.1.
                    cu = project.Soils(id).Su * project.GeneralInfo.ConvC
                    phiu = 0.1
                    phiunhs = 0.1
                End If

                ' Same field layout as the drained Mohr-Coulomb line, with `cu`, `phiu` and
                ' `phiunhs` in the strength slots and `Kund` written after "undrained".
                If project.Soils(id).Model = 0 Or project.Soils(id).Model = 2 Then
                    outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & 0.0 * project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & cu & " " & phiu & " " & phiunhs & " " & project.Soils(id).RFhs & " undrained " & Kund)

                ElseIf project.Soils(id).Model = 1 Then
                    ' Solution 0 again writes 1.7E three times, but here the real m is written
                    ' rather than 0.
                    If project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 0 Then
                        'classical HS with nonlinear
                        outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E * 2 * coeffEh & " " & project.Soils(id).E * 2 * coeffEh & _
                        " " & project.Soils(id).E * 2 * coeffEh & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                        Math.Min(0.495, project.Soils(id).v) & " " & cu & " " & phiu & " " & phiunhs & " " & _
                        project.Soils(id).RFhs & " undrained " & Kund)

                    ElseIf project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 1 Then
                        ' Solutions 1 and 2 write identical lines in this branch. `phi` is not
                        ' recomputed, so the angle comes from `phiunhs`: the floor-5 `phi` or 0.1.
                        outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & _
                                         " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                         Math.Min(0.495, project.Soils(id).v) & " " & cu & " " & phiu & " " & phiunhs & " " & _
                                         project.Soils(id).RFhs & " undrained " & Kund)
                    ElseIf project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 2 Then
                        ' Identical to the solution 1 line above.
                        outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & _
                                             " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                             Math.Min(0.495, project.Soils(id).v) & " " & cu & " " & phiu & " " & phiunhs & " " & _
                                             project.Soils(id).RFhs & " undrained " & Kund)
                    End If
                ElseIf project.Soils(id).Model = 3 Then
                    'Hardening small strains
                    outputfile.WriteLine("HardeningSmallOpt " & i & " " & project.Soils(id).E & _
                                        " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).Go & " " & _
                                        project.Soils(id).g70 & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                        Math.Min(0.495, project.Soils(id).v) & " " & cu & " " & phiu & " " & phiunhs & " " & _
                                        project.Soils(id).RFhs & " undrained " & Kund)

                End If
            Else
                'undrained analysis with total stress analysis
                'special section in order to obtain the K from the effecive Poisson's ratio
                Dim Eodom As Double = project.Soils(id).E / 3 / (1 - 2 * Math.Min(0.495, project.Soils(id).v))

                ' Same `Kund` formula as the undrained branch. Here, when `IsUndrained` is false,
                ' the lines carry the floored `c`, `FR` and `phi`, yet still end with "undrained"
                ' and `Kund`.
                Dim Kund As Double = 300 * (0.499 - Math.Min(0.495, project.Soils(id).v)) * Eodom / (1 + project.Soils(id).v)

                ' Same values as the sand Mohr-Coulomb line apart from the "undrained" tag and the
                ' appended `Kund`.
                If project.Soils(id).Model = 0 Or project.Soils(id).Model = 2 Then
                    outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & 0.0 * project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & c & " " & project.Soils(id).FR & " " & phi & " " & project.Soils(id).RFhs & " undrained " & Kund)

                ElseIf project.Soils(id).Model = 1 Then
                    ' The inline expression `Math.Max(c, Cmin)*ConvC` equals `c` computed at the
                    ' start.
                    If project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 0 Then
                        'classical HS with nonlinear
                        outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E * 2 * coeffEh & " " & project.Soils(id).E * 2 * coeffEh & _
                        " " & project.Soils(id).E * 2 * coeffEh & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                        Math.Min(0.495, project.Soils(id).v) & " " & _
                        Math.Max(project.Soils(id).c, Cmin) * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & phi & " " & _
                        project.Soils(id).RFhs & " undrained " & Kund)

                    ElseIf project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 1 Then
                        'limit curve for hardening model not considering extensions of stres-strain 
                        phi = Math.Min(Math.Max(5.0, project.Soils(id).yAngle), project.Soils(id).FR)
                        ' `phi` floor of 5, so the angle matches the one computed at the start.
                        outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & _
                                             " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                             Math.Min(0.495, project.Soils(id).v) & " " & _
                                             Math.Max(project.Soils(id).c, Cmin) * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & phi & " " & _
                                             project.Soils(id).RFhs & " undrained " & Kund)
                    ElseIf project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 2 Then
                        'limit curve for hardening model not considering extensions of stres-strain 
                        phi = Math.Min(Math.Max(10.0, project.Soils(id).yAngle), project.Soils(id).FR)
                        ' `phi` floor of 10. This is the only difference from the solution 1 line.
                        outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & _
                                             " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                             Math.Min(0.495, project.Soils(id).v) & " " & _
                                             Math.Max(project.Soils(id).c, Cmin) * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & phi & " " & _
                                             project.Soils(id).RFhs & " undrained " & Kund)
                    End If
                ElseIf project.Soils(id).Model = 3 Then
                    'Hardening small strains
                    phi = Math.Min(Math.Max(10.0, project.Soils(id).yAngle), project.Soils(id).FR)
                    ' Small-strain line with `phi` floored at 10 and the effective strength
                    ' values, followed by `Kund`.
                    outputfile.WriteLine("HardeningSmallOpt " & i & " " & project.Soils(id).E & _
                                        " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).Go & " " & _
                                        project.Soils(id).g70 & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                        Math.Min(0.495, project.Soils(id).v) & " " & _
                                        Math.Max(project.Soils(id).c, Cmin) * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & phi & " " & _
                                        project.Soils(id).RFhs & " undrained " & Kund)
                End If
            End If
        ElseIf project.Soils(id).SoilType = 5 AndAlso project.Soils(id).Model = 4 Then

            ' Reached only for SoilType 5 with Model 4. Any other SoilType 5 layer falls to the
            ' final Else. `mb` = 0.5 + (exp(-GSI/15) - exp(-20/3))/6. GSI 100 gives 0.5, and GSI
            ' 50 gives 0.5 + (0.03567 - 0.00127)/6 ≈ 0.5057.
            Dim mb As Double = 0.5 + 1 / 6 * (Math.Exp(-project.Soils(id).GSI / 15) - Math.Exp(-20 / 3))
            ' `sb` = exp((GSI - 100)/(9 - 3*Dhb)). GSI 100 gives 1, and GSI 50 with Dhb 0 gives
            ' exp(-5.556) ≈ 0.00387.
            Dim sb As Double = Math.Exp((project.Soils(id).GSI - 100) / (9 - 3 * project.Soils(id).Dhb))
            ' `ab` = mi*exp((GSI - 100)/(28 - 14*Dhb)). GSI 100 gives mi, and GSI 50 with Dhb 0
            ' gives about 0.168*mi.
            Dim ab As Double = project.Soils(id).mi * Math.Exp((project.Soils(id).GSI - 100) / (28 - 14 * project.Soils(id).Dhb))
            ' `sci` is copied from the layer unchanged.
            Dim sci As Double = project.Soils(id).sci
            ' Unlike the other keywords, this line writes v without the 0.495 cap, writes no
            ' cohesion, uses `phi` from the start, and is always "drained" with no `Kund`.
            outputfile.WriteLine("HoekBrown " & i & " " & project.Soils(id).E & " " & project.Soils(id).v & " " & mb & " " & sb & " " & ab & " " & sci & " " & phi & " drained ")

        Else
            'other materials
            If project.Soils(id).Model = 0 Or project.Soils(id).Model = 2 Then
                ' Reached for any SoilType other than 0 and 1, and for SoilType 5 without Model 4.
                ' Models 0 and 2 write the same drained Mohr-Coulomb line as sand.
                outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & 0.0 * project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & c & " " & project.Soils(id).FR & " " & phi & " " & project.Soils(id).RFhs & " drained ")

            ElseIf project.Soils(id).Model = 1 Then
                ' Unlike the sand branch, solutions 1 and 2 here leave `phi` at its floor-5 value,
                ' so both write identical lines. Solution 0 writes the 1.7E stiffness.
                If project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 0 Then
                    'classical HS with nonlinear
                    outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E * 2 * coeffEh & " " & project.Soils(id).E * 2 * coeffEh & _
                    " " & project.Soils(id).E * 2 * coeffEh & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                    Math.Min(0.495, project.Soils(id).v) & " " & _
                    c & " " & project.Soils(id).FR & " " & phi & " " & _
                    project.Soils(id).RFhs & " drained ")

                ElseIf project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 1 Then
                    'limit curve for hardening model not considering extensions of stres-strain 
                    outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & _
                                         " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                         Math.Min(0.495, project.Soils(id).v) & " " & _
                                        c & " " & project.Soils(id).FR & " " & phi & " " & _
                                        project.Soils(id).RFhs & " drained ")
                ElseIf project.FEM3D_modelproperties.FE_HardeningSoil_Solution = 2 Then
                    'limit curve for hardening model not considering extensions of stres-strain 
                    outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & _
                                         " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                         Math.Min(0.495, project.Soils(id).v) & " " & _
                                        c & " " & project.Soils(id).FR & " " & phi & " " & _
                                        project.Soils(id).RFhs & " drained ")
                End If
            ElseIf project.Soils(id).Model = 3 Then
                'Hardening small strains
                phi = Math.Min(Math.Max(10.0, project.Soils(id).yAngle), project.Soils(id).FR)
                ' Only the small-strain path in this branch raises the `phi` floor to 10 before
                ' writing the drained HardeningSmallOpt line.
                outputfile.WriteLine("HardeningSmallOpt " & i & " " & project.Soils(id).E & _
                                    " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).Go & " " & _
                                    project.Soils(id).g70 & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & _
                                    Math.Min(0.495, project.Soils(id).v) & " " & _
                                    c & " " & project.Soils(id).FR & " " & phi & " " & _
                                    project.Soils(id).RFhs & " drained ")
            End If

        End If
    End Sub

End Class
