Imports System
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Math

Partial Module MOD_ConcreteDetailSection

    Partial Public Class ConcreteDetailedSection


        Public Function getEI(ByRef P3 As Object, theta As Double, Optional concreteReductionFactor As Double = 1, Optional ConsiderReinforcementBars As Boolean = False)

            Dim i As Integer
            ' EI accumulates in Single, so about seven significant digits survive.
            Dim EI As Single = 0
            Dim Ec = P3.Concrete(ConcMatIndex).E * concreteReductionFactor

            Dim y As Single
            ' More than three polygons is taken as hollow, inner polygon 2 subtracted from outer
            ' polygon 1; polygon 0 is not used.
            If MyPoly.polygons.Count > 3 Then
                y = MyPoly.polygons(1).calcI(theta) - MyPoly.polygons(2).calcI(theta)
            Else
                y = MyPoly.polygons(1).calcI(theta)
            End If
            ' Abs keeps the concrete term positive whatever sign the calcI difference has.
            EI += Abs(Ec * y)
            For i = 1 To PolyBeams.Count
                Dim Es As Single

                ' Every beam uses the modulus of steel material 0.
                Es = P3.Steel(0).E
                If PolyBeams(i - 1).polygons.Count > 2 Then
                    Dim y2 As Single = PolyBeams(i - 1).polygons(1).calcI(theta)
                    Dim y1 As Single = PolyBeams(i - 1).polygons(2).calcI(theta)
                    EI += Es * (y2 - y1)
                Else
                    Dim y2 As Single = PolyBeams(i - 1).polygons(1).calcI(theta)
                    EI += Es * y2
                End If
            Next

            ' MyRB must be set when this is True; For Each over Nothing throws.
            If ConsiderReinforcementBars Then
                Dim IR As Double = 0
                Dim ER As Double = P3.RebarSteel(RebarMatIndex).E
                For Each rb As RebarPositioned In MyRB
                    Dim D As Double = PointDistanceToLine(PL.x, PL.y, theta, rb.X, rb.Y)
                    ' Bars add ER - Ec because the concrete polygon already counts their area at
                    ' Ec; only area times distance squared to the axis through PL is added, not
                    ' the bar's own inertia.
                    IR += rb.RB.Ast * (ER - Ec) * D ^ 2
                Next
                EI += IR
            End If
            Return EI
        End Function

        Public Sub calculateLosesLFRD(ByRef RC As MOD_Materials.StructuralMaterial, ByRef ExtCneg As sNodeCl, ByRef ExtCpos As sNodeCl, ByRef CS As MOD_ConcreteSections.ConcreteSection, ByRef Concrete() As MOD_Materials.StructuralMaterial, ByRef MyI As MODprojectInfo.ProjectInformation)
            'CALCULATES THE LOSES FOR TEH INITIAL STRAND VALUE AND COMPUTES THE TOTAL STEEL TENDON LOSES SHOULD BE CALCULATED AFTER THE SECTION IS MADE COMPOSITE.
            'NEED TO GO BACK AND COMPUTE NEW FORCES FOR THE INTERNAL STRESSES
            'NEED TO PUT IN CODE TO ALLOW EITHER STANDARD PRESTRESS OR POST TENSTION (FOR BOX GIRDER AND SEGMENTAL GIRDER)
            'MAKE THE CODE ONLY DO CALCULATIONS DURING DESIGN STAGES. CURRENTl; Y ONLY DOES ONE TIME STEP FOR SERVICE STAGE

            Dim RC2 As New MOD_Materials.StructuralMaterial
            With RC2
                ' Modulus and ultimate stress come from the first strand only, so all strands are
                ' taken as one material; Fc here holds fpu = Pu_strand / Ast.
                .E = Me.MyRBprestress(0).Euser
                .Fc = (Me.MyRBprestress(0).Pu_strand) / (Me.MyRBprestress(0).RB.Ast)
                .ey = .Fc / .E
            End With

            Dim i As Integer

            Dim Apstotal As Double = 0
            Dim An As Double = 0
            Dim an1 As Double = 0
            For i = 0 To Me.MyRBprestress.GetUpperBound(0)
                Apstotal += Me.MyRBprestress(i).RB.Ast
            Next

            For i = 0 To MyPoly.slicedPolygons.Count - 1
                An += MyPoly.slicedPolygons(i).area
                an1 += MyPoly.slicedPolygons(i).calcI(0)
            Next

            ' E.g. 5 ksi at 80 percent gives fci = 4. It feeds only Eci; the loss routine's fci
            ' argument is two thirds of RC.Fc.
            Dim fci = Concrete(Me.ConcMatIndex).Fc * CS.PRS.StrengthPercentAtJacking / 100
            Dim Eci = LRFD_Ec(Concrete(Me.ConcMatIndex).g, fci, MyI)
            Dim steel_friction_correction_factor As Boolean = True



            For i = 0 To Me.MyRBprestress.GetUpperBound(0)
                Dim fpi = Me.MyRBprestress(i).Pe / Me.MyRBprestress(i).RB.Ast
                Dim fpu = RC2.Fc
                'calculate the difference in prestress force for each strand
                Dim deltaFp As Double = CalculatePrestressLossesLRFDaxial(CS.PRS.PrestressMatType, CS.PRS.ti, CS.PRS.td, CS.PRS.tf, CS.PRS.CE, Apstotal, An, RC.E, Eci, RC2.E, RC.Fc * 2 / 3, fpi, fpu, Abs(an1), CS.PRS.H, 4 * Sqrt(An), DistanceBetweenNodes(ExtCneg, ExtCpos), DistanceBetweenNodes(ExtCneg, PL), steel_friction_correction_factor)

                ' deltaFp is a stress loss, so it is multiplied by strand area to give a force.
                Me.MyRBprestress(i).Pe_f = Me.MyRBprestress(i).Pe - deltaFp * Me.MyRBprestress(i).RB.Ast 'this is the final value of the prestress
                Me.MyRBprestress(i).ep_f = Me.MyRBprestress(i).Pe_f / Me.MyRBprestress(i).RB.Ast / RC2.E 'this is the final strain of the prestress

            Next
        End Sub
        Public Sub calculateLosesLFRD(ByRef RC As MOD_Materials.StructuralMaterial, ByRef ExtCneg As sNodeCl, ByRef ExtCpos As sNodeCl, ByRef CS As MOD_ConcreteSections.ConcreteSection)
            'CALCULATES THE LOSES FOR TEH INITIAL STRAND VALUE AND COMPUTES THE TOTAL STEEL TENDON LOSES SHOULD BE CALCULATED AFTER THE SECTION IS MADE COMPOSITE.
            'NEED TO GO BACK AND COMPUTE NEW FORCES FOR THE INTERNAL STRESSES
            'NEED TO PUT IN CODE TO ALLOW EITHER STANDARD PRESTRESS OR POST TENSTION (FOR BOX GIRDER AND SEGMENTAL GIRDER)
            'MAKE THE CODE ONLY DO CALCULATIONS DURING DESIGN STAGES. CURRENTl; Y ONLY DOES ONE TIME STEP FOR SERVICE STAGE
            Dim Cnv As New ModMain.UnitConversion
            ' Cnv keeps its defaults for UnitSystem 1, which the loop below treats as US units
            ' needing no conversion.
            If MOD_3D_Project.GeneralInfo().UnitSystem > 1 Then
                Cnv = DetermineUnitConvertor(MOD_3D_Project.GeneralInfo().UnitSystem, 1)
            End If


            Dim RC2 As New MOD_Materials.StructuralMaterial
            With RC2
                .E = Me.MyRBprestress(0).Euser
                .Fc = (Me.MyRBprestress(0).Pu_strand) / (Me.MyRBprestress(0).RB.Ast)
                .ey = .Fc / .E
            End With

            Dim i As Integer

            Dim Apstotal As Double = 0
            Dim An As Double = 0
            Dim an1 As Double = 0
            For i = 0 To Me.MyRBprestress.GetUpperBound(0)
                Apstotal += Me.MyRBprestress(i).RB.Ast
            Next

            For i = 0 To MyPoly.slicedPolygons.Count - 1
                An += MyPoly.slicedPolygons(i).area
                an1 += MyPoly.slicedPolygons(i).calcI(0)
            Next

            Dim fci = MOD_3D_Project.Concrete(Me.ConcMatIndex).Fc * CS.PRS.StrengthPercentAtJacking / 100
            Dim Eci = LRFD_Ec(MOD_3D_Project.Concrete(Me.ConcMatIndex).g, fci, Project3D.GeneralInfo)
            Dim steel_friction_correction_factor As Boolean = True



            For i = 0 To Me.MyRBprestress.GetUpperBound(0)
                Dim fpi = Me.MyRBprestress(i).Pe / Me.MyRBprestress(i).RB.Ast
                Dim fpu = RC2.Fc

                If MOD_3D_Project.GeneralInfo().UnitSystem = 1 Then 'USUnits rather than SI Units

                    'calculate the difference in prestress force for each strand
                    Dim deltaFp As Double = CalculatePrestressLossesLRFDaxial(CS.PRS.PrestressMatType, CS.PRS.ti, CS.PRS.td, CS.PRS.tf, CS.PRS.CE, Apstotal, An, RC.E, Eci, RC2.E, RC.Fc * 2 / 3, fpi, fpu, Abs(an1), CS.PRS.H, 4 * Sqrt(An), DistanceBetweenNodes(ExtCneg, ExtCpos), DistanceBetweenNodes(ExtCneg, PL), steel_friction_correction_factor)

                    Me.MyRBprestress(i).Pe_f = Me.MyRBprestress(i).Pe - deltaFp * Me.MyRBprestress(i).RB.Ast 'this is the final value of the prestress
                    Me.MyRBprestress(i).ep_f = Me.MyRBprestress(i).Pe_f / Me.MyRBprestress(i).RB.Ast / RC2.E 'this is the final strain of the prestress
                Else

                    'calculate the difference in prestress force for each strand
                    Dim deltaFp As Double = Cnv.A / Cnv.F * CalculatePrestressLossesLRFDaxial(CS.PRS.PrestressMatType, CS.PRS.ti, CS.PRS.td, CS.PRS.tf, CS.PRS.CE, Apstotal * Cnv.A, An * Cnv.A, RC.E * Cnv.E, Eci * Cnv.E, RC2.E * Cnv.E, RC.Fc * 2 / 3 * Cnv.fc, fpi * Cnv.F / Cnv.A, RC2.Fc * Cnv.F / Cnv.A, Abs(an1) * Cnv.I, CS.PRS.H, 4 * Sqrt(An * Cnv.A), DistanceBetweenNodes(ExtCneg, ExtCpos) * Cnv.D, DistanceBetweenNodes(ExtCneg, PL) * Cnv.D, steel_friction_correction_factor)

                    Me.MyRBprestress(i).Pe_f = Me.MyRBprestress(i).Pe - deltaFp * Me.MyRBprestress(i).RB.Ast 'this is the final value of the prestress
                    ' The strain is taken before Pe_f is scaled by ConvFY on the next line;
                    ' swapping the two lines changes the strain.
                    Me.MyRBprestress(i).ep_f = Me.MyRBprestress(i).Pe_f / (Me.MyRBprestress(i).RB.Ast * MOD_3D_Project.GeneralInfo().ConvDX ^ 2) / (RC2.E * MOD_3D_Project.GeneralInfo().ConvE) 'this is the final strain of the prestress
                    Me.MyRBprestress(i).Pe_f /= MOD_3D_Project.GeneralInfo().ConvFY
                End If

            Next
        End Sub

        Function LRFD_Ec(ByRef wc As Double, ByRef fc As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            'assume first that the properties are in American Style NEEED TO CONVERT BEFORE RETURN
            Dim f = fc
            Dim w = wc
            Dim Eunit As Double = 1

            If MyI.UnitSystem > 1 Then
                Dim lc As New ModMain.UnitConversion
                lc = DetermineUnitConvertor(MyI.UnitSystem, 1)

                f *= lc.fc
                ' Unit weight is converted to US units along with strength before the formula.
                w *= lc.S / lc.L
                Eunit = 1 / lc.E
            End If
            Dim k1 As Double = 1
            ' Formula in kcf and ksi, e.g. w = 0.145, f = 5 gives about 120000 * 0.0210 * 1.70 =
            ' 4290; Eunit converts back to the caller's units.
            Return (120000 * k1 * w ^ (2) * (f) ^ (0.33)) * Eunit
        End Function

        Function CalculatePrestressLossesLRFDaxial(ByVal type As Integer, ByVal ti As Double, ByVal td As Double, ByVal tf As Double, ByVal CE As Double, ByVal Apstotal As Double, ByVal An As Double, ByVal Ec As Double, ByVal Eci As Double, ByVal Epsi As Double, ByVal fci As Double, ByVal fpi As Double, ByVal fpu As Double, ByVal Ig As Double, ByVal H As Double, ByVal perimeter As Double, ByVal ht As Double, ByVal yt As Double, ByVal ReturnFinalValue As Boolean)

            'Apstotal = area of prestress steel
            'An = area of the transformed section
            'Ec = Modulus of elasticity of the concrete at time to final, LRFD recommends taking as the modulus of concrete at 28 days (Ecm)
            'Eci = Modulus of elasticity of the concrete at time to initial loading Eci
            'Epsi = Modulus of elasticity of the prestressing steel
            'fci = Compressive strength of concrete at the time of initial loading or prestress
            'fpi = stress in prestressing immediately after transfer
            'fpu = tensile stresss of the prestressing steel
            'ig = moment of inertia of the transformed section

            'H = relative humidity in percent
            'perimeter = perimeter of the concrete section in or cm (the perimeter of the concrete in contact with the atmosphere or drying conditions)
            'ht = depth of the section in inches or cm
            'yt = distance to extreme tension fiber from section centroid

            Dim K_re = 30
            'Elastic Shortening of concrete
            Dim fcgp = Apstotal * fpi / An
            ' fcgp is the axial stress only, with no eccentric moment term.
            Dim deltafp_es = Epsi / Eci * fcgp
            'Creep of concrete
            Dim ep = ht / 2 'assume the prestressed tendons are at the center of the beam
            Dim et = ht / 2
            Dim e = yt - et
            ' With perimeter = 4*Sqrt(An), An / perimeter = Sqrt(An)/4, so ks is held at 1.0 for An of
            ' about 192 or more; An = 144 gives a ratio of 3 and ks = 1.06.
            Dim ks = Max(1.45 - 0.13 * An / perimeter, 1.0) 'at least 1.0; above 1.0 if An / perimeter < 3.46
            ' H = 70 gives kh = 1.0 and ksd = 1.02.
            Dim kh = 1.56 - 0.008 * H
            ' fci = 4 gives kcs = 1.0 and time factors t / (45 + t), e.g. 90 days gives 0.667.
            Dim kcs = 5 / (1 + fci)
            Dim ksd = 2 - 0.014 * H

            'time development factors
            Dim ktd_tf_ti = (tf - ti) / (61 - 4 * fci + (tf - ti))
            Dim ktd_tf_td = (tf - td) / (61 - 4 * fci + (tf - td))
            Dim ktd_td_ti = (td - ti) / (61 - 4 * fci + (td - ti))

            'creep coefficients
            Dim Fsd_tf_ti = 1.9 * ks * kh * kcs * ktd_tf_ti * ti ^ (-0.118)
            Dim Fsd_td_ti = 1.9 * ks * kh * kcs * ktd_td_ti * ti ^ (-0.118)
            Dim Fsd_tf_td = 1.9 * ks * kh * kcs * ktd_tf_td * td ^ (-0.118)

            Dim phis_td_ti = ks * ksd * kcs * ktd_td_ti * 0.00048

            ' e is yt minus half depth, with tendons assumed at mid-depth.
            Dim reduction1 = 1 / (1 + Epsi / Eci * Apstotal / An * (1 + An * e ^ 2 / Ig) * (1 + 0.7 * Fsd_td_ti))

            Dim deltafsr = phis_td_ti * Epsi * reduction1
            'Deterioration based on Creep Coefficient
            Dim deltafcd = Epsi / Eci * fcgp * Fsd_td_ti * reduction1
            'Relaxation of Prestressing Steele fpi_fpy
            Dim fpu_grade = 270
            Dim fpy = 0.9 * fpu_grade

            ' Floored at 0.55 fpy so the bracket two lines below is never negative; that loss is
            ' then floored at 1.2.
            Dim sub1 = Max(fpi - deltafp_es, 0.55 * fpy)
            ' Needs td > ti; the logarithm of zero or a negative value is not finite.
            Dim delta_frel_ti = (0.019 * (fpi / fpu) - 0.0066) * Log(24 * (td - ti), 10) * fpu
            Dim deltafre_al = Max(sub1 / K_re * (sub1 / fpy - 0.55), 1.2)
            Dim deltafre_pct = 0.025 * (fpi - deltafp_es)

            Dim deltapp As Double
            ' Types 0 and 1 reuse one relaxation value for both intervals; any other type leaves
            ' relaxation at 0.
            If type = 0 Then
                deltapp = deltafre_al
            ElseIf type = 1 Then
                deltapp = deltafre_pct
            ElseIf type = 2 Then
                deltapp = delta_frel_ti
            End If
            'CALCULATE THE LOSES AT THE FINAL TIME STEP -- total losses for the initial prestress value
            Dim deltaFT = deltafsr + deltafcd + deltapp
            '=====================================================================================================================================================================
            'at time td, then calculate the final prestress force
            'Additional shrinkage
            Dim phis_tf_td = ks * ksd * kcs * ktd_tf_td * 0.00048
            Dim reduction2 = 1 / (1 + Epsi / Eci * Apstotal / An * (1 + An * e ^ 2 / Ig) * (1 + 0.7 * Fsd_tf_td))
            Dim deltafsd = phis_tf_td * Epsi * reduction2
            Dim fppr = Apstotal * deltaFT
            ' Losses up to td reduce the compressive stress; NPP is that reduction, with the
            ' opposite sign to fcgp.
            Dim NPP = -fppr / An

            Dim deltafpd_el = Epsi / Eci * fcgp * (Fsd_tf_ti - Fsd_td_ti) * reduction2 + Epsi / Ec * NPP * Fsd_tf_td * reduction2
            ' A net gain from this term is clipped to zero.
            deltafpd_el = Max(deltafpd_el, 0)
            Dim delta_frel = (0.019 * (fpi / fpu) - 0.0066) * Log10(24 * (tf - td)) * fpu

            Dim delta_fpa As Double 'addditional prestress losses due to creep of concrete and loading of slabs
            If type = 0 Then
                delta_fpa = deltapp
            ElseIf type = 1 Then
                delta_fpa = deltapp
            ElseIf type = 2 Then
                delta_fpa = delta_frel
            End If


            Dim loss As Double = 0 'change in prestress force caused by additional losses due to creep of concrete and steel relaxation
            Dim deltaFT_final = deltafsd + deltafpd_el + delta_fpa - loss

            'CALCULATE THE LOSES AT THE FINAL TIME STEP -- total losses for the final prestress datum

            Dim final_losses = deltaFT + deltaFT_final
            ' Elastic shortening is added only on request; both callers above pass True.
            If ReturnFinalValue = True Then
                final_losses += deltafp_es
            End If
            Return final_losses
        End Function
        Public Sub prestress_strain_Concrete_calc(ByRef CM As MOD_Materials.StructuralMaterial, ByRef RM As MOD_Materials.StructuralMaterial, ByRef ecpr_Top As Double, ByRef ecpr_Bot As Double, ByRef topnode As sNodeCl, ByRef H As Double, ByRef ang As Double)

            'Prestress Resisting Forces
            Dim fsrpPr As Double = 0
            Dim Mprestress As Double = 0

            If Not IsNothing(MyRBprestress) Then
                For j = 0 To MyRBprestress.GetUpperBound(0)
                    ' Pe_f is set by calculateLosesLFRD, so losses must be computed before this
                    ' routine or the strains use whatever Pe_f already held.
                    fsrpPr += MyRBprestress(j).Pe_f
                    Mprestress += MyRBprestress(j).Pe_f * MyRBprestress(j).d
                Next

            End If

            'Construct Pprestress calculations

            Dim P1 = 0.0
            Dim P2 = 0.0
            Dim M1 = 0.0
            Dim M2 = 0.0
            Dim Ic_v As Double
            Dim Ic_M As Double



            'For the conrete (since the Elastic Modulus of the concrete may change and the location of the prestressing rebars may move we will calculate the axial and moment capacity of the concrete


            For i = 1 To MyPoly.slicedPolygons.Count - 1
                With MyPoly.slicedPolygons(i)
                    Dim li As Double = Return_MomentArmFromLine(.centroid, topnode, ang)

                    ' Slices with no area add nothing.
                    If .area > 0 Then
                        Ic_v = .area * CM.E * (1 - li / H)
                        Ic_M = Ic_v * .centroid.d
                        P1 += Ic_v
                        M1 += Ic_M
                        Ic_v = .area * CM.E * (li / H)
                        Ic_M = Ic_v * .centroid.d
                        P2 += Ic_v
                        M2 += Ic_M
                    End If

                End With
            Next

            'Rebar
            If Not IsNothing(MyRB) Then
                For i = 0 To MyRB.GetUpperBound(0)
                    Dim pt As New sNodeCl
                    pt.x = MyRB(i).X
                    pt.y = MyRB(i).Y
                    Dim li = Return_MomentArmFromLine(pt, topnode, ang)

                    ' Bars use the full RM.E with no deduction for displaced concrete, unlike
                    ' getEI.
                    Ic_v = MyRB(i).RB.Ast * RM.E * (1 - li / H)
                    Ic_M = Ic_v * li
                    P1 += Ic_v
                    M1 += Ic_M
                    Ic_v = MyRB(i).RB.Ast * RM.E * (li / H)
                    Ic_M = Ic_v * li
                    P2 += Ic_v
                    M2 += Ic_M
                Next
            End If


            ' Strain varies linearly with depth, eps(li) = ecpr_Top*(1 - li/H) + ecpr_Bot*li/H, so
            ' P1, P2 and M1, M2 weight the top and bottom strains; these two lines solve force and
            ' moment balance against the prestress. M1 of zero gives a division by zero.
            ecpr_Bot = (-fsrpPr + P1 * Mprestress / M1) / (P2 - P1 * M2 / M1)
            ecpr_Top = (-fsrpPr - P2 * ecpr_Bot) / P1

        End Sub
        Public Sub GenerateEnvelopeGFRP(ByRef RC As MOD_Materials.StructuralMaterial, ByRef RS As MOD_GFRP_Material.GFRP_Material, ByRef ang As Double, ByRef CD As MOD_ConcreteCode.ConcreteCode, ByRef isSpiral As Boolean, ByRef CS As MOD_ConcreteSections.ConcreteSection, ByRef PHI_MAT As Double)


            ' Compression is negative, so the top fibre starts at the concrete's ultimate strain
            ' with a negative sign.
            Dim eutop = -RC.eru
            IterateStrainsGFRP(ang, eutop, RC, RS, CD, isSpiral, CS, PHI_MAT)


        End Sub

    End Class


End Module
