' Computes the shear capacity of a composite section, meaning concrete plus the steel beams listed
' in the section, by combining a concrete shear capacity from the selected design code with the
' summed steel beam shear capacity. Two combinations exist: a plain sum, and an interpolation that
' uses two moments, Mpl and Mpls, each taken from a moment envelope built by
' ConcreteDetailedSection. Those moments can be computed up front by GetMplsMpl or
' CompositeSectionSetMplMpls, or on demand by CompositeShearCapacityEC4, which then hands them to
' CompositeShearCapacityEC4BASE. Shape- and code-specific dispatchers choose the concrete routine,
' and each step writes its values into the MyXML report.
#Region "Imports"

Imports System.Math
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports MathNet.Numerics

#End Region

Partial Module MOD_RCsolver_Calculations


    Partial Public Class RCsolver

#Region "Build-in Codes"

        ''' <summary>
        ''' Builds two envelopes for the same section and writes the two moments back through
        ''' MplWithConcrete and MplWithoutConcrete. Only C, CC, PHI_GFRP, the material arrays, MyI
        ''' and P3 affect the result.
        ''' </summary>
        Public Sub CompositeSectionSetMplMpls(ByRef C As ConcreteSection,
                                              ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result,
                                              ByRef MyL As BeamLoad,
                                              ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean,
                                              ByRef MyI As MODprojectInfo.ProjectInformation,
                                              ByRef OptTreatAsSlab As Boolean,
                                              ByRef MplWithConcrete As Double, ByRef MplWithoutConcrete As Double, ByRef PHI_GFRP As Double,
                                              ByRef RebarSteel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep)


            ' One detailed section object serves both passes, and each pass reloads it from C
            ' before its envelope is generated.
            Dim CsDet As New ConcreteDetailedSection
            ' Mx and My are Single here, so the moments are held at single precision before they
            ' widen to Double in MPl and MPls.
            Dim Mx, My As Single
            Dim MPl, MPls As Double

            With CsDet
                .SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI, P3)
                .GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI, False, False, 0)
                Dim p As Double = 0
                ' With p set to 0, the allowable moments about both axes are read at zero axial
                ' load.
                .DetermineAllowableMomentsFromEnvelope(Mx, My, p, True)

                ' The smaller absolute moment of the two axes is kept. For example, Mx = -250 and
                ' My = 180 give MPl = 180.
                MPl = Min(Abs(Mx), Abs(My))

            End With


            With CsDet
                .SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI, P3)
                ' This pass differs from the first only in the factor argument, which is -1 here
                ' instead of PHI_GFRP. Its moment becomes MplWithoutConcrete.
                .GenerateEnvelope(RebarSteel, Concrete, C, CC, -1, MyI, False, False, 0)
                Dim p As Double = 0
                .DetermineAllowableMomentsFromEnvelope(Mx, My, p, True)
                MPls = Min(Abs(Mx), Abs(My))

            End With

            ' Outputs are assigned only after both passes finish, so a caller reading them sees a
            ' matching pair.
            MplWithConcrete = MPl
            MplWithoutConcrete = MPls
        End Sub
        ''' <summary>
        ''' Adds the concrete capacity for ACI, EC2 or AS3600 to the steel beam capacity. No return
        ''' type is declared, and the sum R is what is returned.
        ''' </summary>
        Public Function CompositeShearCapacityByAddition(ByRef C As ConcreteSection, ByRef CC As ConcreteCode,
                                                  ByRef MyXML As MyXML_Result,
                                                  ByRef MyL As BeamLoad,
                                                  ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef OptTreatAsSlab As Boolean)

            ' If the code is none of the three handled here, R stays 0 and the result is the steel
            ' capacity alone.
            Dim R As Double
            If (CC.IsACI) Then
                R = ACI_BeamShearCapacity(C, CC, MyXML,
                                          MyL,
                                          OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
            ElseIf (CC.IsEC2) Then
                ' The EC2 routine receives only the axial load MyL.P from the load set, not the
                ' shears or moments.
                R = EC2_Column_Shear_Capacity(C, OptTreatAsSlab, MyI, CC, MyXML, OptIncludeAxial, MyL.P)
            ElseIf CC.IsAS3600 Or CC.IsAS3600_2018 Then
                R = AS_BeamShearCapacity(C, CC, MyXML,
                                          MyL,
                                          OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
            End If

            ' This value is written to the report and passed to the steel capacity routine as
            ' MyRv.
            Dim MyRv As Double = 0.6

            MyXML.Add_SimpleEqual("Shear capacity for steel sections with " & GREEK_ALPHA, "v.st", System.Math.Round(MyRv, 3), " ")

            ' The steel capacity is resolved onto the section shear angle C.Theta, in radians.
            Dim V_st As Double = SteelBeam_ShearCaps(C, MyI, MyRv, C.Theta)
            MyXML.Add_SimpleEqual("Shear capacity due to steel V", "cap.steel", Math.Round(V_st, MyI.RoundF), MyI.UnitF)
            ' Concrete and steel contributions are simply summed. For example, 120 plus 80 gives a
            ' composite 200.
            R += V_st

            MyXML.Add_SimpleEqual("Composite V", "cap.comp", Math.Round(R, MyI.RoundF), MyI.UnitF)
            Return R

        End Function

        ''' <summary>
        ''' Computes the two envelope moments on demand and then delegates to
        ''' CompositeShearCapacityEC4BASE. Because Mpl and Mpls are ByRef, the computed values
        ''' return to the caller, so a later call with the same variables skips the envelope work.
        ''' </summary>
        Public Function CompositeShearCapacityEC4(ByRef C As ConcreteSection, ByRef CC As ConcreteCode,
                                                  ByRef MyXML As MyXML_Result,
                                                  ByRef MyL As BeamLoad,
                                                  ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef OptTreatAsSlab As Boolean, ByRef Mpls As Double, ByRef Mpl As Double, ByRef RebarSteel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim Mx, My As Single
            ' Recomputation happens only when both moments are 0. If just one is 0, nothing is
            ' recomputed, and the base routine then falls back to the steel capacity.
            If Mpls = 0 And Mpl = 0 Then

                Dim bIsFactored As Boolean = True
                Dim bIsRoundingNeeded As Boolean = True
                ' The factored, rounded material factor is used in both envelopes below.
                Dim PHI_GFRP As Double = GFRP_DesignCode.Return_PHI_MAT(bIsFactored, bIsRoundingNeeded)

                Dim CsDet As New ConcreteDetailedSection
                With CsDet
                    .SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI, P3)
                    .GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI, False, False, 0)
                    Dim p As Double = 0
                    .DetermineAllowableMomentsFromEnvelope(Mx, My, p, True)

                    Mpl = Min(Abs(Mx), Abs(My))

                End With

                With CsDet
                    .SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI, P3)
                    ' The second envelope differs from the first only in the seventh argument,
                    ' True instead of False, and its moment is stored in Mpls.
                    .GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI, True, False, 0)
                    Dim p As Double = 0
                    .DetermineAllowableMomentsFromEnvelope(Mx, My, p, True)
                    Mpls = Min(Abs(Mx), Abs(My))

                End With
            End If
            ' Mpl is passed before Mpls, which matches the base routine's parameter order.
            Return Me.CompositeShearCapacityEC4BASE(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, Mpl, Mpls)

        End Function

        ''' <summary>
        ''' Shared version of the same two-envelope calculation, with no report output. It always
        ''' overwrites Mpl and Mpls.
        ''' </summary>
        Public Shared Sub GetMplsMpl(ByRef C As ConcreteSection, ByRef CC As ConcreteCode,
                                     ByRef Mpl As Double, ByRef Mpls As Double,
                                     ByRef RebarSteel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial,
                                     ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim CsDet As New ConcreteDetailedSection
            ' Unlike the instance methods, this one keeps Mx and My as Double, so no
            ' single-precision rounding happens before the minimum is taken.
            Dim Mx, My As Double
            Dim bIsFactored As Boolean = True
            Dim bIsRoundingNeeded As Boolean = True
            Dim PHI_GFRP As Double = GFRP_DesignCode.Return_PHI_MAT(bIsFactored, bIsRoundingNeeded)

            With CsDet
                .SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI, P3)
                .GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI, False, False, 0)
                Dim p As Double = 0
                .DetermineAllowableMomentsFromEnvelope(Mx, My, p, True)
                Mpl = Min(Abs(Mx), Abs(My))
            End With

            With CsDet
                .SetFromConcreteSection(C, 0, True, True, True, 0, True, 2, Concrete, RebarSteel, MyI, P3)
                ' The True seventh argument produces Mpls, as in CompositeShearCapacityEC4.
                .GenerateEnvelope(RebarSteel, Concrete, C, CC, PHI_GFRP, MyI, True, False, 0)
                Dim p As Double = 0
                .DetermineAllowableMomentsFromEnvelope(Mx, My, p, True)
                Mpls = Min(Abs(Mx), Abs(My))
            End With
        End Sub

        ''' <summary>
        ''' Blends a code-based concrete capacity with the steel capacity using the ratio of the two
        ''' moments. When either moment is 0, it returns the steel capacity alone.
        ''' </summary>
        Public Function CompositeShearCapacityEC4BASE(ByRef C As ConcreteSection, ByRef CC As ConcreteCode,
                                                  ByRef MyXML As MyXML_Result,
                                                  ByRef MyL As BeamLoad,
                                                  ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef OptTreatAsSlab As Boolean, ByRef Mpl As Double, ByRef Mpls As Double) As Double

            ' V_concrete stays 0 for codes not listed. The blend then gives min(positive, 0) = 0,
            ' and the Max returns the steel capacity.
            Dim V_concrete As Double
            If (CC.IsACI) Then
                V_concrete = ACI_BeamShearCapacity(C, CC, MyXML,
                                          MyL,
                                          OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
            ElseIf (CC.IsEC2) Then
                V_concrete = EC2_Column_Shear_Capacity(C, OptTreatAsSlab, MyI, CC, MyXML, OptIncludeAxial, MyL.P)
            ElseIf (CC.IsAS3600 Or CC.IsAS3600_2018) Then
                V_concrete = AS_BeamShearCapacity(C, CC, MyXML,
                                          MyL,
                                          OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
            ElseIf (CC.IsIS456) Then
                V_concrete = IS456_2000_BeamShearCapacity(C, CC, MyXML,
                                          MyL,
                                          OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
            ElseIf (CC.IsCSA) Then
                ' Only the CSA routine also receives whether the section is a drilled pile.
                V_concrete = CSA_BeamShearCapacity(C, CC, MyXML,
                                          MyL,
                                          OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, C.IsDrilledPile)
            End If

            Dim MyRv As Double = 0.6

            Dim V_Steel_v As Double
            Dim V_Steel As Double

            MyXML.Add_SimpleEqual("Shear capacity for steel sections with " & GREEK_ALPHA, "v.st", System.Math.Round(MyRv, 3), " ")

            V_Steel = SteelBeam_ShearCaps(C, MyI, MyRv, C.Theta)
            MyXML.Add_SimpleEqual("Shear capacity due to steel V", "cap.steel", Math.Round(V_Steel, MyI.RoundF), MyI.UnitF)

            V_Steel_v = V_Steel

            ' And evaluates both sides, but both are plain comparisons, so nothing has side
            ' effects. Only a nonzero pair of moments enters the blend.
            If (Mpl <> 0 And Mpls <> 0) Then

                ' Result = max(Vst, min(Vst·Mpl/Mpls, Vc/(1 − Mpls/Mpl))). For example, Vst = 100,
                ' Vc = 50, Mpl = 400 and Mpls = 300 give min(133.3, 50·4 = 200) = 133.3, so the
                ' result is 133.3. If Mpls exceeds Mpl, the second term is negative and the result
                ' is Vst. The outer Max keeps the result from falling below the steel capacity
                ' whenever both terms are ordinary numbers.
                Dim VcompCapacity As Double = System.Math.Max(V_Steel_v, Min(V_Steel_v * Mpl / Mpls, V_concrete * (1 / (1 - Mpls / Mpl))))
                MyXML.Add_SimpleEqual("Composite V", "cap.comp", Math.Round(VcompCapacity, MyI.RoundF), MyI.UnitF)
                Return VcompCapacity
            Else
                ' The steel-only result is returned without writing a composite line to the
                ' report.
                Return V_Steel
            End If

        End Function

        ''' <summary>
        ''' Sums, over all steel beams in the section, each beam's two principal shear capacities
        ''' projected onto the direction given by THETArad. It returns 0 when the section has no
        ''' steel beams or the list is Nothing.
        ''' </summary>
        Public Function SteelBeam_ShearCaps(ByRef C As ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation,
                                            ByRef MyRv As Double, ByRef THETArad As Double) As Double
            Dim TotalV As Double
            Dim BeamCheck As Beam_Check
            If C.HasSteelBeams AndAlso C.SteelBMS IsNot Nothing Then
                Dim Calc As New SteelBeamCalculator
                For n As Integer = 0 To C.SteelBMS.Count - 1
                    Dim Angle As Double
                    ' VcapXX and VcapYY are read from BeamCheck right after this call for the same
                    ' beam, so the call must come before the projection.
                    Calc.SteelBeam_SetGeneralShearCaps(BeamCheck, C.SteelBMS(n).BM, MyRv, C.SteelBMS(n).BM.Fy, MyI)
                    ' The beam rotation is stored in degrees and converted to radians before the
                    ' section angle is subtracted. For example, rotation 90 with THETArad 0 gives
                    ' π/2, and only VcapYY counts.
                    Angle = C.SteelBMS(n).BM.Rotation * PI / 180 - THETArad
                    ' Taking absolute values keeps each projected part positive, so beams at
                    ' opposite orientations add rather than cancel. At 45° a beam contributes
                    ' (|VcapXX| + |VcapYY|)·0.707.
                    TotalV += Abs(BeamCheck.VcapXX * Cos(Angle)) + Abs(BeamCheck.VcapYY * Sin(Angle))
                Next
            End If
            Return TotalV
        End Function

        Public Function SteelBeam_MomentCaps(ByRef C As ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef MyRv As Double) As Double
            Dim TotalM As Double
            Dim BeamCheck As Beam_Check
            ' Returns 0 when the section has no steel beams or the list is Nothing.
            If C.HasSteelBeams AndAlso C.SteelBMS IsNot Nothing Then
                For n As Integer = 0 To C.SteelBMS.Count - 1
                    TotalM += BeamCheck.MaX
                Next
            End If
            Return TotalM
        End Function

        ''' <summary>
        ''' Chooses the AS3600 shear routine by section shape. For a shape not listed, no Case runs
        ''' and the function returns the Double default of 0.
        ''' </summary>
        Public Function AS_BeamShearCapacity(ByRef C As ConcreteSection, ByRef CC As ConcreteCode,
                                              ByRef MyXML As MyXML_Result,
                                              ByRef MyL As BeamLoad,
                                              ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef OptTreatAsSlab As Boolean) As Double
            Dim S_1 As String
            Dim RectRebarIsGood As Boolean
            ' The resultant of the two shear components is passed on. For example, Vx = 30 and Vy
            ' = 40 give Vu = 50.
            Dim Vu As Double = Sqrt(MyL.Vx ^ 2 + MyL.Vy ^ 2)
            Select Case C.Type

                Case Shape_type.Rectangular
                    If OptTreatAsSlab Then
                        ' The rectangular routine receives the axial load, Mx and the resultant
                        ' Vu. The slab option is forwarded as given.
                        Return Me.AS_Vcap_Rect(C, CC, MyL.P, MyL.Mx, MyXML, RectRebarIsGood, MyI, Vu, OptTreatAsSlab)
                    Else
                        Return Me.AS_Vcap_Rect(C, CC, MyL.P, MyL.Mx, MyXML, RectRebarIsGood, MyI, Vu, OptTreatAsSlab)
                    End If

                Case Shape_type.Rectangular_Hollow, Shape_type.Octagonal
                    ' Hollow rectangles and octagons use the rectangular routine, with slab
                    ' treatment forced off.
                    Return Me.AS_Vcap_Rect(C, CC, MyL.P, MyL.Mx, MyXML, RectRebarIsGood, MyI, Vu, False)

                Case Shape_type.Circular
                    ' The circular routine uses Mx and only the Vx component of shear, not Vu, and
                    ' it also receives the axial inclusion option.
                    Return Me.AS_Vu_CIRCOL(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, S_1, MyI.UnitSystem, Smax, MeetsSmax, CC, MyL.P, OptIncludeAxial, MyXML, MyI)

            End Select
        End Function

        ''' <summary>
        ''' Chooses the ACI-family shear routine by shape and then by code index. Shapes that match
        ''' no Case return 0.
        ''' </summary>
        Public Function ACI_BeamShearCapacity(ByRef C As ConcreteSection, ByRef CC As ConcreteCode,
                                              ByRef MyXML As MyXML_Result,
                                              ByRef MyL As BeamLoad,
                                              ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation,
                                             ByRef OptTreatAsSlab As Boolean) As Double

            Dim S_1 As String
            Dim RectRebarIsGood As Boolean
            Select Case C.Type

                Case Shape_type.Rectangular
                    If OptTreatAsSlab Then


                        ' For slabs, ACI 318-2019 and AREMA 2021 go to the 2019 rectangular
                        ' routine with the slab flag set. Every other code index uses the separate
                        ' slab routine.
                        Select Case CC.Index
                            Case Code_ACI_318_2019
                                Return Me.ACI_Vcap_Rect_19(C, CC, MyXML, RectRebarIsGood, MyI, MyL, OptTreatAsSlab)
                            Case CODE_AREMA_2021
                                Return Me.ACI_Vcap_Rect_19(C, CC, MyXML, RectRebarIsGood, MyI, MyL, OptTreatAsSlab)
                            Case Else
                                Return Me.ACI_Vcap_Rect_Slab(C, CC, MyXML, RectRebarIsGood, MyI)
                        End Select


                    Else

                        Select Case CC.Index
                            Case Code_ACI_318_2019
                                Return Me.ACI_Vcap_Rect_19(C, CC, MyXML, RectRebarIsGood, MyI, MyL, False)
                            Case CODE_AREMA_2021
                                Return Me.ACI_Vcap_Rect_19(C, CC, MyXML, RectRebarIsGood, MyI, MyL, False)
                            Case Else
                                Return Me.ACI_Vcap_Rect(C, CC, MyXML, RectRebarIsGood, MyI, MyL, False)
                        End Select


                    End If

                ' Hollow rectangles and octagons reuse the rectangular routines, with the slab
                ' flag always False.
                Case Shape_type.Rectangular_Hollow, Shape_type.Octagonal
                    Select Case CC.Index
                        Case Code_ACI_318_2019, CODE_AREMA_2021
                            Return Me.ACI_Vcap_Rect_19(C, CC, MyXML, RectRebarIsGood, MyI, MyL, False)
                        Case Else
                            Return Me.ACI_Vcap_Rect(C, CC, MyXML, RectRebarIsGood, MyI, MyL, False)
                    End Select


                Case Shape_type.Circular
                    Select Case CC.Index

                        Case Code_ACI_318_2019
                            Return Me.ACI_Vu_CIRCOL_19(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, S_1, MyI.UnitSystem, Smax, MeetsSmax, CC, MyL.P, OptIncludeAxial, MyXML, MyI)
                        ' Index 27 goes to the AREMA 2015 circular routine. Indexes not listed
                        ' fall back to the general ACI circular routine.
                        Case 27
                            Return Me.AREMA_2015_Vu_CIRCOL(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, S_1, MyI.UnitSystem, Smax, MeetsSmax, CC, MyL.P, OptIncludeAxial, MyXML, MyI)
                        Case CODE_AREMA_2021
                            Return Me.AREMA_2021_Vu_CIRCOL(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, S_1, MyI.UnitSystem, Smax, MeetsSmax, CC, MyL.P, OptIncludeAxial, MyXML, MyI)
                        Case Else
                            Return Me.ACI_Vu_CIRCOL(C, MyL.Mx, MyL.Vx, C.IsSpiral, V_RebarIsGood, S_1, MyI.UnitSystem, Smax, MeetsSmax, CC, MyL.P, OptIncludeAxial, MyXML, MyI)
                    End Select

            End Select
        End Function

#End Region


    End Class
End Module
