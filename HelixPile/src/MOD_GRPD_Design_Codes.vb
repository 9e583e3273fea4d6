''' <summary>
''' Holds a shared list of GFRP design-code records and a class whose shared functions compute GFRP
''' shear resistance, material reduction factors, the cracking-based minimum moment, the shrinkage
''' reinforcement ratio and limits on lateral reinforcement. Shear flows from Return_Vf_LRFD, which
''' reads stirrup area and shear depth from the section, into Return_Vf_LRFD_DET. That function
''' picks a bend radius, reduces the bar strength, caps it by the bend and strain limits, and hands
''' circular and star sections to Vs_COL. Each step is written to the MyXML_Result report. Several
''' functions convert inputs into unit system 1, apply fixed constants, and then convert the result
''' back to the project's units.
''' </summary>
Module MOD_GRPD_Design_Codes

    ''' <summary>
    ''' Shared by the whole application. SetStandardCodes clears and refills whatever list it is
    ''' given, so it must be called before this list holds any entries.
    ''' </summary>
    Public GFRPcodes As New List(Of GFRP_DesignCode)

    ''' <summary>
    ''' The instance fields are user-editable factors. None of the shared functions below read them:
    ''' Return_Ce and Return_Cc keep their own local constants.
    ''' </summary>
    Class GFRP_DesignCode
        ''''''''''''''''''''  THESE CAN BE CHANGED BY THE USER ''''''''''''''''''''''
        Public CodeName As String
        Public Cc As Double = 0.3   'Creep multiplier
        Public Ce_Earth As Double = 0.7     'Durability multiplier,AASHTO implies soil is the most afrressive environment
        Public Ce_Str As Double = 0.8     'Durability multiplier
        Public FS_LRFD As Double = 1.33   'Safety factor for converting material resistance factors to working stress strength factors

        '   ASSOCIATED EQUATIONS ARE PRESENTED IN AASHTO GFRP-2 CODE (Slightly Modified form AASHTO LRFD 2.4)

        '    Multiplied By                  (+)| Dead, Erath Retaining Walls, Rock and Soil Anchors, 
        '   Ce*Cc                           (-)| Alum. Box Culverts, Buried Structures,  Joints to PVC pipe, Temp
        '--------------------      =0.7*0.3   (*)| Secondary Members

        '                                      (+)| Water to 10ksi concrete, Pier Tips, Other Permanent Loads
        '   Ce*Cc                           (-)| Dead Load Lateral EP and EH
        '--------------------      =0.8*0.3   (*)| Vehicular Loading, 
        '                                      | Lateral BR, 
        '                                      | Soil-Structure Interaction

        '                                      (+)| All other loads
        '   Ce*Cc                           (-)| 
        '--------------------      =0.8*1.0   (*)| Strength Designs For Steel Reinforced PC sections

        '                                      (+)| All other loads
        '   Ce                              (-)| 
        '--------------------      =0.8       (*)| Strength Designs For Reinforced Concrete Grade Beams (designed to ACI-318)


        '                                      (+)| 
        '   Ce                        (-)| 
        '--------------------      =0.5      (*)| Grade Beam Shear Design

        Shared Sub SetStandardCodes(ByRef g As List(Of GFRP_DesignCode))
            ' Clearing first lets repeated calls reset the list instead of appending duplicate
            ' standard codes.
            g.Clear()

            ' A new instance keeps the field defaults, so the standard entry carries Cc 0.3,
            ' Ce_Earth 0.7, Ce_Str 0.8 and FS_LRFD 1.33.
            Dim AASHTO_GFRP_2 = New GFRP_DesignCode
            AASHTO_GFRP_2.CodeName = "AASHTO GFRP-2"

            g.Add(AASHTO_GFRP_2)

        End Sub

#Region "AASHTO GFRP 2"
        ''' <summary>
        ''' Computes stirrup shear resistance using the section's own bar Rv and spacing Sv. The
        ''' stirrup area, chosen by TreatAsSlab, is also passed back through Asw_Calc so callers can
        ''' report it. The shear depth is chosen by OptLookAtBot.
        ''' </summary>
        Shared Function Return_Vf_LRFD(ByRef M As GFRP_Material, ByRef PHI_MAT As Double, _
                                        ByRef SEC As ConcreteSection, _
                                        ByRef MyI As ProjectInformation, ByVal OptLookAtBot As Boolean, ByRef myxml As MyXML_Result,
                                        ByVal TreatAsSlab As Boolean, ByRef Asw_Calc As Double) As Double

            Dim Av As Double = SEC.Return_Asw(TreatAsSlab)

            Asw_Calc = Av

            Dim dv As Double = SEC.Return_Dv(OptLookAtBot)

            Return Return_Vf_LRFD_DET(M, PHI_MAT, SEC, MyI, OptLookAtBot, myxml, dv, Av, SEC.Rv, SEC.Sv)

        End Function

        Shared Function Return_Vf_LRFD_DET(ByRef M As GFRP_Material, ByRef PHI_MAT As Double, _
                                        ByRef SEC As ConcreteSection, _
                                        ByRef MyI As ProjectInformation, ByVal OptLookAtBot As Boolean, ByRef myxml As MyXML_Result,
                                           ByRef dv As Double, ByRef Av As Double, ByRef Rv As Rebar, ByRef sv As Double) As Double


            ' The default bend radius is three bar diameters. Circular, tube and star sections
            ' replace it with half the distance between opposite bar centrelines. For example,
            ' H=24, c=2 and Db=0.5 give 0.5*(24-4-0.5)=9.75.
            Dim r_bent As Double = 3 * Rv.D
            Dim IsColumn As Boolean

            Select Case SEC.Type
                Case ConcreteSection.ConcreteSectionType.CIRCULAR, _
                    ConcreteSection.ConcreteSectionType.CIRCULAR_tube, _
                    ConcreteSection.ConcreteSectionType.STAR
                    r_bent = 0.5 * (SEC.H - 2 * SEC.RStop(0).C - Rv.D)
                    myxml.Add_SimpleEqual("r", "bent", "0.5(D - 2 c - Dbar) =" & Math.Round(r_bent, MyI.RoundDX), MyI.UnitD)
                    IsColumn = True
                Case Else
                    myxml.Add_TwoParameterMultiply("r", "bent", "3", , "D", "bar", Math.Round(r_bent, MyI.RoundDX), MyI.UnitD)
                    Dim UNIT_ONE As Double = 1
                    ' Expresses one unit of the base system in the project's length units by the
                    ' ratio of Dx factors, so the bar-size threshold means the same size in every
                    ' unit system.
                    If MyI.UnitSystem > 1 Then UNIT_ONE *= ModMain.UnitConvert(0).Dx / ModMain.UnitConvert(MyI.UnitSystem - 1).Dx
                    ' Only non-circular sections reach this test. A bar above the threshold gets a
                    ' 4Db radius, so the fb factor below rises from 0.45 to 0.5.
                    If Rv.D > UNIT_ONE Then
                        myxml.Add_SimpleText("Shear bar greater than one inch, bent set to:")
                        r_bent = 4 * Rv.D
                        myxml.Add_TwoParameterMultiply("r", "bent", "4", , "D", "bar", Math.Round(r_bent, MyI.RoundDX), MyI.UnitD)
                    End If
            End Select

            'Design Limit State
            Dim fy As Double = M.GetFy(Rv.D)
            myxml.Add_SimpleEqual("f", "y.bar", Math.Round(fy, MyI.RoundF + 1), MyI.UnitFy & ", depends on bar size for GFRP")
            myxml.Add_SimpleEqual(GREEK_PHI, "mat", Math.Round(PHI_MAT, 3), " material strength reduction factor")
            Dim fd As Double = fy * PHI_MAT

            myxml.Add_TwoParameterMultiply("f", "fd", "f", "y.bar", GREEK_PHI, "mat", Math.Round(fd, MyI.RoundF + 1), MyI.UnitFy & ", Eq. 2.4.2.1.-1 ")
            Dim fb As Double = (0.05 * r_bent / Rv.D + 0.3) * fd

            myxml.Add_TwoParameterMultiply("f", "fb", "f", "fd", "(0.05 r.bent/Db + 0.3)", "", Math.Round(fb, MyI.RoundF + 1), MyI.UnitFy & ", Eq. 2.7.3.5.-3 ")
            fb = Math.Min(fb, fd)
            myxml.Add_TwoParameterMinComma("f", "fb", "f", "fb", "f", "fd", Math.Round(fb, MyI.RoundF + 1), MyI.UnitFy)
            ' The strain limit is 0.004 times the modulus; E=6700 gives 26.8. The Math.Min on the
            ' next line lets the smaller of this and fb govern. Only the value before that Min is
            ' written to the report.
            Dim fv As Double = 0.004 * M.E
            myxml.Add_SimpleEqual("f", "fv", "0.004 E = " & Math.Round(fv, MyI.RoundF + 1), MyI.UnitFy & ", Eq. 2.7.3.5-2")
            fv = Math.Min(fv, fb)

            Dim Vf As Double
            ' IsColumn is set only in the circular, tube and star branch, so only those sections
            ' use Vs_COL. Every other shape uses the direct Av*fv*dv/s formula scaled by ConvFY.
            If IsColumn Then
                Vf = Vs_COL(sv, Av, fv, dv, SEC.IsSpiral, myxml, MyI)
            Else
                Vf = Av * fv * dv * MyI.ConvFY / sv
                myxml.Add_FractionTwoByOne("V", "f", "d A", "fv", , "f", "fv", , "S", , , Math.Round(Vf, 3), MyI.UnitF)
            End If
            Return Vf
        End Function

        ''' <summary>
        ''' Returns the governing stirrup stress without writing a report. It uses the same
        ''' bend-radius rules as Return_Vf_LRFD_DET, but the bar strength is scaled by the caller's
        ''' Ce instead of by a PHI_MAT product.
        ''' </summary>
        Shared Function Return_ffv(ByRef M As GFRP_Material, _
                                 ByRef Av As Double, ByRef Rv As Rebar, ByRef dv As Double, _
                                 ByRef sv As Double, ByRef myxml As MyXML_Result, ByRef Ce As Double, _
                                 ByRef SEC As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Dim r_bent As Double = 3 * Rv.D
            Select Case SEC.Type
                Case ConcreteSection.ConcreteSectionType.CIRCULAR, ConcreteSection.ConcreteSectionType.CIRCULAR_tube, ConcreteSection.ConcreteSectionType.STAR
                    r_bent = 0.5 * (SEC.H - 2 * SEC.RStop(0).C - Rv.D)
                Case Else
                    Dim UNIT_ONE As Double = 1
                    If MyI.UnitSystem > 1 Then UNIT_ONE *= ModMain.UnitConvert(0).Dx / ModMain.UnitConvert(MyI.UnitSystem - 1).Dx
                    If Rv.D > UNIT_ONE Then
                        r_bent = 4 * Rv.D
                    End If
            End Select

            ' Ce is the only reduction applied here, so no creep factor enters unless the caller
            ' folds it into Ce.
            Dim fy As Double = M.GetFy(Rv.D) * Ce
            Dim fb As Double = (0.05 * r_bent / Rv.D + 0.3) * fy
            fb = Math.Min(fb, fy)
            ' The result is the smallest of three values: the 0.004E strain limit, the
            ' bend-limited stress, and the reduced fy.
            Return Math.Min(0.004 * M.E, fb)
        End Function

        ''' <summary>
        ''' IsSpiral is compared as a number: zero means discrete hoops, and any other value means a
        ''' spiral. The result is returned by assigning to the function name. Both branches multiply
        ''' by ConvFY to reach force units.
        ''' </summary>
        Shared Function Vs_COL(ByRef S As Double, ByRef Av As Double, ByRef Fy As Double, ByRef d As Double, ByRef IsSpiral As Double, _
                               ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            Dim theta As Double
            If IsSpiral = 0 Then
                Vs_COL = Av * Fy * d / S
                Vs_COL *= MyI.ConvFY
                MyXML.Add_FractionTwoByOne("V", "f", "d A", "fv", "", "f", "fv", "", "S", "", "", Math.Round(Vs_COL, 3), " " & MyI.UnitF & "(non spiral reinforcement)")
            Else
                ' The spiral's inclination comes from half the pitch over the depth. S=4 and d=20
                ' give atan(0.1), about 5.71 degrees, and a sin+cos factor of about 1.0945. The
                ' spiral therefore yields roughly 9% more than hoops at the same spacing.
                theta = Math.Atan(0.5 * S / d)
                MyXML.Add_TwoParameterFraction("Spiral reinfocement step v", "", "0.5 S", "v", "d", , Math.Round(0.5 * S / d), " ")
                MyXML.Add_SimpleEqual(GREEK_THETA, , "atan(v)", Math.Round(theta * 180 / Math.PI, 3) & " degrees")
                Vs_COL = Av * Fy * (System.Math.Sin(theta) + System.Math.Cos(theta)) * d / S
                Vs_COL *= MyI.ConvFY
                MyXML.Add_FractionTwoByOne("V", "f", "d A", "fv", , "f", "fv", , "S", "v", , Math.Round(Vs_COL, 3), MyI.UnitF)
            End If

        End Function

        ''' <summary>
        ''' Returns the concrete area credited in shear for the section type. Only the circular
        ''' branch uses dv; the tube and star branches depend on diameters alone. No report line is
        ''' written for the star shape.
        ''' </summary>
        Shared Function ReturnConcreteShearArea(ByRef C As ConcreteSection, _
                                    ByRef LookAtX As Boolean, ByRef OptLookAtBot As Boolean, ByRef MyXML As MyXML_Result,
                                                    ByRef MyI As ProjectInformation) As Double

            Dim dv As Double  'shear depth
            Dim A As Double   'area in bending
            dv = C.Return_Dv(OptLookAtBot)

            'Define area of concrete in shear resistance
            Select Case C.Type
                Case ConcreteSection.ConcreteSectionType.CIRCULAR
                    A = C.H * dv
                    MyXML.Add_TwoParameterMultiply("Area for shear A", "vc", "d", "v", "Diam", "", Math.Round(A, MyI.RoundA), MyI.UnitA, Math.Round(dv, 3), Math.Round(C.H, 3))
                Case ConcreteSection.ConcreteSectionType.CIRCULAR_tube
                    ' Dinside is the inner diameter of the tube.
                    A = Math.PI * (C.H ^ 2 - C.Dinside ^ 2) / 4
                    MyXML.Add_TwoParameterLastParenthesesPower("Area for shear A", "vc", "0.25 " & GREEK_PI, , "(Diam-Di)", , "2", Math.Round(A, MyI.RoundA), MyI.UnitA)
                Case ConcreteSection.ConcreteSectionType.STAR
                    A = 8 * (1 * C.H * Math.Cos(Math.PI / 16) * C.H * Math.Sin(Math.PI / 16)) * 0.9
                Case Else
                    ' LookAtX picks the bending axis. Tw=12, H=24 and c=2 give 12*(24-2)=264 when
                    ' LookAtX is false, and 24*(12-4)=192 when it is true, because cover is taken
                    ' from both sides of the width.
                    If LookAtX = False Then
                        A = C.Tw * (C.H - C.RStop(0).C)
                        MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "B", , , , "(", "H", "", , "-", "c", , , ")", Math.Round(A, MyI.RoundA), MyI.UnitA)
                    Else
                        A = C.H * (C.Tw - 2 * C.RStop(0).C)
                        MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "H", , , , "(", "B", , , "-", "c", , , ")", Math.Round(A, MyI.RoundA), MyI.UnitA)
                    End If
            End Select

            Return A
        End Function

#End Region

#Region "Scale Factors"

        ''' <summary>
        ''' The first entry of the code's S list alone decides whether the service-state creep
        ''' factor applies.
        ''' </summary>
        Shared Function Return_PHI_MAT(ByRef tempUserCode As General_SoilCode, ByRef IsInGround As Boolean) As Double
            Dim IsSLS As Boolean = False
            If tempUserCode.S(0).IsService Then IsSLS = True
            Return Return_PHI_MAT(IsSLS, IsInGround)
        End Function


        ''' <summary>
        ''' PHI_MAT is the product Cc*Ce. The four cases give 0.21 (in ground, service), 0.7 (in
        ''' ground, strength), 0.24 (structure, service) and 0.8 (structure, strength).
        ''' </summary>
        Shared Function Return_PHI_MAT(ByRef IsSLS As Boolean, ByRef IsInGround As Boolean) As Double
            Dim Ce As Double = Return_Ce(IsInGround)
            Dim Cc As Double = Return_Cc(IsSLS)

            Return Cc * Ce
        End Function

        ''' <summary>
        ''' These constants are local, so editing Ce_Earth or Ce_Str on a GFRP_DesignCode instance
        ''' does not change the result.
        ''' </summary>
        Shared Function Return_Ce(ByRef IsInGround As Boolean) As Double
            Dim Ce_Earth As Double = 0.7
            Dim Ce_Str As Double = 0.8
            If IsInGround Then Return Ce_Earth
            Return Ce_Str
        End Function

        Shared Function Return_Cc(ByRef IsSLS As Boolean) As Double
            If IsSLS Then Return 0.3
            Return 1
        End Function
#End Region

#Region "Minimum Factored Moment"
        ''' <summary>
        ''' Converts fc and the unit weight into base-system units, because the 7.5 and 0.24
        ''' constants apply there, and then converts fr back. The weight factor is clamped to
        ''' 0.75..1.0. For example, a unit weight of 0.145 gives 1.0875, clamped to 1.0, and fc=5
        ''' then gives fr = 0.24*sqrt(5), about 0.537.
        ''' </summary>
        Shared Function AASHTO_concrete_fr(ByRef fc As Double, ByRef gammac As Double, ByRef MyI As ProjectInformation) As Double
            'the function includes additional modifications for future versions
            Dim gamma_ratio As Double = gammac
            Dim f_c = fc
            If MyI.UnitSystem > 1 Then
                f_c *= (ModMain.UnitConvert(MyI.UnitSystem - 1).fc / ModMain.UnitConvert(0).fc)
                gamma_ratio *= (ModMain.UnitConvert(MyI.UnitSystem - 1).S / ModMain.UnitConvert(MyI.UnitSystem - 1).L / _
                    (ModMain.UnitConvert(0).S / ModMain.UnitConvert(0).L))
            End If
            Dim K_MOD_RatioFcut As Double = Math.Max(Math.Min(7.5 * gamma_ratio, 1.0), 0.75)
            AASHTO_concrete_fr = 0.24 * K_MOD_RatioFcut * System.Math.Sqrt(f_c)
            If MyI.UnitSystem > 1 Then AASHTO_concrete_fr *= (ModMain.UnitConvert(0).fc / ModMain.UnitConvert(MyI.UnitSystem - 1).fc)
        End Function

        ''' <summary>
        ''' Takes fc and unit weight from the material at the section's ConcMatIndex. The same
        ''' section modulus is passed as both Sxc and Sxnc, so the Mdnc term becomes Mdnc*(1-1)=0
        ''' and Mdnc has no effect through this overload.
        ''' </summary>
        Shared Function AASHTO_MinFactoredMoment_FromConcCracking(ByRef Concrete() As StructuralMaterial, _
                                                                        ByRef c As ConcreteSection, _
                                                                        ByRef MyI As ProjectInformation, _
                                                                        Optional ByVal Mdnc As Double = 0)

            Dim gammac As Double = Concrete(c.ConcMatIndex).g
            Dim fc As Double = Concrete(c.ConcMatIndex).Fc

            Dim ZeroZ As Double = c.Return_Sxx(False, MyI)
            Return AASHTO_MinFactoredMoment_FromConcCracking(fc, gammac, MyI, ZeroZ, ZeroZ, Mdnc)
        End Function

        Shared Function AASHTO_MinFactoredMoment_FromConcCracking(ByRef fc As Double, ByRef gammac As Double, _
                                                                        ByRef MyI As ProjectInformation, _
                                                                        ByRef Sxc As Double, ByRef Sxnc As Double, Optional ByRef Mdnc As Double = 0) As Double

            Dim fr As Double = AASHTO_concrete_fr(fc, gammac, MyI)
            ' 1.6 fr Sxc is scaled by ConvEA*ConvDX into moment units. It is reduced by Mdnc times
            ' the excess of Sxc over Sxnc.
            Return 1.6 * fr * Sxc * MyI.ConvEA * MyI.ConvDX - Mdnc * (Sxc / Sxnc - 1.0)

        End Function

        ''' <summary>
        ''' Loops d from 0 through GetNd inclusive and skips entries flagged by DoNotUseBaseWall for
        ''' wall MyN. It returns False at the first left or right moment whose absolute value is
        ''' below MR. If every used entry clears MR, or none are used, the result is True.
        ''' </summary>
        Shared Function MeetsMinFactoredMoment(ByRef c As ConcreteSection, ByRef wres As WallResults, _
                                               ByRef MyN As Integer, ByRef MyI As ProjectInformation, _
                                               ByRef Concrete() As StructuralMaterial) As Boolean

            Dim MR As Double = CDbl(AASHTO_MinFactoredMoment_FromConcCracking(Concrete, c, MyI, 0))

            For d As Integer = 0 To wres.GetNd
                If Not wres.RES.DoNotUseBaseWall(d, MyN) Then
                    If Math.Abs(wres.RES.MultL(d, MyN)) < MR Then Return False
                    If Math.Abs(wres.RES.MultR(d, MyN)) < MR Then Return False
                End If
            Next

            Return True
        End Function
#End Region

        Shared Function MinShringageReinf(ByRef M As GFRP_Material, ByRef Rs As Rebar, ByRef IsInGround As Boolean, _
                                          ByRef MyI As ProjectInformation) As Double

            Dim fy As Double = M.GetFy(Rs.D)

            'Apply scale factors for AASHTO
            Dim PHI_MAT As Double = Return_PHI_MAT(True, IsInGround)
            fy *= PHI_MAT

            Dim E As Double = M.E
            ' The 3132 constant applies in unit system 1, so E and fy are converted into that
            ' system first.
            If MyI.UnitSystem <> 1 Then
                Dim UC As ModMain.UnitConversion = ModMain.DetermineUnitConvertor(MyI.UnitSystem, 1)
                fy *= UC.fc
                E *= UC.fc
            End If

            ' The ratio is clamped to 0.0014..0.0036. For example, E=6700 and fy=100*0.21=21 give
            ' 3132/140700, about 0.022, which clamps to 0.0036.
            MinShringageReinf = Math.Min(Math.Max(3132 / (E * fy), 0.0014), 0.0036)

        End Function

#Region "Lateral Reinforcement"
        ''' <summary>
        ''' The limit is returned through dmin. The check passes when the bar diameter is at or
        ''' above it.
        ''' </summary>
        Shared Function MeetsMinShearReinfSize(ByRef C As ConcreteSection, ByRef MyI As ProjectInformation, ByRef dmin As Double) As Boolean
            ' dmin is written back even when the check fails, so callers can report the required
            ' size.
            dmin = MinShearReinfSize(C, MyI)
            If C.Rv.D >= dmin Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Sections shallower than Hmin (24 in the base system) need at least 0.25, and deeper ones
        ''' need 0.375. All three limits are converted together, and rounding to six places avoids
        ''' float noise in the size comparison.
        ''' </summary>
        Shared Function MinShearReinfSize(ByRef C As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Dim Hmin As Double = 24
            Dim dmin As Double = 0.25
            Dim dmin_over_Hmin As Double = 0.375
            If MyI.UnitSystem > 1 Then
                Dim UC As ModMain.UnitConversion = ModMain.DetermineUnitConvertor(1, MyI.UnitSystem)
                Hmin *= UC.Dx
                dmin *= UC.Dx
                dmin = Math.Round(dmin, 6)
                dmin_over_Hmin *= UC.Dx
                dmin_over_Hmin = Math.Round(dmin_over_Hmin, 6)
            End If
            If C.H < Hmin Then Return dmin
            Return dmin_over_Hmin
        End Function

        ''' <summary>
        ''' The returned spacing is the bar diameter plus one base length unit, converted to project
        ''' units. For example, D=0.5 gives 1.5 in the base system.
        ''' </summary>
        Shared Function MinShearReinSpacing(ByRef C As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Dim UC As Double = 1
            If MyI.UnitSystem > 1 Then
                Dim iUC As ModMain.UnitConversion = ModMain.DetermineUnitConvertor(1, MyI.UnitSystem)
                UC *= iUC.Dx
            End If
            Return C.Rv.D + UC

        End Function

        ''' <summary>
        ''' The web width defaults to Bf. It is replaced by H for round and star shapes and by Tw
        ''' for rectangles and tees.
        ''' </summary>
        Shared Function MinShearReinfArea(ByRef c As ConcreteSection, ByRef M As GFRP_Material, ByRef MyI As ProjectInformation) As Double
            'AASHTO-LRFD 2016 5.7.2.6
            Dim bw As Double = c.Bf
            Select Case c.Type
                Case ConcreteSection.ConcreteSectionType.CIRCULAR, _
                    ConcreteSection.ConcreteSectionType.CIRCULAR_tube, ConcreteSection.ConcreteSectionType.STAR
                    bw = c.H
                Case ConcreteSection.ConcreteSectionType.rectangle, ConcreteSection.ConcreteSectionType.TEE
                    bw = c.Tw
            End Select
            Dim fc As Double = c.Fc
            Dim sh As Double = c.Sv

            Dim fy As Double = M.GetFy(c.Rv.D)
            'Apply scale factors for AASHTO
            Dim PHI_MAT As Double = Return_PHI_MAT(True, True)
            fy *= PHI_MAT

            If MyI.UnitSystem > 1 Then
                Dim UC As ModMain.UnitConversion = ModMain.DetermineUnitConvertor(MyI.UnitSystem, 1)
                fc *= UC.fc
                fy *= UC.fc
                sh *= UC.Dx
                bw *= UC.Dx
            End If

            ' The larger of two demands governs. For example, fc=4, bw=12, s=6 and fy=21 give
            ' A1=0.24*2*72/21, about 1.646, and A2=0.05*72/21, about 0.171, so A is 1.646.
            Dim A1 As Double = 0.24 * Math.Sqrt(fc) * bw * sh / fy
            Dim A2 As Double = 0.05 * bw * sh / fy
            Dim A As Double = Math.Max(A1, A2)

            ' The area is computed in base-system units and converted back to the project's area
            ' units here.
            If MyI.UnitSystem <> 1 Then
                Dim UC As ModMain.UnitConversion = ModMain.DetermineUnitConvertor(1, MyI.UnitSystem)
                A *= UC.A
            End If

            Return A
        End Function

        ''' <summary>
        ''' smaxA starts at the section height. For rectangles, rectangular tubes and inverted tees
        ''' it drops to the smaller of Tw and Tf. smaxB is 12 base units, or 6 for spiral round
        ''' shapes. For example, H=30, Tw=12 and Tf=10 give a limit of 10.
        ''' </summary>
        Shared Function MaxShearReinfSpacing(ByRef c As ConcreteSection, ByRef MyI As ProjectInformation) As Double
            Dim smaxA As Double = c.H 'AASHTO-LRFD 5.7.2.6, 5.10.6 unless sp
            Dim smaxB As Double = 12 'AASHTO-LRFD 5.7.2.6, 5.10.6
            Dim sp As Double = c.Return_Dv(True) / 4

            Select Case c.Type
                Case ConcreteSection.ConcreteSectionType.rectangle, _
                    ConcreteSection.ConcreteSectionType.RECTANGULAR_tube, _
                    ConcreteSection.ConcreteSectionType.INVERTED_TEE
                    smaxA = Math.Min(smaxA, c.Tw) ' MIN OF Web and flange thickness, AASHTO-LRFD 5.7.2.6
                    smaxA = Math.Min(smaxA, c.Tf) ' MIN OF Web and flange thickness, AASHTO-LRFD 5.7.2.6
                Case ConcreteSection.ConcreteSectionType.CIRCULAR, ConcreteSection.ConcreteSectionType.CIRCULAR_tube, ConcreteSection.ConcreteSectionType.STAR
                    If c.IsSpiral Then
                        smaxB = 6 ' SpacingSpiral Should be 6 inches or less, AASHTO-LRFD 5.7.2.6, 5.10.6
                        ' Not meant to be the standard for Tubes, but is currently considedered "spiral" by program
                        sp = c.RStop(0).R.D  'force to be less than 1/4 of the core diameter  AASHTO-LRFD 5.7.2.6
                    End If

            End Select

            ' Only smaxB needs converting, because smaxA comes from section dimensions already in
            ' project units.
            If MyI.UnitSystem > 1 Then
                Dim UC As ModMain.UnitConversion = ModMain.DetermineUnitConvertor(1, MyI.UnitSystem)
                smaxB *= UC.Dx
            End If

            ' The outer Min with smaxA repeats the inner one, so the result is simply the smaller
            ' of smaxA and smaxB.
            Return Math.Min(Math.Min(smaxA, smaxB), smaxA)
        End Function
#End Region

    End Class

End Module
