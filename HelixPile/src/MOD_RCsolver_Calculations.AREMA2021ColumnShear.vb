' Computes AREMA shear capacity for circular reinforced concrete columns, and sends general shear
' and concrete shear-stress requests to the routine for the active design code family. The
' circular check converts inputs to US units and combines a concrete term with a steel term. It
' then applies an upper steel limit, spacing limits, an optional spiral volumetric check and a
' minimum area check, setting the capacity to zero on any failure and converting the result back
' at the end. Each step also adds a line to the MyXML report. Separate helpers clamp material
' indices on beam, column and slab sections and copy concrete and rebar strengths onto them before
' analysis.
Imports CBIOS.NDESIGN.ManipulationCode.ControlFunctions
Imports HelixPile.MOD_Materials
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MODprojectInfo
Imports Microsoft.Office.Interop.Word
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_Loads

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

        ''' <summary>
        ''' Returns the factored shear capacity of a circular section under AREMA rules, in the
        ''' caller's force units. It is 0 when the steel exceeds the upper limit, a spiral fails
        ''' the minimum volumetric ratio, or the spacing or minimum area fails. It also sets
        ''' V_RebarIsGood, MeetsSmax, Smax1 and adds to OUTtext.
        ''' </summary>
        Public Function AREMA_2021_Vu_CIRCOL(ByRef SL As ConcreteSection, ByVal Mu As Double, ByVal Vu As Double,
                                             ByRef IsSpiral As Boolean, ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, ByVal MyU As Integer, ByRef Smax1 As Double,
                                             ByRef MeetsSmax As Boolean, ByRef CC As ConcreteCode, ByVal Nu As Double, ByRef OptionIncludeAxial As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            'OPTION CONTROL
            AREMA_2021_Vu_CIRCOL = 0.0
            ' Spacing is read from the caller's section in its own units and is converted below
            ' with the other inputs.
            Dim MaxSpacing As Double = SL.Sv
            'variables
            Dim FI As Double 'strength reduction factor
            Dim Ash_total As Double 'total area of stirrups used for shear reinfocement
            Dim d_to_steel As Double 'depth to steel measured from the top of concrete
            Dim MaxForce_Vc As Double 'max force to be carried by concrete
            Dim U As ModMain.UnitConversion
            Dim M_Ag As Double
            Dim DistMax_shear As Double
            ' All geometry and strength reads below use MyC, which SL.Copy fills; ModifyUnits is
            ' applied to MyC, not to SL.
            Dim MyC As New ConcreteSection(0)
            SL.Copy(MyC)
            ' The bar area of the shear set is doubled to count two legs crossing the shear plane;
            ' the minimum area check uses this total, while the spiral routines use half of it as
            ' one bar.
            Ash_total = SL.Rv.Ast * 2.0
            '===================================================== CONVERT TO US UNITS
            M_Ag = MyC.A
            ' Unit indices of 2 or more are converted from UnitConvert(MyU - 1) to UnitConvert(0);
            ' U is assigned only here, and the back-conversion at the end runs under the same
            ' condition.
            If (MyU >= 2) Then
                U = ModMain.DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
                MyC.ModifyUnits(U, False)
                Vu = Vu * U.F
                Nu = Nu * U.F
                Mu = Mu * U.M
                MaxSpacing = MaxSpacing * U.Dx
                Ash_total = Ash_total * U.A
                M_Ag = M_Ag * U.A
            End If
            ' The area used with the concrete stress is capped at the gross circle of diameter H;
            ' e.g. H = 36 in gives 3.1416 × 1296 / 4 = 1017.9 in2, so any larger section area is
            ' reduced to that.
            M_Ag = Math.Min(M_Ag, (Math.PI) * (MyC.H ^ 2) / 4)
            '===================================================== GET CONCRETE CAPACITY ================================================================
            FI = CC.Fv
            MaxForce_Vc = CC.Fv
            Dim fy_shear As Double
            fy_shear = MyC.Fy
            MyXML.Add_TwoParameterMultiply("Shear steel provided A", "vs", "2", "", SL.Rv.Name, "", Math.Round(Ash_total, 4), "in2")
            MyXML.Add_SimpleEqual(GREEK_PHI, "v", Math.Round(FI, 3), "")
            ' Effective shear depth is the diameter less twice the cover of the first top bar row,
            ' then raised to at least 0.8H; e.g. H = 36, C = 3 gives 30 in (above 28.8), while C =
            ' 5 gives 26, so 28.8 is used.
            d_to_steel = MyC.H - 2 * MyC.RStop(0).C
            MyXML.Add_TwoParameterSubtract("Shear depth d", "v", "D", "", "2C", "", Math.Round(d_to_steel, 3), " in")
            d_to_steel = Math.Max(d_to_steel, 0.8 * MyC.H)

            MyXML.Add_TwoParameterMaxComma("Shear depth d", "v", "d", "", "0.8 D", "", Math.Round(d_to_steel, 3), "in")
            Dim pw As Double = MyC.Return_ACI_pw(d_to_steel)
            ' Circle area on the effective depth, used for the steel upper limit, the 0.05 floor
            ' on required steel force and the minimum area call; d = 30 in gives 706.86 in2.
            Dim Av_circ As Double = Math.PI * (d_to_steel ^ 2) / 4
            MyXML.Add_SimpleEqual("Circular shear area A", "vc", Math.Round(Av_circ, 2), "in2")
            Dim CPRJ As New ProjectInformation
            ' A freshly reset ProjectInformation is passed to the stress and limit helpers instead
            ' of MyI.
            ResetProjectInfo(CPRJ, 1)
            Dim CONC_Vc As Double = AREMA_2021_Shear_stress_vc(MyC.Fc, MyXML, Ash_total, 0.0, Nu, M_Ag, pw, d_to_steel, CPRJ, Mu, Vu, False)
            Dim CONC_Vc_capacity As Double
            ' Concrete capacity is phi times the stress from the AREMA routine times the capped
            ' gross area, not the circle on d.
            CONC_Vc_capacity = FI * CONC_Vc * M_Ag
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "c", Math.Round(FI, 3), "", Math.Round(CONC_Vc, 3), "", Math.Round(CONC_Vc_capacity, 3), " k")
            Dim CONC_Vs_capacity As Double
            ' Steel capacity is CC.Fv times the ACI column steel strength for the converted
            ' spacing, two-leg area, yield strength and depth.
            CONC_Vs_capacity = MaxForce_Vc * ACI_Vs_COL(MaxSpacing, Ash_total, fy_shear, d_to_steel, IsSpiral, MyXML)
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "s", Math.Round(MaxForce_Vc, 3), "", "V", "s", Math.Round(CONC_Vs_capacity, 3), "k")
            '============================================================== CHECK MAX STEEL CAPACITY ================================================
            Dim Cmax_shear As Double
            ' Fc is scaled by 1000 for the square root and the product divided by 1000; Fc = 4 and
            ' Av_circ = 706.86 give 4 × 63.25 × 706.86 / 1000 = 178.8 k.
            Cmax_shear = 4 * Math.Sqrt(MyC.Fc * 1000) * Av_circ / 1000
            ' The result of this call is not kept; the limit tested next is Cmax_shear.
            ACI_318_Shear_stress_MaxSteelForce(MyC.Fc, Av_circ, MyXML, CPRJ)
            ' The factored steel capacity is tested against twice Cmax_shear, that is 8√f'c on the
            ' circle area; with the numbers above the bound is 357.7 k.
            If CONC_Vs_capacity > 2 * Cmax_shear Then
                V_RebarIsGood = False
                MyXML.Add_SimpleEqual("Provided strength steel " & GREEK_PHI & "V", "s", Math.Round(CONC_Vs_capacity, 3), "k exceeds maximum permitted.")
                MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                OUTtext = OUTtext & "Shear reinf greater than upper limit" & vbNewLine
            Else
                '================================================================ MAKE ANALYSIS =========================================================
                AREMA_2021_Vu_CIRCOL = CONC_Vs_capacity + CONC_Vc_capacity
                ' The sign of Vu is ignored; the minimum reinforcement and spacing checks run only
                ' when the demand exceeds half the factored concrete capacity.
                If Math.Abs(Vu) > CONC_Vc_capacity / 2 Then
                    'this if nsures minimum shear reinforcement based on shear exceeding half of the provided concrete capacity
                    MyXML.Add_SimpleText("Applied shear force Vu=" & Math.Round(Vu, 3) & "k exceeds half of concrete strength 0.5Vc")
                    Dim Vs_req As Double
                    Dim Vsreq1 As Double

                    ' Example: Vu = 150 k and φVc = 200 k give 150 − 100 = 50 k; with Av_circ =
                    ' 706.86 the floor 0.05 × 706.86 = 35.3 k does not govern, so Vs_req = 50 k.
                    Vsreq1 = Math.Abs(Vu) - CONC_Vc_capacity / 2
                    MyXML.Add_TwoParameterSubtract("Required reinforcement strength V", "s.req1", "V", "u", "0.5 " & GREEK_PHI & "V", "c", Math.Round(Vsreq1, 3), "k")

                    Vs_req = Math.Max(Vsreq1, 0.05 * Av_circ)
                    MyXML.Add_TwoParameterMaxComma("V", "s.req", "V", "s.req1", "0.05 A", "c", Math.Round(Vs_req, 3), "k")

                    ' The required steel force selects the spacing limit: below Cmax_shear it is
                    ' the smaller of d/2 and 24 in, otherwise the smaller of d/4 and 12 in; d = 30
                    ' gives 15 in or 7.5 in.
                    If Vs_req < Cmax_shear Then
                        DistMax_shear = Math.Min((d_to_steel / 2), 24)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.5 d", "", "24 inch", "", Math.Round(DistMax_shear, 3), "inch")
                        If IsSpiral Then 'this is only for spirals NOT FOR STIRRUPS
                            Dim p_calc As Double 'this is a volumetric ratio needed for
                            Dim vc_compressioncore_dia As Double
                            Dim p_min As Double 'based on the compression-controlled cases when Fc<=10ksi
                            ' d_to_steel is recomputed here without the 0.8H floor, and on spiral
                            ' paths this value is what the minimum area call below receives.
                            d_to_steel = MyC.H - 2 * MyC.RStop(0).C
                            ' Core diameter is d less one bar diameter recovered from a single leg
                            ' area; a 0.31 in2 leg gives √(4 × 0.31 / π) = 0.628 in.
                            vc_compressioncore_dia = d_to_steel - Math.Sqrt(4 * (Ash_total / 2) / Math.PI)
                            p_calc = SpiralVolumetricRatio(vc_compressioncore_dia, d_to_steel, Ash_total / 2.0, MaxSpacing)
                            ' Only the code index Code_AREMA_2015 applies the 3 in pitch cap and
                            ' the volumetric ratio test; for other indices the spiral goes
                            ' straight on to the spacing check.
                            If CC.Index = Code_AREMA_2015 Then
                                DistMax_shear = Math.Min(DistMax_shear, 3)
                                MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "S", "max", "3 inch", "", Math.Round(DistMax_shear, 3), "inch")
                                ' The minimum ratio is built from the capped gross area, the area
                                ' of a circle of diameter d, and both material strengths.
                                p_min = AREMA_MinSpiralVolumeRatioUSunits(M_Ag, Math.PI * d_to_steel ^ 2 / 4, MyC.Fc, MyC.Fy)
                                MyXML.Add_SimpleEqual("p", "s.min", Math.Round(p_min, 5), " min spiral volumetric ratio EQ 2-7")
                                If p_calc < p_min Then
                                    V_RebarIsGood = False
                                    MyXML.Add_SimpleText("Volumetric spiral ratio does not meet min requirements. Capacity set to zero.")
                                    AREMA_2021_Vu_CIRCOL = 0.0
                                    ' The jump bypasses the spacing and minimum area checks; Smax1
                                    ' then reports the pitch limit already reduced to 3 in or
                                    ' less.
                                    GoTo FINALIZE
                                End If
                            End If
                        End If
                        ' On excess spacing the jump skips the minimum area check. The value
                        ' returned is 0.
                        If (MaxSpacing > DistMax_shear) Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            AREMA_2021_Vu_CIRCOL = 0.0
                            OUTtext = OUTtext & "Shear reinf. spacing greater than d/2." & vbNewLine
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.5d or 24inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                            GoTo FINALIZE
                        End If
                    Else
                        ' Same sequence as the d/2 branch, but with the tighter limits that apply
                        ' when the required steel force reaches Cmax_shear.
                        DistMax_shear = Math.Min((d_to_steel / 4), 12)
                        MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "0.25 d", "", "12 inch", "", Math.Round(DistMax_shear, 3), "inch")
                        If IsSpiral Then 'this is only for spirals NOT FOR STIRRUPS
                            Dim p_calc As Double 'this is a volumetric ratio needed for
                            Dim vc_compressioncore_dia As Double
                            Dim p_min As Double 'based on the compression-controlled cases when Fc<=10ksi
                            d_to_steel = MyC.H - 2 * MyC.RStop(0).C
                            vc_compressioncore_dia = d_to_steel - Math.Sqrt(4 * (Ash_total / 2) / Math.PI)
                            p_calc = SpiralVolumetricRatio(vc_compressioncore_dia, d_to_steel, Ash_total / 2.0, MaxSpacing)
                            If CC.Index = Code_AREMA_2015 Then
                                DistMax_shear = Math.Min(DistMax_shear, 3)
                                MyXML.Add_TwoParameterMinComma("Max shear bar spacing S", "max", "S", "max", "3 inch", "", Math.Round(DistMax_shear, 3), "inch")
                                p_min = AREMA_MinSpiralVolumeRatioUSunits(M_Ag, Math.PI * d_to_steel ^ 2 / 4, MyC.Fc, MyC.Fy)
                                MyXML.Add_SimpleEqual("p", "s.min", Math.Round(p_min, 5), " min spiral volumetric ratio EQ 2-7")
                                If p_calc < p_min Then
                                    V_RebarIsGood = False
                                    MyXML.Add_SimpleText("Volumetric spiral ratio does not meet min requirements. Capacity set to zero.")
                                    AREMA_2021_Vu_CIRCOL = 0.0
                                    GoTo FINALIZE
                                End If
                            End If
                        End If
                        If (MaxSpacing > DistMax_shear) Then
                            V_RebarIsGood = False
                            MeetsSmax = False
                            AREMA_2021_Vu_CIRCOL = 0.0
                            ' In this branch OUTtext is assigned rather than appended, so earlier
                            ' messages in it are replaced.
                            OUTtext = "Shear reinf. spacing greater than d/4." & vbNewLine
                            MyXML.Add_SimpleText("Shear spacing is greater than 0.25d or 12inches, does not meet ACI requirements.")
                            MyXML.Add_SimpleText("Shear capacity strength set to zero.")
                            GoTo FINALIZE
                        End If
                    End If
FINALIZHE:
                    ' Reached when the spacing and any spiral checks pass; the provided two-leg
                    ' area must reach the AREMA minimum for the current spacing, strengths and
                    ' depth.
                    Dim Avmin1 As Double
                    Dim Avmin2 As Double
                    ' The same depth is passed for both depth arguments.
                    Avmin1 = AREMA_AvMin(MyC.Fc, MyXML, Av_circ, CC, MaxSpacing, MyC.Fy, d_to_steel, d_to_steel, CPRJ, IsSpiral)
                    Avmin2 = Avmin1
                    If Ash_total < Avmin2 Then
                        V_RebarIsGood = False
                        MyXML.Add_SimpleText("Shear reinforcement does not meet minimum area requirements. Capacity set to zero.")
                        OUTtext = "Shear reinf. does not meet min. area requirements" & vbNewLine
                        V_RebarIsGood = False
                        AREMA_2021_Vu_CIRCOL = 0.0
                    Else
                        V_RebarIsGood = True
                        ' When demand exceeds 0.5φVc, the reported capacity is the full steel term
                        ' plus only half the concrete term; Vs = 100 k and φVc = 200 k give 200 k,
                        ' replacing the full sum set earlier.
                        AREMA_2021_Vu_CIRCOL = CONC_Vs_capacity + CONC_Vc_capacity / 2.0
                        MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", GREEK_PHI & "V", "s", "0.5 " & GREEK_PHI & "V", "c", Math.Round(AREMA_2021_Vu_CIRCOL, 3), "k")
                    End If
                Else
                    MyXML.Add_SimpleText("Applied shear force Vu=" & Math.Round(Vu, 3) & "k does not exceed half of concrete strength 0.5Vc")
                    ' Low demand uses the same Vs + 0.5φVc combination, and V_RebarIsGood is set
                    ' without spacing or area checks.
                    AREMA_2021_Vu_CIRCOL = CONC_Vs_capacity + CONC_Vc_capacity / 2.0
                    V_RebarIsGood = True
                    MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n", "V", "s", "0.5 V", "c", Math.Round(AREMA_2021_Vu_CIRCOL, 3), "k")
                End If
            End If
FINALIZE:
            ' On the upper-limit path DistMax_shear was never assigned, so Smax1 comes back as 0;
            ' otherwise it is the governing spacing limit in US units.
            Smax1 = DistMax_shear
            If MyU >= 2 Then
                ' Force and spacing are divided by the factors applied on entry, so the caller
                ' receives its own units; the two report lines are written only in this converted
                ' case.
                AREMA_2021_Vu_CIRCOL = AREMA_2021_Vu_CIRCOL * (1.0 / U.F)
                Smax1 = Smax1 * (1 / U.Dx)
                MyXML.Add_SimpleEqual("Max. shear reinforcement spacing S", "max", Math.Round(Smax1, MyI.RoundDX), MyI.UnitD)
                MyXML.Add_SimpleEqual(GREEK_PHI & "V", "n", Math.Round(AREMA_2021_Vu_CIRCOL, 3), MyI.UnitF)
            End If
        End Function

        ''' <summary>
        ''' Runs the full analysis with the active concrete code from ConcreteCodes; any exception
        ''' is caught and discarded, so Calcs_Resulted stays False and that flag is the caller's
        ''' only sign of failure.
        ''' </summary>
        Public Sub AnalyzeConcreteElementsForAllItems(ByRef OptResclice As Boolean, ByRef OptCalculate As Boolean, ByRef Calcs_Resulted As Boolean, ByRef MyXMLresults As MyXML_Result, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Calcs_Resulted = False
            Try
                AnalyzeConcreteElementsForAllItems(OptResclice, OptCalculate, MyXMLresults, ConcreteCodes(CurrentConcreteCode), Concrete, RebarSteel, MyGeneralInfo, P3)
                Calcs_Resulted = True
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Applies the same material transfer to beam sections, column sections and slab sections
        ''' in turn.
        ''' </summary>
        Private Sub PassMaterialPropertiesToItems(ByRef ELB() As ConcreteSection, ByRef ELC() As ConcreteSection, ByRef ELS() As Slab_Section, ByRef CMAT() As StructuralMaterial, ByRef RMAT() As StructuralMaterial)
            'matIndex=0: no steel yet defined but CMAT IF THERE ARE LOADED ITEMS, ARE DEFINED: THE FIRST MATERIAL HAS BEEN ASSIGNED TO THE VERY ITEM: they are defined by defauklt at zero level
            '_________________________________Pass REINFORCEMENT properties______________________
            PassMaterialPropertiesToSections(ELB, CMAT, RMAT)
            PassMaterialPropertiesToSections(ELC, CMAT, RMAT)
            PassMaterialPropertiesToSlabSections(ELS, CMAT, RMAT)
        End Sub


        Private Sub PassMaterialPropertiesToSections(ByRef CS() As ConcreteSection, ByRef CMAT() As StructuralMaterial, ByRef RMAT() As StructuralMaterial)
            ' Indices are clamped into 0 through the upper bound and written back to the section,
            ' e.g. with three rebar materials (bound 2) an index of 5 becomes 2 and −1 becomes 0,
            ' keeping the lookups inside the arrays.
            Dim RM As Integer = RMAT.GetUpperBound(0)
            Dim Cm As Integer = CMAT.GetUpperBound(0) 'even though this is only = 0, this indicates that at matindex = 0 the default material is defined
            For Each item In CS
                item.RebarMatIndex = Math.Max(Math.Min(item.RebarMatIndex, RM), 0)
                item.ConcMatIndex = Math.Max(Math.Min(item.ConcMatIndex, Cm), 0) 'minimum = 0: first mat assigned
                item.Fc = CMAT(item.ConcMatIndex).Fc
                ' Fy is taken from the rebar material's Fb field.
                item.Fy = RMAT(item.RebarMatIndex).Fb
                'We do not add steel to the sections here. this is done later outside the slesolver, in the Concrete_PMM_CALCS_AndSetupSectionLists 
            Next
        End Sub


        ''' <summary>
        ''' Slab counterpart of the section routine, with the same clamping and the same Fc and Fy
        ''' transfer.
        ''' </summary>
        Private Sub PassMaterialPropertiesToSlabSections(ByRef CS() As Slab_Section, ByRef CMAT() As StructuralMaterial, ByRef RMAT() As StructuralMaterial)
            Dim RM As Integer = RMAT.GetUpperBound(0)
            Dim Cm As Integer = CMAT.GetUpperBound(0) 'even though this is only = 0, this indicates that at matindex = 0 the default material is defined
            For Each item In CS
                item.RebarMatIndex = Math.Max(Math.Min(item.RebarMatIndex, RM), 0)
                item.ConcMatIndex = Math.Max(Math.Min(item.ConcMatIndex, Cm), 0) 'minimum = 0: first mat assigned
                item.Fc = CMAT(item.ConcMatIndex).Fc
                item.Fy = RMAT(item.RebarMatIndex).Fb
                'We do not add steel to the sections here. this is done later outside the slesolver, in the Concrete_PMM_CALCS_AndSetupSectionLists 
            Next
        End Sub

        '========================================================================================================================================
        '================================================      V SHEAR      =====================================================================
        '========================================================================================================================================


        Public Function ConcreteSection_ConcreteShearStrengthStress(ByRef C As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef MyL As BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As ProjectInformation, ByRef OptTreatAsSlab As Boolean, ByRef PHI_MAT_GFRP As Double, Optional ByRef Mpls As Double = 0.0, Optional ByRef Mpl As Double = 0.0) As Double
            ' Sections with steel beams go to the composite routine; otherwise GFRP takes
            ' precedence over the design code, then the code family picks the routine, and a
            ' family not listed returns 0.
            If Not C.HasSteelBeams Then
                If C.UseGFRP Then
                    Dim GFRP_mat As GFRP_Material = Project3D.GFRP_Materials(C.GFRPmatIndex)
                    Return GFRP_LRFD_ShearCapacity(C, GFRP_mat, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, False, False, PHI_MAT_GFRP) 'return the same function, simply by the shear capacity calculated by the Gfrp_LRFD_shearcapacity function= only stressed based controlled
                End If
                If CC.IsACI Then
                    Return ACI_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
                ElseIf CC.IsEC2 Then
                    ' The Eurocode route gets only the axial load from MyL and does not receive
                    ' V_RebarIsGood, Smax or MeetsSmax, so those keep their incoming values on
                    ' this path.
                    Return EC2_Column_Shear_Capacity(C, OptTreatAsSlab, MyI, CC, MyXML, OptIncludeAxial, MyL.P)
                ElseIf CC.IsAS3600 Or CC.IsAS3600_2018 Then
                    Return AS_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
                ElseIf CC.IsCSA Then
                    Return CSA_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, C.IsDrilledPile)
                ElseIf CC.IsIS456 Then
                    Return IS456_2000_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
                End If
            Else
                Return CompositeShearCapacityEC4BASE(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, Mpls, Mpl)
            End If
        End Function

        ''' <summary>
        ''' Routes exactly as ConcreteSection_ConcreteShearStrengthStress does, branch for branch,
        ''' with the same arguments.
        ''' </summary>
        Public Function ConcreteSection_ShearCapacity(ByRef C As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef MyL As BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef V_RebarIsGood As Boolean, ByRef Smax As Double, ByVal MeetsSmax As Boolean, ByRef MyI As ProjectInformation, ByRef OptTreatAsSlab As Boolean, ByRef PHI_MAT_GFRP As Double, Optional ByRef Mpls As Double = 0.0, Optional ByRef Mpl As Double = 0.0) As Double
            If Not C.HasSteelBeams Then
                If C.UseGFRP Then
                    Dim GFRP_mat As GFRP_Material = Project3D.GFRP_Materials(C.GFRPmatIndex)
                    Return GFRP_LRFD_ShearCapacity(C, GFRP_mat, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, False, False, PHI_MAT_GFRP) 'return the same function, simply by the shear capacity calculated by the Gfrp_LRFD_shearcapacity function= only stressed based controlled
                End If
                If CC.IsACI Then
                    Return ACI_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
                ElseIf CC.IsEC2 Then
                    Return EC2_Column_Shear_Capacity(C, OptTreatAsSlab, MyI, CC, MyXML, OptIncludeAxial, MyL.P)
                ElseIf CC.IsAS3600 Or CC.IsAS3600_2018 Then
                    Return AS_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
                ElseIf CC.IsCSA Then
                    Return CSA_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, C.IsDrilledPile)
                ElseIf CC.IsIS456 Then
                    Return IS456_2000_BeamShearCapacity(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab)
                End If
            Else
                Return CompositeShearCapacityEC4BASE(C, CC, MyXML, MyL, OptIncludeAxial, V_RebarIsGood, Smax, MeetsSmax, MyI, OptTreatAsSlab, Mpls, Mpl)
            End If
        End Function

        '==========================================================================================================================================================
        '------------------------ CONCRETE SECTIONS STRENGTHS: vc,Tc,Pc,Mc -------------------------------------------------------------------------------------
        '==========================================================================================================================================================

        Public Function ConcreteSection_vc(ByRef C As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef MyL As BeamLoad, ByRef OptIncludeAxial As Boolean, ByRef MyI As ProjectInformation, ByRef OptTreatAsSlab As Boolean, ByRef PHI_MAT_GFRP As Double) As Double
            ' Returns the concrete-only shear term for the active code family; GFRP and steel-beam
            ' sections get no separate branch here, and a family not listed returns 0.
            If CC.IsACI Then
                Return ACI_vc(C, CC, MyXML, False, MyI, MyL)
            ElseIf CC.IsEC2 Then
                Return EC2_vc(C, OptTreatAsSlab, MyI, CC, MyXML, OptIncludeAxial, MyL.P)
            ElseIf CC.IsAS3600 Or CC.IsAS3600_2018 Then
                ' The AS route receives the axial load, the Mx moment and the magnitude of Vx from
                ' the load.
                Return AS_vc(C, CC, MyL.P, MyL.Mx, MyXML, False, MyI, Math.Abs(MyL.Vx), OptTreatAsSlab)
            ElseIf CC.IsCSA Then
                Return CSA_vc(C, CC, MyXML, False, MyI, MyL)
            ElseIf CC.IsIS456 Then
                Return IS456_2000_vc(C, MyI.UnitSystem, CC, MyL.P, OptIncludeAxial, MyXML, MyI, OptTreatAsSlab, False)
            End If
        End Function
    End Class
End Module
