' Checks a beam's web and flanges where a strut bears on them. Each check uses allowable-stress
' (ASD) or factored (LRFD) equations and produces StiffenerEquationResult records that say whether
' stiffeners are needed and how much force they must carry. Most checks choose one case of a pair
' from the strut location option, strut alignment and strut distance along the beam. They fill the
' chosen result and set StiffenersRequired to -1 on the other, with 0 meaning it passes and 1
' meaning a stiffener is needed. DesignLRFD runs end plate design, then angle design or a weld
' check, then appends each LRFD result to RES.STIFFEQ, and calls stiffener design last.
Partial Module MOD_SteelConnectionCalculator
    Partial Public Class SteelConnectionCalculator

        ''' <summary>
        ''' Checks web yielding and returns K1-2 then K1-3. Only one of the two is evaluated, and
        ''' the other is marked -1. The check compares a bearing stress built from the larger force
        ''' magnitude against 0.66 Fy.
        ''' </summary>
        Public Function ASDEquationK1_2_3(ByRef C As SteelConnection, MyPComp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults) As List(Of StiffenerEquationResult)
            Dim PA As Double
            Dim R As Double
            Dim K2_3 As StiffenerEquationResult = New StiffenerEquationResult(2)
            Dim K3_3 As StiffenerEquationResult = New StiffenerEquationResult(3)
            K2_3.EquationName = "ASD K1-2"
            K3_3.EquationName = "ASD K1-3"
            K2_3.StiffenerForceReqT = 0.0#
            K2_3.StiffenerForceReqC = 0.0#
            K3_3.StiffenerForceReqT = 0.0#
            K3_3.StiffenerForceReqC = 0.0#
            K2_3.StiffenersRequired = 0
            K3_3.StiffenersRequired = 0

            ' Chooses the case. Option 2, and any option other than 1 or 3, falls into caseA.
            ' Option 1 goes to caseB. Option 3 goes to caseB unless XstrutLocation exceeds beam
            ' depth plus half the strut size, where PA briefly holds that half-size. Example:
            ' alignment A, Strut.D = 10, Beam.D = 20, so the limit is 25, and XstrutLocation = 24
            ' takes caseB.
            If Not C.StrutLocationOption = 2 Then
                If C.StrutLocationOption = 1 Then GoTo caseB
                If C.StrutAlignment = StrutAlignments.A Then PA = C.Strut.D / 2
                If C.StrutAlignment = StrutAlignments.B Then PA = C.Strut.bf / 2
                If C.StrutLocationOption = 3 AndAlso Not C.XstrutLocation > C.Beam.D + PA Then GoTo caseB
            End If
caseA:


            ' R is a stress, not a force. Example: tw = 0.5, Nbear = 4 and k = 1 give 0.5 × 9 =
            ' 4.5. A force of 150 then gives R = 33.3, which is above 0.66 × 50 = 33 for Fy = 50.
            R = Math.Max(Math.Abs(MyPComp), Math.Abs(MyPtension)) / (C.Beam.tw * (RES.Nbear + 5 * C.Beam.k))
            K2_3.ResistanceProvided = R
            If R > 0.66 * C.Beam.Fy Then
                K2_3.StiffenersRequired = 1
                ' PA is reused here as the allowable force, 148.5 in the example above, so the
                ' stiffener carries the excess of 1.5. Tension counts only when MyPtension is
                ' negative, while any nonzero compression counts by magnitude.
                PA = 0.66 * C.Beam.Fy * C.Beam.tw * (RES.Nbear + 5 * C.Beam.k)
                If MyPtension < 0.0# And Math.Abs(MyPtension) > PA Then
                    K2_3.StiffenerForceReqT = Math.Abs(MyPtension) - PA
                End If
                If Not MyPComp = 0.0# And Math.Abs(MyPComp) > PA Then
                    K2_3.StiffenerForceReqC = Math.Abs(MyPComp) - PA
                End If
            End If
            ' Marks the unused end-region case and jumps past caseB, so only K1-2 carries a
            ' verdict.
            K3_3.StiffenersRequired = -1
            GoTo ProcessEqB
caseB:

            R = Math.Max(Math.Abs(MyPComp), Math.Abs(MyPtension)) / (C.Beam.tw * (RES.Nbear + 2.5 * C.Beam.k))
            K3_3.ResistanceProvided = R
            If R > 0.66 * C.Beam.Fy Then
                K3_3.StiffenersRequired = 1
                PA = 0.66 * C.Beam.Fy * C.Beam.tw * (RES.Nbear + 2.5 * C.Beam.k)
                If MyPtension < 0.0# And Math.Abs(MyPtension) > PA Then
                    K3_3.StiffenerForceReqT = Math.Abs(MyPtension) - PA
                End If

                If Not MyPComp = 0.0# And Math.Abs(MyPComp) > PA Then
                    K3_3.StiffenerForceReqC = Math.Abs(MyPComp) - PA
                End If

            End If
            K2_3.StiffenersRequired = -1
ProcessEqB:


            Return New List(Of StiffenerEquationResult) From {K2_3, K3_3}

        End Function

        ''' <summary>
        ''' Checks web crippling under compression and returns K1-4 then K1-5. A negative
        ''' compression marks both results -1 and skips all checks.
        ''' </summary>
        Public Function ASDEquationK1_4_5(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults) As List(Of StiffenerEquationResult)
            'K1-4
            Dim PA As Double
            Dim R As Double

            Dim K4_4 As StiffenerEquationResult = New StiffenerEquationResult(4)
            Dim K5_4 As StiffenerEquationResult = New StiffenerEquationResult(5)

            K4_4.EquationName = "ASD K1-4"
            K5_4.EquationName = "ASD K1-5"
            K4_4.StiffenersRequired = 0
            K5_4.StiffenersRequired = 0

            If MyPcomp < 0.0# Then
                K4_4.StiffenersRequired = -1
                K5_4.StiffenersRequired = -1
                GoTo ProcessEqB
            End If

            If Not C.StrutLocationOption = 2 Then
                If C.StrutLocationOption = 1 Then GoTo caseB
                If C.StrutAlignment = StrutAlignments.A Then PA = C.Strut.D / 2
                If C.StrutAlignment = StrutAlignments.B Then PA = C.Strut.bf / 2
                ' Uses the same case selection as K1-2/K1-3, except that option 3 compares
                ' XstrutLocation with half the beam depth plus half the strut size.
                If C.StrutLocationOption = 3 AndAlso Not C.XstrutLocation > C.Beam.D / 2 + PA Then GoTo caseB
            End If
caseA:

            ' Computes the allowable crippling force directly. Example: tw = 0.5, tf = 1, Nbear =
            ' 4, D = 20 and Fy = 50 give 67.5 × 0.25 × (1 + 3 × 0.2 × 0.354) × 10 ≈ 204.5. The
            ' caseB formula differs only in its leading constant, 34.
            PA = 67.5 * C.Beam.tw ^ 2 * (1 + 3 * (RES.Nbear / C.Beam.D) * (C.Beam.tw / C.Beam.tf) ^ 1.5) * (C.Beam.Fy * C.Beam.tf / C.Beam.tw) ^ 0.5
            K4_4.ResistanceProvided = PA
            ' Only compression is compared, and the excess over PA is stored as the compression
            ' force the stiffener must carry.
            If MyPcomp > PA Then
                K4_4.StiffenersRequired = 1
                K4_4.StiffenerForceReqC = MyPcomp - PA
            End If
            K5_4.StiffenersRequired = -1
            GoTo ProcessEqB
caseB:
            PA = 34 * C.Beam.tw ^ 2 * (1 + 3 * (RES.Nbear / C.Beam.D) * (C.Beam.tw / C.Beam.tf) ^ 1.5) * (C.Beam.Fy * C.Beam.tf / C.Beam.tw) ^ 0.5
            K5_4.ResistanceProvided = PA
            If MyPcomp > PA Then
                K5_4.StiffenersRequired = 1
                K5_4.StiffenerForceReqC = MyPcomp - PA
            End If
            K4_4.StiffenersRequired = -1
ProcessEqB:
            Return New List(Of StiffenerEquationResult) From {K4_4, K5_4}

        End Function

        ''' <summary>
        ''' Checks sidesway web buckling and returns K1-6 then K1-7. MX is the larger signed force,
        ''' so a case where both forces are negative is skipped as not applicable.
        ''' </summary>
        Public Function ASDEquationK1_6_7(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults) As List(Of StiffenerEquationResult)
            Dim R As Double
            Dim MyLambda As Double
            Dim MX As Double

            Dim K6_7 As StiffenerEquationResult = New StiffenerEquationResult(6)
            Dim K7_7 As StiffenerEquationResult = New StiffenerEquationResult(7)

            K6_7.EquationName = "ASD K1-6"
            K7_7.EquationName = "ASD K1-7"
            K6_7.StiffenersRequired = 0
            K7_7.StiffenersRequired = 0
            K6_7.StiffenerForceReqT = 0.0#
            K6_7.StiffenerForceReqC = 0.0#
            K7_7.StiffenerForceReqT = 0.0#
            K7_7.StiffenerForceReqC = 0.0#

            'K1-6
            MX = Math.Max(MyPcomp, MyPtension)

            If MX < 0.0# Then
                K6_7.StiffenersRequired = -1
                K7_7.StiffenersRequired = -1
                GoTo ProcessEqB
            End If


            ' MyLambda is the web slenderness T/tw divided by the unbraced length scaled by 12
            ' over bf. Example: T = 17, tw = 0.5, Lunbraced = 10 and bf = 8 give 34 / 15 ≈ 2.27.
            MyLambda = C.Beam.T / C.Beam.tw / (C.Lunbraced * 12 / C.Beam.bf)
            ' A restrained flange with MyLambda up to 2.3 uses caseA, and an unrestrained flange
            ' below 1.7 uses caseB. Anything else marks both results -1 with no resistance
            ' computed.
            If C.FlangeRestrained = True And MyLambda <= 2.3 Then GoTo caseA
            If C.FlangeRestrained = False And MyLambda < 1.7 Then GoTo caseB
            K6_7.StiffenersRequired = -1
            K7_7.StiffenersRequired = -1
            GoTo ProcessEqB

caseA:
            R = 6800 * C.Beam.tw ^ 3 / (C.Beam.T) * (1 + 0.4 * ((C.Beam.T / C.Beam.tw / (C.Lunbraced * 12 / C.Beam.bf)) ^ 3))
            K6_7.ResistanceProvided = R
            If R < MX Then
                K6_7.StiffenersRequired = 1
                K6_7.StiffenerForceReqC = MX - R
            End If
            K7_7.StiffenersRequired = -1
            GoTo ProcessEqB
caseB:


            ' Drops the "1 +" term that caseA has, so caseB's resistance is only the
            ' slenderness-cubed part.
            R = 6800 * C.Beam.tw ^ 3 / (C.Beam.T) * (0.4 * ((C.Beam.T / C.Beam.tw / (C.Lunbraced * 12 / C.Beam.bf)) ^ 3))
            K7_7.ResistanceProvided = R
            If R < MX Then
                K7_7.StiffenersRequired = 1
                K7_7.StiffenerForceReqC = MX - R
            End If
            K6_7.StiffenersRequired = -1
ProcessEqB:

            Return New List(Of StiffenerEquationResult) From {K6_7, K7_7}
        End Function

        ''' <summary>
        ''' Evaluates K1-8 by turning the force into a limiting web depth R and comparing it with T.
        ''' This means ResistanceProvided holds a length here, not a force.
        ''' </summary>
        Public Function ASDEquationK1_8(ByRef C As SteelConnection, MyPComp As Double, MyPtension As Double) As StiffenerEquationResult
            Dim R As Double
            Dim MX As Double

            Dim K8_8 As StiffenerEquationResult = New StiffenerEquationResult(8)
            MX = Math.Max(MyPComp, MyPtension)
            K8_8.StiffenersRequired = 0
            K8_8.EquationName = "ASD K1-8"
            If MX <= 0.0# Then
                K8_8.StiffenersRequired = -1
                GoTo ProcessEqB
            End If
            ' Example: tw = 0.5 and Fy = 50 give 4100 × 0.125 × 7.07 ≈ 3624. With MX = 250 this
            ' gives R ≈ 14.5.
            R = 4100 * C.Beam.tw ^ 3 * C.Beam.Fy ^ 0.5 / MX
            K8_8.ResistanceProvided = R
            If C.Beam.T > R Then
                K8_8.StiffenersRequired = 1
                ' The required force is MX minus the force the actual depth T can carry. With T =
                ' 17 in the example above, that is 250 − 3624/17 ≈ 36.8.
                K8_8.StiffenerForceReqC = MX - 4100 * C.Beam.tw ^ 3 * C.Beam.Fy ^ 0.5 / C.Beam.T
            End If
ProcessEqB:

            Return K8_8

        End Function

        ''' <summary>
        ''' Checks panel-zone web shear and picks one of K1-9 to K1-12. The first pair depends on
        ''' the axial load ratio alone, and the second pair adds a flange term that needs the
        ''' bearing length dc. The stiffener force is the shear excess resolved along a diagonal.
        ''' </summary>
        Public Function ASDEquationK1_9(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad) As StiffenerEquationResult


            Dim Rnp As Double
            Dim MyEQN As String
            Dim LimitLoad As Double
            Dim PaBeam As Double = Math.Abs(C.PaBeam)
            Dim Pa As Double
            Dim GeomReduction As Double = 1.0#
            Dim Fy As Double = C.Beam.Fy
            Dim Db As Double = C.Beam.D
            Dim tw As Double = C.Beam.tw
            Dim Bf As Double = C.Beam.bf
            Dim tf As Double = C.Beam.tf
            Dim dc As Double
            Dim Vw As Double
            Dim K9_10 As StiffenerEquationResult = New StiffenerEquationResult(9)
            'K1-9
            Pa = 2 * C.Beam.bf * C.Beam.tf + (C.Beam.D - 2 * C.Beam.tf) * C.Beam.tw
            If Pa <= 0.0# Then Pa = 0.00001
            LimitLoad = C.Beam.Fy * Pa

            Try
                If C.UseDoubleWebAngles = False And C.BasePlateExists = False And C.UseMomentAngles = False Then
                    ' For a plain strut bearing, dc is the strut depth or two-thirds of its flange
                    ' width, divided by the cosine of the enabled strut angle. The cosine is even,
                    ' so the minus sign has no effect. The Use flags scale the angle in degrees.
                    If C.StrutAlignment = StrutAlignments.A Then dc = C.Strut.D / Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0)
                    If C.StrutAlignment = StrutAlignments.B Then
                        dc = 2.0 / 3.0 * C.Strut.bf / Math.Cos(-C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180.0)
                        ' When the strut's clear web depth projected by the angle is wider than
                        ' the beam flange, only the strut web thickness is taken as the bearing
                        ' length.
                        If (C.Strut.D - C.Strut.tf * 2) / Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0) > Bf Then dc = C.Strut.tw / Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0)
                    End If
                End If

                If C.UseDoubleWebAngles = True And C.BasePlateExists = False And C.UseMomentAngles = False Then
                    ' With double web angles, dc is the angle length beyond the bearing length,
                    ' floored at 0.1, or twice the angle width for alignment B.
                    If C.StrutAlignment = StrutAlignments.A Then dc = Math.Max(C.WebAnglesLtoBeam - RES.Nbear, 0.1)
                    If C.StrutAlignment = StrutAlignments.B Then dc = C.WebAnglesWtoBeam * 2
                End If

                If C.UseDoubleWebAngles = False And C.BasePlateExists = True And C.UseMomentAngles = False Then
                    If C.StrutAlignment = StrutAlignments.A Then dc = C.Strut.D / Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0)
                    If C.StrutAlignment = StrutAlignments.B Then
                        dc = 2.0 / 3.0 * C.Strut.bf / Math.Cos(-C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180.0)
                        If (C.Strut.D - C.Strut.tf * 2) / Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0) > Bf Then dc = C.Strut.tw / Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0)
                    End If

                    ' With a base plate, the plate thickness is added to the bearing length found
                    ' from the strut.
                    dc = dc + C.BasePlate.T
                End If

                ' Moment angles, or any combination not matched above, leave dc at 0 and fall back
                ' to K1-9/K1-10. This also avoids dividing by dc. Example for K1-10: PaBeam equal
                ' to half of LimitLoad scales the basic shear by 1.4 − 0.5 = 0.9.
                If C.ConsiderPanelDeformation = False Or dc = 0 Then
                    If PaBeam <= 0.3 * LimitLoad Then
                        Rnp = 0.4 * Fy * Db * tw
                        MyEQN = "K1-9"
                        K9_10.Equation = 9
                    Else
                        Rnp = 0.4 * Fy * Db * tw * (1.4 - PaBeam / LimitLoad)
                        MyEQN = "K1-10"
                        K9_10.Equation = 10
                    End If
                Else
                    If PaBeam <= 0.5 * LimitLoad Then
                        Rnp = 0.4 * Fy * Db * tw * (1.0# + (3.0# * Bf * tf ^ 2.0#) / (dc * Db * tw))
                        MyEQN = "K1-11"
                    Else
                        Rnp = 0.4 * Fy * Db * tw * (1.0# + (3.0# * Bf * tf ^ 2.0#) / (dc * Db * tw))
                        ' Above half the yield axial load, the deformation-based shear is reduced
                        ' linearly. At PaBeam = LimitLoad the factor reaches 0.7.
                        Rnp = Rnp * (1.9 - 1.2 * PaBeam / LimitLoad)
                        MyEQN = "K1-12"
                    End If
                End If

                K9_10.EquationName = "ASD " & MyEQN
            Catch
                Rnp = 0.0#
                MyEQN = "Panel Web Shear Does Not Apply"
            End Try

            K9_10.EquationName = "Panel Web Shear " & MyEQN
            K9_10.ResistanceProvided = Rnp * GeomReduction
            Vw = WebShear(C, C.Vy, MyPcomp, MyPtension, MyL)
            Dim A As Double
            Try
                ' A is the diagonal angle from the effective depth over the beam depth. If that
                ' computation throws, 45 degrees is used instead.
                A = Math.Atan(EffectiveDb(C, RES) / C.Beam.D)
            Catch
                A = Math.PI / 4
            End Try
            ' Resolves the shear excess along the diagonal, floored at zero. Example: Vw = 120,
            ' Rnp = 100 and A = 45° give 20 / 0.707 ≈ 28.3. The same value is reported for tension
            ' and compression.
            K9_10.StiffenerForceReqT = Math.Max(0.0#, (Vw - Rnp) / Math.Cos(A))
            K9_10.StiffenerForceReqC = K9_10.StiffenerForceReqT

            Return K9_10

        End Function

        ''' <summary>
        ''' Runs the LRFD design. The equation checks pass RES.Pbf as compression and RES.PbfTension
        ''' as tension, and they append to RES.STIFFEQ in equation order before LRFDSTiffenerDesign
        ''' runs.
        ''' </summary>
        Public Sub DesignLRFD(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad)

            LRFDEndPlateDesign(C, RES, MyL, False)

            ' Exactly one of these two runs: angle design when double web angles are used,
            ' otherwise the weld check.
            If C.UseDoubleWebAngles = True Then DesignDoubleWebAngles(C)
            If Not C.UseDoubleWebAngles = True Then WeldCheck(C, RES, MyL)

            RES.STIFFEQ.Add(LRFDEquationK1_1(C, RES.Pbf, RES.PbfTension, RES))
            RES.STIFFEQ.AddRange(LRFDEquationK1_2_3(C, RES.Pbf, RES.PbfTension, RES))
            RES.STIFFEQ.AddRange(LRFDEquationK1_4_5(C, RES.Pbf, RES.PbfTension, RES))
            RES.STIFFEQ.AddRange(LRFDEquationK1_6_7(C, RES.Pbf, RES.PbfTension, RES))
            RES.STIFFEQ.Add(LRFDEquationK1_8(C, RES.Pbf, RES.PbfTension))
            RES.STIFFEQ.Add(LRFDEquationK1_9(C, RES.Pbf, RES.PbfTension, RES, MyL))

            LRFDSTiffenerDesign(C, RES.Pbf, RES.PbfTension, RES)

        End Sub

        ''' <summary>
        ''' Checks flange local bending under tension for K1-1. MX is the smaller signed force, so
        ''' only a negative value, meaning tension, is checked.
        ''' </summary>
        Public Function LRFDEquationK1_1(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults) As StiffenerEquationResult
            Dim R As Double
            Dim PA As Double
            Dim Phi As Double = 0.9
            Dim CT As Double
            Dim MX As Double
            Dim K1_1 As StiffenerEquationResult = New StiffenerEquationResult(1)

            MX = Math.Min(MyPcomp, MyPtension)

            ' CT halves the capacity near the end. Option 1 gives 0.5 and option 2 gives 1. Option
            ' 3 without a base plate gives 0.5 when the clear distance past the strut is under 10
            ' tf. Any other case leaves CT at 0, so any tension then requires a stiffener.
            Select Case C.StrutLocationOption
                Case 1
                    CT = 0.5
                Case 2
                    CT = 1.0
                Case 3
                    If C.BasePlateExists = False Then
                        Select Case C.StrutAlignment
                            Case StrutAlignments.A
                                PA = C.XstrutLocation - C.Strut.D / Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180.0)
                                If PA < C.Beam.tf * 10 Then CT = 0.5 Else CT = 1.0
                            Case StrutAlignments.B
                                PA = C.XstrutLocation - C.Strut.bf / Math.Cos(-C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180.0)
                                If PA < C.Beam.tf * 10 Then CT = 0.5 Else CT = 1.0
                        End Select
                    End If
            End Select

            If MX >= 0 Then
                K1_1.StiffenersRequired = -1
                GoTo ProcessEqB
            End If


            ' Example: CT = 1, tf = 1 and Fy = 50 give 0.9 × 6.25 × 50 = 281.25. A tension of −300
            ' then needs 18.75.
            PA = CT * Phi * 6.25 * C.Beam.tf ^ 2 * C.Beam.Fy
            K1_1.ResistanceProvided = PA
            If PA < Math.Abs(MX) Then
                K1_1.StiffenersRequired = 1
                K1_1.StiffenerForceReqT = Math.Abs(MX) - PA
            End If

ProcessEqB:
            Return K1_1

        End Function

        ''' <summary>
        ''' Checks LRFD web yielding with the same case selection as the ASD version. Here R is a
        ''' force capacity compared with the larger force magnitude, not a stress.
        ''' </summary>
        Public Function LRFDEquationK1_2_3(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults) As List(Of StiffenerEquationResult)
            Dim R As Double
            Dim PA As Double
            Dim K2_3 As StiffenerEquationResult = New StiffenerEquationResult(2)
            Dim K3_3 As StiffenerEquationResult = New StiffenerEquationResult(3)
            'K1-2

            Dim MX As Double = Math.Max(Math.Abs(MyPcomp), Math.Abs(MyPtension))

            If Not C.StrutLocationOption = 2 Then
                If C.StrutLocationOption = 1 Then GoTo caseB
                If C.StrutAlignment = StrutAlignments.A Then PA = C.Strut.D / 2
                If C.StrutAlignment = StrutAlignments.B Then PA = C.Strut.bf / 2
                If C.StrutLocationOption = 3 AndAlso Not C.XstrutLocation > C.Beam.D + PA Then GoTo caseB
            End If

caseA:
            ' Example: k = 1, Nbear = 4, Fy = 50 and tw = 0.5 give (5 + 4) × 25 = 225 for caseA.
            ' CaseB gives (2.5 + 4) × 25 = 162.5.
            R = (5 * C.Beam.k + RES.Nbear) * C.Beam.Fy * C.Beam.tw
            K2_3.ResistanceProvided = R
            If R < MX Then
                K2_3.StiffenersRequired = 1
                ' Tension excess counts only for a negative tension, and compression excess only
                ' for a positive compression.
                If MyPtension < 0.0# And Math.Abs(MyPtension) > R Then K2_3.StiffenerForceReqT = Math.Abs(MyPtension) - R
                If MyPcomp > 0.0# And MyPcomp > R Then K2_3.StiffenerForceReqC = MyPcomp - R
            End If
            K3_3.StiffenersRequired = -1
            GoTo ProcessEqB
caseB:
            R = (2.5 * C.Beam.k + RES.Nbear) * C.Beam.Fy * C.Beam.tw
            K3_3.ResistanceProvided = R
            If R < MX Then
                K3_3.StiffenersRequired = 1
                If MyPtension < 0.0# And Math.Abs(MyPtension) > R Then K3_3.StiffenerForceReqT = Math.Abs(MyPtension) - R
                If MyPcomp > 0.0# And MyPcomp > R Then K3_3.StiffenerForceReqC = MyPcomp - R
            End If
            K2_3.StiffenersRequired = -1
ProcessEqB:

            Return New List(Of StiffenerEquationResult) From {K2_3, K3_3}

        End Function

        ''' <summary>
        ''' Checks LRFD web crippling and returns three results numbered 4, 5 and 6. The third
        ''' covers the bearing-length ratio branch above 0.2.
        ''' </summary>
        Public Function LRFDEquationK1_4_5(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults) As List(Of StiffenerEquationResult)
            'K1-4
            Dim PA As Double
            Dim Phi As Double = 3.0# / 4.0#
            Dim MX As Double = Math.Max(MyPcomp, MyPtension)

            Dim K4_4 As StiffenerEquationResult = New StiffenerEquationResult(4)
            Dim K5_4 As StiffenerEquationResult = New StiffenerEquationResult(5)
            Dim K6_4 As StiffenerEquationResult = New StiffenerEquationResult(6)

            If MX < 0.0# Then
                K4_4.StiffenersRequired = -1
                K5_4.StiffenersRequired = -1
                K6_4.StiffenersRequired = -1
                GoTo ProcessEqB
            End If

            If Not C.StrutLocationOption = 2 Then
                If C.StrutLocationOption = 1 Then GoTo case8
                If C.StrutAlignment = StrutAlignments.A Then PA = C.Strut.D / 2
                If C.StrutAlignment = StrutAlignments.B Then PA = C.Strut.bf / 2
                If C.StrutLocationOption = 3 AndAlso Not C.XstrutLocation > C.Beam.D / 2 + PA Then GoTo case8
            End If
' K1-4 applies away from the end. The trigger compares RES.Pbf with the capacity, while the
' shortfall is measured from MX.
case9:
            'K1-4
            PA = Phi * 135 * C.Beam.tw ^ 2 * (1 + 3 * (RES.Nbear / C.Beam.D) * (C.Beam.tw / C.Beam.tf) ^ 1.5) * (C.Beam.Fy * C.Beam.tf / C.Beam.tw) ^ 0.5
            K4_4.ResistanceProvided = PA
            K4_4.StiffenersRequired = 0
            If RES.Pbf > PA Then
                K4_4.StiffenersRequired = 1
                K4_4.StiffenerForceReqC = MX - PA
            End If
            K5_4.StiffenersRequired = -1
            K6_4.StiffenersRequired = -1
            GoTo ProcessEqB
case8:
            'w<0.2, K4-5
            If RES.Nbear / C.Beam.D <= 0.2 Then
                PA = Phi * 68 * C.Beam.tw ^ 2 * (1 + 3 * (RES.Nbear / C.Beam.D) * (C.Beam.tw / C.Beam.tf) ^ 1.5) * (C.Beam.Fy * C.Beam.tf / C.Beam.tw) ^ 0.5
                K5_4.ResistanceProvided = PA
                K4_4.StiffenersRequired = -1
                K5_4.StiffenersRequired = 0
                K6_4.StiffenersRequired = -1
                K6_4.ResistanceProvided = 0.0#
                If RES.Pbf > PA Then
                    K5_4.StiffenersRequired = 1
                    K5_4.StiffenerForceReqC = MX - PA
                End If
            End If
            'w>0.2, K4-5
            If RES.Nbear / C.Beam.D > 0.2 Then
                ' Example at Nbear/D = 0.3: 4 × 0.3 − 0.2 = 1.0, so the bracket is 1 +
                ' (tw/tf)^1.5.
                PA = Phi * 68 * C.Beam.tw ^ 2 * (1 + (4 * RES.Nbear / C.Beam.D - 0.2) * (C.Beam.tw / C.Beam.tf) ^ 1.5) * (C.Beam.Fy * C.Beam.tf / C.Beam.tw) ^ 0.5
                K6_4.ResistanceProvided = PA
                K4_4.StiffenersRequired = -1
                K5_4.StiffenersRequired = -1
                K6_4.StiffenersRequired = 0
                K5_4.ResistanceProvided = 0.0#
                If RES.Pbf > PA Then
                    K6_4.StiffenersRequired = 1
                    K6_4.StiffenerForceReqC = MX - PA
                End If
            End If
            ' Both near-end branches leave K1-4 marked not applicable before the results are
            ' returned.
            K4_4.StiffenersRequired = -1
ProcessEqB:
            Return New List(Of StiffenerEquationResult) From {K4_4, K5_4, K6_4}


        End Function

        ''' <summary>
        ''' Checks LRFD sidesway web buckling with the same slenderness gating as the ASD version.
        ''' Its results are numbered 7 and 8, and the constant named Phi here is 960000.
        ''' </summary>
        Public Function LRFDEquationK1_6_7(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults) As List(Of StiffenerEquationResult)

            Dim R As Double
            Dim MyLambda As Double
            Dim MX As Double
            Dim K6_7 As StiffenerEquationResult = New StiffenerEquationResult(7)
            Dim K7_7 As StiffenerEquationResult = New StiffenerEquationResult(8)
            Dim Phi As Double = 960000.0#

            MX = Math.Max(MyPcomp, MyPtension)
            If MX < 0.0# Then
                K6_7.StiffenersRequired = -1
                K7_7.StiffenersRequired = -1
                GoTo ProcessEqB
            End If

            MyLambda = C.Beam.T / C.Beam.tw / (C.Lunbraced * 12 / C.Beam.bf)
            If C.FlangeRestrained = True And MyLambda <= 2.3 Then GoTo caseA
            If C.FlangeRestrained = False And MyLambda < 1.7 Then GoTo caseB
            K6_7.StiffenersRequired = -1
            K7_7.StiffenersRequired = -1
            GoTo ProcessEqB

caseA:
            ' The resistance scales with tw³·tf/T² and the slenderness term. CaseB again omits the
            ' "1 +".
            R = 0.85 * Phi * C.Beam.tw ^ 3 * C.Beam.tf / (C.Beam.T ^ 2) * (1 + 0.4 * ((C.Beam.T / C.Beam.tw / (C.Lunbraced * 12 / C.Beam.bf)) ^ 3))
            K6_7.ResistanceProvided = R
            If R < MX Then
                K6_7.StiffenersRequired = 1
                K6_7.StiffenerForceReqC = MX - R
            End If
            K7_7.StiffenersRequired = -1
            GoTo ProcessEqB
caseB:
            R = 0.85 * Phi * C.Beam.tw ^ 3 * C.Beam.tf / (C.Beam.T ^ 2) * (0.4 * ((C.Beam.T / C.Beam.tw / (C.Lunbraced * 12 / C.Beam.bf)) ^ 3))
            K7_7.ResistanceProvided = R
            If R < MX Then
                K7_7.StiffenersRequired = 1
                K7_7.StiffenerForceReqC = MX - R
            End If
            K6_7.StiffenersRequired = -1
ProcessEqB:
            Return New List(Of StiffenerEquationResult) From {K6_7, K7_7}

        End Function

        ''' <summary>
        ''' Checks LRFD web compression buckling, numbered 9. Unlike the ASD form, the capacity is a
        ''' force compared directly with MX.
        ''' </summary>
        Public Function LRFDEquationK1_8(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double) As StiffenerEquationResult
            Dim R As Double
            Dim Phi As Double = 0.9
            Dim MX As Double = Math.Max(MyPcomp, MyPtension)
            Dim K8_8 As StiffenerEquationResult = New StiffenerEquationResult(9)
            If MX <= 0.0# Then
                K8_8.StiffenersRequired = -1
                GoTo ProcessEqB
            End If
            ' Example: tw = 0.5, Fy = 50 and T = 17 give 0.9 × 3624 / 17 ≈ 191.9.
            R = Phi * 4100 * C.Beam.tw ^ 3 * C.Beam.Fy ^ 0.5 / C.Beam.T
            K8_8.ResistanceProvided = R
            K8_8.StiffenersRequired = 0
            If MX > R Then
                K8_8.StiffenersRequired = 1
                K8_8.StiffenerForceReqC = MX - R
            End If
ProcessEqB:
            Return K8_8
        End Function


    End Class

End Module
