' Redesigns a retaining wall's structural section from the internal forces already stored in its
' wall results. Each function reads the moment and axial force at two critical points, one indexed
' by nCritL/iCritL and one by nCritR/iCritR, and the n index also selects the stage in ST. It
' checks or sizes the section for both points and writes the new section back onto the wall only
' when the redesign reports success. Secant pile walls size a steel beam through
' Optimize_Steel_Beam, and plain concrete walls raise the required concrete strength. Diaphragm
' and reinforced pile walls re-detail a copied concrete section through the wall-slab redesign
' routines.
Imports HelixPile.MOD_Concrete
Imports HelixPile.DEEP_Functions
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_Loads
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_ModelOptimizer
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.ModMain

Partial Module MOD_Walls
    ''' <summary>
    ''' Checks the wall's current steel beam against both critical force pairs and keeps the pair
    ''' with the higher StressCheck. Optimize_Steel_Beam then searches for a section for that
    ''' governing case, and MyW.Beam is replaced only when the optimizer returns True. Both checks
    ''' use the same beam MyB, the steel code selected by MyS_Code and the wall's steel material
    ''' index.
    ''' </summary>
    Public Function Redesign_SecantPileWall(ByRef MyW As Wall, nCritL%, iCritL%, nCritR%, iCritR%, LuXL#, LuXR#, MyS_Code%,
                      MyR As MOD_Redesign.DEEP_Redesign, ByRef MyU%, ByRef MyI As ProjectInformation, ByRef MySizeStandard%,
                      ByRef MyWres As WallResults, ByRef P3 As Project3D_Deep, ByRef DiagonalSizeLimits As List(Of Double), ByRef DS As DesignSection, ByRef UserSoilCodeIndex1%) As Boolean
        Dim MyST As New MOD_SteelBeamCalculator.SteelBeamCalculator
        Dim MyB As SteelBeam
        ' Beam_Check and BeamLoad fields are assigned right after the variables are set to
        ' Nothing, which only works for value types. Each record therefore starts with every field
        ' at its default and must be filled in before analysis.
        Dim QBeam1 As Beam_Check = Nothing
        Dim QBeam2 As Beam_Check = Nothing
        Dim NewB1 As BeamLoad = Nothing
        Dim NewB2 As BeamLoad = Nothing
        ' IW1 and IW2 are passed to the two beam analyses. IW3 reaches the optimizer only when no
        ' candidate beam list is configured.
        Dim IW1$ = ""
        Dim IW2$ = ""
        Dim IW3$ = ""
        Dim MyOptRes As Boolean
        ' The same XML result object is passed to both analyses.
        Dim MyXML As New MOD_XmlResults.MyXML_Result

        'define the beam section
        MyB = MyW.Beam
        'partially fix supports
        QBeam1.Kx = 1
        ' Unit effective length factors, moment coefficients and Cb are the neutral values, so no
        ' end-fixity or moment-gradient modification is applied.
        QBeam1.Ky = 1
        QBeam1.CmX = 1
        QBeam1.CmY = 1
        QBeam1.Cb = 1
        'beam is horizontally oriented on beam web
        QBeam1.AnA = 90
        QBeam1.AnB = 0
        'define max support spacing
        QBeam1.Lx = LuXL
        ' Only the strong-axis unbraced length comes from the caller: LuXL here and LuXR in the
        ' second case. The weak-axis and lateral-torsional lengths are left at zero.
        QBeam1.Ly = 0
        QBeam1.Lb = 0

        'first calculation with negative bending moment (MX(-): M+)
        '----------------------------------------------------------

        'get the soil code
        Dim MySCode As New General_SoilCode
        ' Return_TempUserCode fills MySCode for the stage of the left critical point. Only its
        ' first entry, S(0), is used to set the overstress factors.
        DS.Return_TempUserCode(nCritL, UserSoilCodeIndex1, MySCode)

        'set the soil code for Eurocodes
        'copy the overstress info to the beam check info
        DS.SetBeamCheckOverstress(MySCode.S(0), QBeam1)

        'steel beam weight has been already included in the analysis
        QBeam1.IncludeWeight = False

        'stresses
        NewB1.Mx = Math.Abs(MyWres.RES.M(iCritL, nCritL))
        ' Only the magnitude of the moment is passed, so the same check serves either bending
        ' direction, while the axial force keeps its sign.
        NewB1.P = MyWres.RES.P(iCritL, nCritL)


        'calculate section capacity
        MyST.Analyze_SteelBeamComb(MyB, NewB1, QBeam1, IW1, SteelCodes(MyS_Code), MyU, MyW.SteelMatIndex, MyW.UseDoubleChannel, MyXML, MyI, Nothing)


        'second calculation with positive bending moment (MX(+): M-)
        '------------------------------------------------------------
        QBeam2.Kx = 1
        QBeam2.Ky = 1
        QBeam2.CmX = 1
        QBeam2.CmY = 1
        QBeam2.Cb = 1
        'beam is horizontally oriented on beam web
        QBeam2.AnA = 90
        QBeam2.AnB = 0
        'define max support spacing
        QBeam2.Lx = LuXR
        QBeam2.Ly = 0
        QBeam2.Lb = 0
        QBeam2.IncludeWeight = False
        ' The seismic flag is taken from the stage of the right critical point.
        QBeam2.IsEQK = DS.IsSeismic(nCritR)

        'set the soil code for Eurocodes
        'get the soil code
        Dim MySCode2 As New General_SoilCode
        ' The right-hand case reads its soil code from its own stage, nCritR, with the same user
        ' code index.
        DS.Return_TempUserCode(nCritR, UserSoilCodeIndex1, MySCode2)

        'copy the overstress info to the beam check info
        DS.SetBeamCheckOverstress(MySCode2.S(0), QBeam2)

        'steel beam weight has been accounted in the analysis
        NewB2.Mx = Math.Abs(MyWres.RES.M(iCritR, nCritR))
        NewB2.P = MyWres.RES.P(iCritR, nCritR)

        ' StressCheck of both records is compared below, so each analysis must set the ratio on
        ' the record it receives.
        MyST.Analyze_SteelBeamComb(MyB, NewB2, QBeam2, IW2, SteelCodes(MyS_Code), MyU, MyW.SteelMatIndex, MyW.UseDoubleChannel, MyXML, MyI, Nothing)

        ' MaxQ and MaxLoad hold the governing check and load that the optimizer sizes against.
        Dim MaxQ As Beam_Check
        Dim MaxLoad As BeamLoad

        ' The case with the higher stress ratio governs, and a tie goes to the right-hand case.
        ' Example: ratios of 0.82 left and 0.91 right select QBeam2 and NewB2.
        If QBeam2.StressCheck >= QBeam1.StressCheck Then
            MaxQ = QBeam2
            MaxLoad = NewB2
        Else
            MaxQ = QBeam1
            MaxLoad = NewB1
        End If

        ' With an empty secant-pile beam list on ModelOptimizer, the optimizer is called with IW3
        ' in the candidate position and a trailing False argument.
        If ModelOptimizer.SteelBeamsForSecantPileWalls.Count = 0 Then
            MyOptRes = Optimize_Steel_Beam(MyB, MaxLoad, MaxQ, IW3, SteelCodes(MyS_Code),
                                           MyR.WL_SP_KeepWithinLimits, MyR.WL_SP_KeepWithinLimits, MyR.WL_SP_Dplus, MyR.WL_SP_Dminus,
                                         MyU, MyI, MySizeStandard, MyW.SteelMatIndex, 1, 0, "Optimize secant pile wall with steel pile: " & MyW.Name, P3.Steel, DiagonalSizeLimits, -1, False)

        Else

            ' Otherwise the configured list takes the place of IW3 in the same argument position,
            ' and the trailing False is omitted.
            MyOptRes = Optimize_Steel_Beam(MyB, MaxLoad, MaxQ, ModelOptimizer.SteelBeamsForSecantPileWalls, SteelCodes(MyS_Code),
                                           MyR.WL_SP_KeepWithinLimits, MyR.WL_SP_KeepWithinLimits, MyR.WL_SP_Dplus, MyR.WL_SP_Dminus,
                                         MyU, MyI, MySizeStandard, MyW.SteelMatIndex, 1, 0, "Optimize secant pile wall with steel pile: " & MyW.Name, P3.Steel, DiagonalSizeLimits, -1)

        End If

        If MyOptRes Then
            MyW.Beam = MyB
        End If
        Return MyOptRes
    End Function

    ''' <summary>
    ''' Finds the minimum concrete strength a plain wall section needs at each critical point and
    ''' stores the larger value in MyW.Fc. If any exception is caught, the function returns False.
    ''' </summary>
    Public Function Redesign_PlainConcreteWall(ByRef MyW As Wall, ByRef nCritL%, iCritL%, ByRef nCritR%, iCritR%,
                                                 ByRef ST As List(Of Stage), ByRef MyU%, ByRef MyI As ProjectInformation,
                                                 ByRef MyWres As WallResults) As Boolean
        Dim fc1#, fc2#
        Dim WallIX#, MMAX#
        Dim RedesignDone As Boolean = False
        Dim FS#

        Try
            ' Elastic section modulus of the first diaphragm section: Ixx divided by the distance
            ' to the extreme fibre, which is half the depth H. Example: Ixx 0.0036 and H 0.6 give
            ' 0.0036 / 0.3 = 0.012.
            WallIX = MyW.Diaphragm(0).Ixx / (0.5 * MyW.Diaphragm(0).H)
            MMAX = Math.Abs(MyWres.RES.M(iCritL, nCritL))
            ' The structural safety factor defaults to 1 and is replaced by the stage's wall
            ' factor only when that stage enables it. Each critical point uses its own stage.
            FS = 1
            If ST(nCritL).UseWallFS Then FS = ST(nCritL).FS_STR_Wall
            ' The section modulus, area, signed axial force, moment magnitude, MyW.FcTP, units and
            ' FS go in, and the return is taken as the strength required for this load pair.
            fc1 = PlainConcrete_McapMinFc(WallIX, MyW.Diaphragm(0).A, MyWres.RES.P(iCritL, nCritL), MMAX, MyW.FcTP, MyU, FS, MyI)


            MMAX = Math.Abs(MyWres.RES.M(iCritR, nCritR))
            FS = 1
            If ST(nCritR).UseWallFS Then FS = ST(nCritR).FS_STR_Wall
            fc2 = PlainConcrete_McapMinFc(WallIX, MyW.Diaphragm(0).A, MyWres.RES.P(iCritR, nCritR), MMAX, MyW.FcTP, MyU, FS, MyI)


            ' The larger requirement governs, so one strength covers both cases; for example, 18
            ' and 24 give 24. If an exception occurs before this line, Fc is not assigned and
            ' False is returned.
            MyW.Fc = Math.Max(fc2, fc1)
            RedesignDone = True
        Catch ex As Exception

        End Try

        Return RedesignDone
    End Function

    ''' <summary>
    ''' Re-details the first concrete section of a diaphragm wall for both critical force pairs. A
    ''' capacity check on a working copy decides the order in which the bottom and top slab
    ''' redesigns run. The redesigned copy replaces Diaphragm(0) only when the call made last
    ''' returns True.
    ''' </summary>
    Public Function Redesign_DiaphragmWall(ByRef MyW As Wall, ByRef ST As List(Of Stage), nCritL As Integer, iCritL As Integer, nCritR As Integer, iCritR As Integer, LuXL As Double, LuXR As Double,
                                           MyS_Code As Integer, MyR As MOD_Redesign.DEEP_Redesign, MyI As ProjectInformation,
                                           ByRef MyWres As WallResults, ByRef P3 As Project3D_Deep) As Boolean
        Dim QBeam1 As Beam_Check = Nothing
        Dim QBeam2 As Beam_Check = Nothing
        Dim NewB1 As BeamLoad = Nothing
        Dim NewB2 As BeamLoad = Nothing
        Dim MyOptRes As Boolean
        Dim FS1#, FS2#
        Dim LS1 As Boolean = Nothing
        Dim LS2 As Boolean = Nothing
        ' MySection is a working copy used only for the capacity checks, and it may be converted
        ' to other units. The redesign routines receive MyWSlab, which is copied separately
        ' further down.
        Dim MySection As New ConcreteSection(0)
        Dim MyC As Double
        'get diaphragm section

        MyW.Diaphragm(0).Copy(MySection)
        ' MyC comes from the concrete code of the first design section, whichever wall is being
        ' redesigned.
        MyC = ConcreteCodes(P3.DesignSections(0).ConcCodeIndex).Fb

        ' Each side takes its safety factor from its own critical stage, defaulting to 1 when that
        ' stage does not enable the wall factor.
        If ST(nCritL).UseWallFS Then
            FS1 = ST(nCritL).FS_STR_Wall
        Else
            FS1 = 1
        End If
        If ST(nCritR).UseWallFS Then
            FS2 = ST(nCritR).FS_STR_Wall
        Else
            FS2 = 1
        End If

        ' In SI the stored results are used as they are. Otherwise the moments, the forces and the
        ' working section are all scaled by UnitConvert(0), so the capacity functions see one
        ' consistent system. The section is converted only in this branch.
        If MyI.UnitSystem = UnitsSystem.SI Then
            NewB1.Mx = Math.Abs(MyWres.RES.M(iCritL, nCritL))
            NewB1.P = MyWres.RES.P(iCritL, nCritL)

            NewB2.Mx = Math.Abs(MyWres.RES.M(iCritR, nCritR))
            NewB2.P = MyWres.RES.P(iCritR, nCritR)

        Else
            NewB1.Mx = Math.Abs(MyWres.RES.M(iCritL, nCritL)) * UnitConvert(0).M
            NewB1.P = MyWres.RES.P(iCritL, nCritL) * UnitConvert(0).F

            NewB2.Mx = Math.Abs(MyWres.RES.M(iCritR, nCritR)) * UnitConvert(0).M
            NewB2.P = MyWres.RES.P(iCritR, nCritR) * UnitConvert(0).F
            MySection.ModifyUnits(UnitConvert(0), False)
        End If

        QBeam1.Kx = 1
        QBeam1.Ky = 1
        QBeam1.CmX = 1
        QBeam1.CmY = 1
        QBeam1.Cb = 1
        'beam is horizontally oriented on beam web
        QBeam1.AnA = 90
        QBeam1.AnB = 0
        'define max support spacing
        QBeam1.Lx = LuXL
        QBeam1.Ly = 0
        QBeam1.Lb = 0
        QBeam1.IncludeWeight = False
        ' Capacities are computed only for strip-footing sections. For any other type LS1 keeps
        ' its False initial value, and the call order below falls back to comparing moments.
        If MyW.Diaphragm(0).Type = Wall_Type.Strip_Footing Then



            'if it's a rectangular cross section


            If NewB1.P <> 0 Then
                ' With axial load present, the moment capacity is found for the factored axial
                ' force, and the axial capacity is then derived from that moment.
                QBeam1.MaX = Mu_RectConc(MySection, NewB1.P * FS1, False, MyI.UnitSystem, MyC)
                QBeam1.Pa = Pu_RectSlab(MySection, QBeam1.MaX, NewB1.P * FS1, QBeam1.MaX, MyI.UnitSystem)

            Else
                QBeam1.MaX = Mn_Conc_Rect(MySection, True, MyC, MyI.UnitSystem)
                ' With zero axial force, the pure bending capacity is used and Pa is set to 1, so
                ' the axial term below becomes 0/1 instead of a division by zero.
                QBeam1.Pa = 1
            End If

            ' The ratio is valid only when both capacities are nonzero, which guards the
            ' divisions. It combines axial and bending utilisation as a vector sum: factored P/Pa
            ' of 0.6 and M/Ma of 0.8 give sqrt(0.36 + 0.64) = 1.0.
            If (QBeam1.Pa <> 0) And (QBeam1.MaX <> 0) Then
                QBeam1.StressCheck = Math.Sqrt((NewB1.P * FS1 / QBeam1.Pa) ^ 2 + (FS1 * NewB1.Mx / QBeam1.MaX) ^ 2)
                LS1 = True
            Else
                LS1 = False
            End If


        End If

        ' The right-hand case repeats the same setup with LuXR, FS2 and the right critical forces.
        QBeam2.Kx = 1
        QBeam2.Ky = 1
        QBeam2.CmX = 1
        QBeam2.CmY = 1
        QBeam2.Cb = 1
        'beam is horizontally oriented on beam web
        QBeam2.AnA = 90
        QBeam2.AnB = 0
        'define max support spacing
        QBeam2.Lx = LuXR
        QBeam2.Ly = 0
        QBeam2.Lb = 0
        QBeam2.IncludeWeight = False

        If MyW.Diaphragm(0).Type = Wall_Type.Strip_Footing Then


            If NewB2.P <> 0 Then
                QBeam2.MaX = Mu_RectConc(MySection, NewB2.P * FS2, False, MyI.UnitSystem, MyC)
                QBeam2.Pa = Pu_RectSlab(MySection, QBeam2.MaX, NewB2.P * FS2, QBeam2.MaX, MyI.UnitSystem)

            Else
                QBeam2.MaX = Mn_Conc_Rect(MySection, True, MyC, MyI.UnitSystem)
                QBeam2.Pa = 1
            End If

            If (QBeam2.Pa <> 0) And (QBeam2.MaX <> 0) Then
                QBeam2.StressCheck = Math.Sqrt((NewB2.P * FS2 / QBeam2.Pa) ^ 2 + (FS2 * NewB2.Mx / QBeam2.MaX) ^ 2)
                LS2 = True
            Else
                LS2 = False
            End If
        End If

        Dim TempReinf() As Rebar

        ' MyWSlab is copied from Diaphragm(0) without any unit conversion. Both redesign calls
        ' receive this object, and it is the one written back.
        Dim MyWSlab As New ConcreteSection(0)
        MyW.Diaphragm(0).Copy(MyWSlab)

        ' When both ratios exist, they decide the order; otherwise the larger moment magnitude
        ' decides. In every branch the bottom redesign gets the right-hand forces with FS1 and
        ' LuXL, and the top redesign gets the left-hand forces with FS2 and LuXR; only the order
        ' of the two calls changes.
        If LS1 And LS2 Then
            ' If the left ratio is strictly greater, the bottom redesign runs first and then the
            ' top one. A tie goes to the Else branch, which runs the top redesign first.
            If QBeam1.StressCheck > QBeam2.StressCheck Then
                'greatest withdrawal
                TempReinf = Rebars()
                ' TempReinf is reassigned from Rebars() before each call, so no call receives
                ' whatever the previous call left in the variable.
                MyOptRes = Redesign_WallSlab_Bottom(MyWSlab, NewB2.Mx, NewB2.P, FS1, LuXL, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                              MyI, P3.Concrete, P3)
                'extreme compressive stress
                TempReinf = Rebars() 'reinitialize
                ' This result overwrites the previous one, so MyOptRes reflects only the call made
                ' second.
                MyOptRes = Redesign_WallSlab_Top(MyWSlab, NewB1.Mx, NewB1.P, FS2, LuXR, TempReinf,
                                               MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                             MyI, P3.Concrete, P3)

            Else
                'extreme compressive stress (top)
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_Top(MyWSlab, NewB1.Mx, NewB1.P, FS2, LuXR, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                             MyI, P3.Concrete, P3)
                'greatest withdrawal (bottom)
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_Bottom(MyWSlab, NewB2.Mx, NewB2.P, FS1, LuXL, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                              MyI, P3.Concrete, P3)

            End If

        Else
            ' Fallback ordering by moment magnitude. Example: a left moment of 120 and a right
            ' moment of 95 run bottom then top, while equal moments run top first.
            If NewB1.Mx > NewB2.Mx Then
                'greatest withdrawal
                TempReinf = Rebars()
                MyOptRes = Redesign_WallSlab_Bottom(MyWSlab, NewB2.Mx, NewB2.P, FS1, LuXL, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                              MyI, P3.Concrete, P3)

                'extreme compressive stress
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_Top(MyWSlab, NewB1.Mx, NewB1.P, FS2, LuXR, TempReinf,
                                               MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                             MyI, P3.Concrete, P3)


            Else
                'extreme compressive stress (top)
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_Top(MyWSlab, NewB1.Mx, NewB1.P, FS2, LuXR, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                             MyI, P3.Concrete, P3)
                'greatest withdrawal (bottom)
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_Bottom(MyWSlab, NewB2.Mx, NewB2.P, FS1, LuXL, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                              MyI, P3.Concrete, P3)

            End If
        End If
        ' Diaphragm(0) is replaced by the redesigned copy only when the last redesign call
        ' returned True.
        If MyOptRes Then MyW.Diaphragm(0) = MyWSlab

        Return MyOptRes
    End Function

    ''' <summary>
    ''' Follows the same flow as Redesign_DiaphragmWall, but all four calls go to
    ''' Redesign_WallSlab_CIRcolTop and pass P3.RebarSteel where the diaphragm version passes P3.
    ''' The bottom and top cases therefore differ only in the forces, safety factor and span they
    ''' supply.
    ''' </summary>
    Public Function Redesign_ReinforcedPileWall(ByRef MyW As Wall, ByRef ST As List(Of Stage), nCritL As Integer, iCritL As Integer, nCritR As Integer, iCritR As Integer, LuXL As Double, LuXR As Double,
                                           MyS_Code As Integer, MyR As MOD_Redesign.DEEP_Redesign, MyI As ProjectInformation,
                                           ByRef MyWres As WallResults, ByRef P3 As Project3D_Deep) As Boolean
        Dim QBeam1 As Beam_Check = Nothing
        Dim QBeam2 As Beam_Check = Nothing
        Dim NewB1 As BeamLoad = Nothing
        Dim NewB2 As BeamLoad = Nothing
        Dim MyOptRes As Boolean
        Dim FS1#, FS2#
        Dim LS1 As Boolean = Nothing
        Dim LS2 As Boolean = Nothing
        Dim MySection As New ConcreteSection(0)
        Dim MyC As Double
        'get diaphragm section

        MyW.Diaphragm(0).Copy(MySection)
        ' MyC again comes from the concrete code of the first design section.
        MyC = ConcreteCodes(P3.DesignSections(0).ConcCodeIndex).Fb

        If ST(nCritL).UseWallFS Then
            FS1 = ST(nCritL).FS_STR_Wall
        Else
            FS1 = 1
        End If
        If ST(nCritR).UseWallFS Then
            FS2 = ST(nCritR).FS_STR_Wall
        Else
            FS2 = 1
        End If

        ' Same unit handling as for diaphragm walls: only the non-SI branch scales the forces and
        ' the working section.
        If MyI.UnitSystem = UnitsSystem.SI Then
            NewB1.Mx = Math.Abs(MyWres.RES.M(iCritL, nCritL))
            NewB1.P = MyWres.RES.P(iCritL, nCritL)

            NewB2.Mx = Math.Abs(MyWres.RES.M(iCritR, nCritR))
            NewB2.P = MyWres.RES.P(iCritR, nCritR)

        Else
            NewB1.Mx = Math.Abs(MyWres.RES.M(iCritL, nCritL)) * UnitConvert(0).M
            NewB1.P = MyWres.RES.P(iCritL, nCritL) * UnitConvert(0).F

            NewB2.Mx = Math.Abs(MyWres.RES.M(iCritR, nCritR)) * UnitConvert(0).M
            NewB2.P = MyWres.RES.P(iCritR, nCritR) * UnitConvert(0).F
            MySection.ModifyUnits(UnitConvert(0), False)
        End If

        QBeam1.Kx = 1
        QBeam1.Ky = 1
        QBeam1.CmX = 1
        QBeam1.CmY = 1
        QBeam1.Cb = 1
        'beam is horizontally oriented on beam web
        QBeam1.AnA = 90
        QBeam1.AnB = 0
        'define max support spacing
        QBeam1.Lx = LuXL
        QBeam1.Ly = 0
        QBeam1.Lb = 0
        QBeam1.IncludeWeight = False
        ' The capacity ratios are computed only when the first section is a strip footing. For
        ' other types LS1 and LS2 stay False, and the calls are ordered by moment magnitude.
        If MyW.Diaphragm(0).Type = Wall_Type.Strip_Footing Then



            'if it's a rectangular cross section


            If NewB1.P <> 0 Then
                QBeam1.MaX = Mu_RectConc(MySection, NewB1.P * FS1, False, MyI.UnitSystem, MyC)
                QBeam1.Pa = Pu_RectSlab(MySection, QBeam1.MaX, NewB1.P * FS1, QBeam1.MaX, MyI.UnitSystem)

            Else
                QBeam1.MaX = Mn_Conc_Rect(MySection, True, MyC, MyI.UnitSystem)
                QBeam1.Pa = 1
            End If

            If (QBeam1.Pa <> 0) And (QBeam1.MaX <> 0) Then
                QBeam1.StressCheck = Math.Sqrt((NewB1.P * FS1 / QBeam1.Pa) ^ 2 + (FS1 * NewB1.Mx / QBeam1.MaX) ^ 2)
                LS1 = True
            Else
                LS1 = False
            End If


        End If

        QBeam2.Kx = 1
        QBeam2.Ky = 1
        QBeam2.CmX = 1
        QBeam2.CmY = 1
        QBeam2.Cb = 1
        'beam is horizontally oriented on beam web
        QBeam2.AnA = 90
        QBeam2.AnB = 0
        'define max support spacing
        QBeam2.Lx = LuXR
        QBeam2.Ly = 0
        QBeam2.Lb = 0
        QBeam2.IncludeWeight = False

        If MyW.Diaphragm(0).Type = Wall_Type.Strip_Footing Then


            If NewB2.P <> 0 Then
                QBeam2.MaX = Mu_RectConc(MySection, NewB2.P * FS2, False, MyI.UnitSystem, MyC)
                QBeam2.Pa = Pu_RectSlab(MySection, QBeam2.MaX, NewB2.P * FS2, QBeam2.MaX, MyI.UnitSystem)

            Else
                QBeam2.MaX = Mn_Conc_Rect(MySection, True, MyC, MyI.UnitSystem)
                QBeam2.Pa = 1
            End If

            If (QBeam2.Pa <> 0) And (QBeam2.MaX <> 0) Then
                QBeam2.StressCheck = Math.Sqrt((NewB2.P * FS2 / QBeam2.Pa) ^ 2 + (FS2 * NewB2.Mx / QBeam2.MaX) ^ 2)
                LS2 = True
            Else
                LS2 = False
            End If
        End If

        Dim TempReinf() As Rebar

        Dim MyWSlab As New ConcreteSection(0)
        MyW.Diaphragm(0).Copy(MyWSlab)

        ' When both ratios are valid, the strictly higher left ratio runs the right-hand forces
        ' first. Otherwise the larger moment decides the order, and ties run the left-hand forces
        ' first.
        If LS1 And LS2 Then
            If QBeam1.StressCheck > QBeam2.StressCheck Then
                'greatest withdrawal
                TempReinf = Rebars()
                MyOptRes = Redesign_WallSlab_CIRcolTop(MyWSlab, NewB2.Mx, NewB2.P, FS1, LuXL, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                              MyI, P3.Concrete, P3.RebarSteel)
                'extreme compressive stress
                TempReinf = Rebars() 'reinitialize
                ' Both calls work on the same MyWSlab, and MyOptRes keeps only the result of the
                ' second call.
                MyOptRes = Redesign_WallSlab_CIRcolTop(MyWSlab, NewB1.Mx, NewB1.P, FS2, LuXR, TempReinf,
                                               MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                             MyI, P3.Concrete, P3.RebarSteel)

            Else
                'extreme compressive stress (top)
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_CIRcolTop(MyWSlab, NewB1.Mx, NewB1.P, FS2, LuXR, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                             MyI, P3.Concrete, P3.RebarSteel)
                'greatest withdrawal (bottom)
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_CIRcolTop(MyWSlab, NewB2.Mx, NewB2.P, FS1, LuXL, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                              MyI, P3.Concrete, P3.RebarSteel)

            End If

        Else
            If NewB1.Mx > NewB2.Mx Then
                'greatest withdrawal
                TempReinf = Rebars()
                MyOptRes = Redesign_WallSlab_CIRcolTop(MyWSlab, NewB2.Mx, NewB2.P, FS1, LuXL, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                              MyI, P3.Concrete, P3.RebarSteel)

                'extreme compressive stress
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_CIRcolTop(MyWSlab, NewB1.Mx, NewB1.P, FS2, LuXR, TempReinf,
                                               MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                             MyI, P3.Concrete, P3.RebarSteel)


            Else
                'extreme compressive stress (top)
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_CIRcolTop(MyWSlab, NewB1.Mx, NewB1.P, FS2, LuXR, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                             MyI, P3.Concrete, P3.RebarSteel)
                'greatest withdrawal (bottom)
                TempReinf = Rebars() 'reinitialize
                MyOptRes = Redesign_WallSlab_CIRcolTop(MyWSlab, NewB2.Mx, NewB2.P, FS1, LuXL, TempReinf,
                                                MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus,
                                              MyI, P3.Concrete, P3.RebarSteel)

            End If
        End If
        ' The redesigned copy replaces Diaphragm(0) only when the final call returned True.
        If MyOptRes Then MyW.Diaphragm(0) = MyWSlab

        Return MyOptRes
    End Function
End Module
