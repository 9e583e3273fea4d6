' Writes one text line per soil material, choosing a keyword and a space-separated parameter list
' from the soil's FEMmodel code and its drained or undrained setting. userDefinedMaterials reads
' every value from project.Soils(id), tags the line with the caller's material number i, and
' writes it to the caller's StreamWriter, so it must be called while that writer is open. Two
' derived values, yAngle and HSSat, are computed once up front and shared by the branches. Codes 8
' to 10 hand off to separate handlers along with HSSat, and a code outside 0 to 10 writes nothing.
Partial Class systematicFEMmodel3D

    Public Sub userDefinedMaterials(i As Integer, id As Integer, outputfile As System.IO.StreamWriter)

        'material parameters:
        Dim Fc As Double = 0.85
        ' yAngle is first raised to at least 5 and then capped at FR, so the cap wins when FR is
        ' below 5: yAngle 2 with FR 30 gives 5, yAngle 40 gives 30, and FR 3 gives 3.
        Dim yAngle As Double = Math.Min(Math.Max(5, project.Soils(id).yAngle), project.Soils(id).FR)


        ' Poisson's ratio is capped at 0.495 so that 1 - 2v stays at least 0.01 and positive. With
        ' E = 30000 and v = 0.3, Gur = 30000 / 3 / 0.4 = 25000.
        Dim Gur = project.Soils(id).E / 3 / (1 - 2 * Math.Min(0.495, project.Soils(id).v))
        ' The same cap keeps 0.499 - v at no less than 0.004, so HSSat stays positive, while the
        ' (1 + v) divisor uses the uncapped ratio. With E = 30000 and v = 0.3, HSSat = 300 × 0.199
        ' × 25000 / 1.3 ≈ 1148077. Only undrained lines in codes 0 to 7 append it, and codes 8 to
        ' 10 receive it as an argument.
        Dim HSSat As Double = 300 * (0.499 - Math.Min(0.495, project.Soils(id).v)) * Gur / (1 + project.Soils(id).v)


        ' Each line starts with a keyword and i. Numbers become text through & concatenation, so
        ' their format follows the current culture.
        Select Case project.Soils(id).FEMmodel

            ' All three stiffness fields carry E, and the m field is forced to zero by 0 * m.
            Case 0 'Mohr-Coulomb
                If project.Soils(id).IsUndrained Then
                    ' UnDrainedType 1 writes Su × ConvC as the strength and 0.1 in the two angle
                    ' fields, while UnDrainedType 0 keeps c, FR and yAngle. Any other
                    ' UnDrainedType writes no line in codes 0 to 2.
                    If project.Soils(id).UnDrainedType = 1 Then ' all in kN,m
                        outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & 0 * project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).Su * project.GeneralInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & project.Soils(id).RFhs & " undrained " & HSSat)

                    ElseIf project.Soils(id).UnDrainedType = 0 Then
                        outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & 0 * project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " " & project.Soils(id).RFhs & " undrained " & HSSat)
                    End If
                Else ' drained
                    ' Drained lines end at the drained token and carry no HSSat value.
                    outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & project.Soils(id).E & " " & 0 * project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " " & project.Soils(id).RFhs & " drained ")

                End If

            ' Shares the MohrCoulombSmoothOpt keyword with code 0 but scales each stiffness by 2 ×
            ' Fc = 1.7, so E = 10000 is written as 17000. It also passes m unchanged instead of
            ' zero.
            Case 1 'Soft-Soil Model
                If project.Soils(id).IsUndrained Then

                    If project.Soils(id).UnDrainedType = 1 Then ' All in kN,m
                        outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E * 2 * Fc & " " & project.Soils(id).E * 2 * Fc & " " & project.Soils(id).E * 2 * Fc & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).Su * project.GeneralInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & project.Soils(id).RFhs & " undrained " & HSSat)

                    ElseIf project.Soils(id).UnDrainedType = 0 Then
                        outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E * 2 * Fc & " " & project.Soils(id).E * 2 * Fc & " " & project.Soils(id).E * 2 * Fc & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " " & project.Soils(id).RFhs & " undrained " & HSSat)
                    End If
                Else ' drained
                    outputfile.WriteLine("MohrCoulombSmoothOpt " & i & " " & project.Soils(id).E * 2 * Fc & " " & project.Soils(id).E * 2 * Fc & " " & project.Soils(id).E * 2 * Fc & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " " & project.Soils(id).RFhs & " drained ")
                End If

            ' Writes E, Eoed and the stiffness rEur × E; for example, rEur = 3 with E = 20000
            ' gives 60000.
            Case 2
                If project.Soils(id).IsUndrained Then
                    If project.Soils(id).UnDrainedType = 1 Then ' All kN,m
                        outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).Eoed & " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).Su * project.GeneralInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & project.Soils(id).RFhs & " undrained " & HSSat)

                    ElseIf project.Soils(id).UnDrainedType = 0 Then
                        outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).Eoed & " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " " & project.Soils(id).RFhs & " undrained " & HSSat)
                    End If
                Else ' drained
                    outputfile.WriteLine("HardeningSmoothOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).Eoed & " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " " & project.Soils(id).RFhs & " drained ")
                End If

            ' Writes Go and g70 after the two stiffnesses instead of Eoed. There is no
            ' UnDrainedType split, so undrained input always uses Su and the two 0.1 values.
            Case 3
                If project.Soils(id).IsUndrained Then
                    outputfile.WriteLine("HardeningSmallOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).Go & " " & project.Soils(id).g70 & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).Su * project.GeneralInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & project.Soils(id).RFhs & " undrained " & HSSat)

                Else ' drained
                    outputfile.WriteLine("HardeningSmallOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).Go & " " & project.Soils(id).g70 & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " " & project.Soils(id).RFhs & " drained ")
                End If

            ' Always written as drained, with no RFhs field and with v not capped at 0.495.
            Case 4 'Hoek-Brown
                ' GSI = 100 gives Em = 0.5, mb = mi and s = 1, because every exponent becomes
                ' zero.
                Dim Em As Double = 0.5 + 1 / 6 * (Math.Exp(-project.Soils(id).GSI / 15) - Math.Exp(-100 / 15))
                ' For GSI = 50 and Dhb = 0, mb = mi × e^(-50/28) ≈ 0.168 × mi, s = e^(-50/9) ≈
                ' 0.0039, and Em ≈ 0.5 + (0.0357 - 0.0013) / 6 ≈ 0.506. For Dhb below 2, a larger
                ' Dhb shrinks both divisors, so mb and s fall faster as GSI drops below 100.
                Dim mb As Double = project.Soils(id).mi * Math.Exp((project.Soils(id).GSI - 100) / (28 - 14 * project.Soils(id).Dhb))
                Dim s As Double = Math.Exp((project.Soils(id).GSI - 100) / (9 - 3 * project.Soils(id).Dhb))
                outputfile.WriteLine("HoekBrown " & i & " " & project.Soils(id).E & " " & project.Soils(id).v & " " & Em & " " & mb & " " & s & " " & project.Soils(id).sci & " " & yAngle & " drained ")

            ' Drucker-Prager lines carry no m, Pref or RFhs field, and the undrained form ends
            ' with HSSat followed by a trailing 0.
            Case 5 'Drucker-Prager
                If project.Soils(id).IsUndrained Then
                    outputfile.WriteLine("DruckerPragerOpt " & i & " " & project.Soils(id).E & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).Su * project.GeneralInfo.ConvC & " " & 0.1 & " " & 0.1 & " undrained " & HSSat & " " & 0)

                Else ' drained
                    outputfile.WriteLine("DruckerPragerOpt " & i & " " & project.Soils(id).E & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " drained ")

                End If

            ' Uses the same field order as code 2 but has no UnDrainedType split, so undrained
            ' input always writes Su and the two 0.1 values.
            Case 6 'Matsuoka-Nakai Hardening model
                If project.Soils(id).IsUndrained Then
                    outputfile.WriteLine("HardeningMatsuokaOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).Eoed & " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).Su * project.GeneralInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & project.Soils(id).RFhs & " undrained " & HSSat)

                Else ' drained
                    outputfile.WriteLine("HardeningMatsuokaOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).Eoed & " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " " & project.Soils(id).RFhs & " drained ")

                End If

            ' Follows code 6 without the Eoed field: E, rEur × E, then m and Pref.
            Case 7
                If project.Soils(id).IsUndrained Then
                    outputfile.WriteLine("HardeningOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).Su * project.GeneralInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & project.Soils(id).RFhs & " undrained " & HSSat)

                Else ' drained
                    outputfile.WriteLine("HardeningOpt " & i & " " & project.Soils(id).E & " " & project.Soils(id).rEur * project.Soils(id).E & " " & project.Soils(id).m & " " & project.Soils(id).Pref & " " & Math.Min(0.495, project.Soils(id).v) & " " & project.Soils(id).c * project.GeneralInfo.ConvC & " " & project.Soils(id).FR & " " & yAngle & " " & project.Soils(id).RFhs & " drained ")

                End If

            ' Codes 8 to 10 receive the precomputed HSSat and the soil record itself, alongside i,
            ' id and the open writer.
            Case 8
                'Bounding surface model 
                HandleBoundingSurfaceModel(i, id, outputfile, HSSat, project.Soils(id))

            Case 9
                'NorSand model
                HandleNorSandModel(i, id, outputfile, HSSat, project.Soils(id))

            Case 10
                'Combined model
                HandleCombinedModel(i, id, outputfile, HSSat, project.Soils(id))

        End Select

    End Sub


End Class
