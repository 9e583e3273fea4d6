' Computes apparent driving earth pressures down the retained side of an excavation wall for one
' analysis step and writes them into the wall results. FHWA_DistributePressures scales a
' normalized shape factor by a peak pressure over the nodes from iTop to iExc. Drive_Schabel1982
' derives the peak from a coefficient times excavation height and passes it to the trapezoid
' placement helper. Drive_AdaptiveAparent picks one of four pressure methods from a stage setting.
' Both drivers must call SetExcavationLevelsAndIndexes first, because it supplies the side, node
' indexes and heights used by every later step. Each step also writes its equation text to MyXML.
Partial Module MOD_DeepCalculator
    '##########################################################################################################################
    Public Sub FHWA_DistributePressures(ByRef nSP As Integer, ByRef MyW As WallResults, ByRef MyN As Integer, _
                                 ByRef qMax As Double, ByRef DRside As Integer, _
                                 ByRef iTop As Integer, ByRef iExc As Integer, _
                                 ByRef H1 As Double, ByRef H As Double, ByRef Hn As Double, ByRef Use50PerCentLimitStiffProfilesB As Boolean)
        ' xSP is the shape factor returned for a node (ax/qmax), and yEL is that node's depth
        ' below the iTop node.
        Dim xSP As Double, yEL As Double
        Dim i As Integer

        ' nSP = 0 uses the single-support shape and nSP > 0 uses the multi-support shape, which
        ' also takes Hn; a negative nSP writes no pressures.
        If nSP = 0 Then
            ' DRside <= 0 fills the left-side arrays (SpLI/SpLJ); any positive value fills the
            ' right-side arrays (SpRI/SpRJ).
            If DRside <= 0 Then
                For i = iTop To iExc
                    ' Depth is measured from the iTop elevation, so the first node has yEL = 0 and
                    ' yEL grows downward to iExc.
                    yEL = MyW.RES.EL(iTop) - MyW.RES.EL(i) 'ay/H
                    xSP = FHWA_PER_SINGLE(H1, H, yEL, Use50PerCentLimitStiffProfilesB) 'ax/qmax
                    ' Each node's R array is indexed by step MyN, so only this step's column is
                    ' overwritten.
                    MyW.SpLI(i).R(MyN) = xSP * qMax
                    ' The J-end value copies the I-end value at every node except iExc, so the J
                    ' entry at iExc keeps whatever it held before.
                    If i < iExc Then MyW.SpLJ(i).R(MyN) = MyW.SpLI(i).R(MyN)
                Next
            Else
                For i = iTop To iExc
                    yEL = MyW.RES.EL(iTop) - MyW.RES.EL(i)
                    xSP = FHWA_PER_SINGLE(H1, H, yEL, Use50PerCentLimitStiffProfilesB)
                    MyW.SpRI(i).R(MyN) = xSP * qMax
                    If i < iExc Then MyW.SpRJ(i).R(MyN) = MyW.SpRI(i).R(MyN)
                Next
            End If

        ElseIf nSP > 0 Then

            ' Same side selection as the single-support case.
            If DRside <= 0 Then
                For i = iTop To iExc
                    yEL = MyW.RES.EL(iTop) - MyW.RES.EL(i)
                    ' Same traversal as the single-support branch, but the multi-support shape
                    ' also depends on Hn.
                    xSP = FHWA_PER_MULT(H1, H, Hn, yEL, Use50PerCentLimitStiffProfilesB) '= ax/qmax
                    MyW.SpLI(i).R(MyN) = xSP * qMax
                    If i < iExc Then MyW.SpLJ(i).R(MyN) = MyW.SpLI(i).R(MyN)
                Next
            Else
                ' Right-side counterpart of the multi-support loop.
                For i = iTop To iExc
                    yEL = MyW.RES.EL(iTop) - MyW.RES.EL(i)
                    xSP = FHWA_PER_MULT(H1, H, Hn, yEL, Use50PerCentLimitStiffProfilesB)
                    MyW.SpRI(i).R(MyN) = xSP * qMax
                    If i < iExc Then MyW.SpRJ(i).R(MyN) = MyW.SpRI(i).R(MyN)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a trapezoid whose peak qmax is m times height; m is 0.025 (unit-converted) or a user
    ''' factor, and the top and bottom triangles are each 20 percent of the excavation height.
    ''' </summary>
    Public Sub Drive_Schabel1982(ByRef MyN As Integer, ByRef DS As DesignSection, _
                                 ByRef MyI As ProjectInformation, ByRef MyW As WallResults, _
                                 ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef SP As List(Of Support), _
                                 MyB As Boring, ByRef SL As List(Of Soil), ByRef tempUserCode As General_SoilCode, _
                                 ByRef Windex As Integer, ByVal SkipKaCalcs As Boolean, _
                                 ByRef UseCustomLineMode As Boolean, ByRef MyXML As MyXML_Result, _
                                 ByRef UseSingleAlpha As Boolean, ByRef AlphaSur As Double, _
                                 ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        'SKABEL 1982 apperent eartrh prssures
        Dim x As Double, x1 As Double, H As Double
        Dim iSupTop As Integer = -1
        Dim iTop As Integer = 0
        Dim iExc As Integer = 0
        Dim Exc As Double
        Dim i As Integer = 0 'side
        Dim ELsurEXC As Double = 0
        Dim Hexc As Double = 0 'excavation height
        Dim ELtrHB As Double = 0
        Dim ELtrHU As Double = 0
        Dim HsupBot As Double = 0
        Dim HsupTop As Double = 0
        Dim sinA As Double
        Dim PrU As Double

        Dim tempQ As Double
        Dim sigV As Double
        Dim Fh_rank As Double
        Dim Fmatsuo As Double

        If MyScratch IsNot Nothing Then
            MyScratch.WriteMSG(" ")
        End If
        '###################################################################################################################
        'DRIVING:
        '###################################################################################################################
        sinA = 1.0 + Math.Sin(AlphaSur)
        MyXML.Add_SimpleText(" ")
        ' Sets Exc, ELsurEXC, Hexc, iTop, the side index i and iExc by reference; all later steps
        ' depend on these values.
        SetExcavationLevelsAndIndexes(ST, MyW, Exc, ELsurEXC, Hexc, iTop, i, iExc)

        'exit if excavation is at 0 height (level fills etc)
        If Hexc = 0.0 Then Exit Sub

        Call GetTopBottomSupportElevations(SP, MyN, Windex, ELtrHU, ELtrHB, Exc, ELsurEXC, iSupTop)

        ' The triangle heights are fixed at 20 percent of Hexc. For example, Hexc = 10 gives 2 at
        ' the top and 2 at the bottom, with a constant qmax over the middle 6.
        HsupBot = Hexc * 0.2
        HsupTop = Hexc * 0.2
        ' The coefficient m times height gives qmax; with Hexc = 10, qmax = 0.25 before any unit
        ' conversion.
        x = 0.025
        'pass apparent pressures if in US units:
        If MyI.UnitSystem > 1 Then
            ' PrU combines the stress-unit converter with ft_m so that m stays a stress per unit
            ' length in non-metric unit systems.
            PrU = DetermineUnitConvertorStress(1, MyI.UnitSystem) * ft_m
            x *= PrU
        End If

        '======================================================================================
        'CALCULATE APPARENT PRESSURE DIAGRAM:

        If ST.Drive_KaTrap_UseHdefinition = False Then

            ' Default path: qmax is based on the geometric excavation height, with optional slope
            ' corrections below.
            MyXML.Add_SimpleText("Schnabel 1982 diagram for apparent pressures 25H in psf, 20 percent top and bottom triangular portions.")
            MyXML.Add_SimpleEqual("m", "app", Math.Round(x, 5), " in consistent units")
            MyXML.Add_SimpleEqual("H", "exc", Math.Round(Hexc, 3), MyI.UnitL)

            ' Single-angle path: qmax = m·Hexc, then times (1 + sin AlphaSur) when the angle is
            ' nonzero. Math.Sin takes radians, so 0.5236 (30°) gives a factor of 1.5.
            If UseSingleAlpha = True Then

                x1 = x * Hexc
                MyXML.Add_TwoParameterMultiply("q", "max", "m", "app", "H", "exc", Math.Round(x1, MyI.RoundF + 1), MyI.UnitS)

                If AlphaSur <> 0.0 Then
                    MyXML.Add_SimpleText("25H applicable for level ground, approximate adjustment for sloped ground with single angle")
                    x1 *= (1.0 + Math.Sin(AlphaSur))

                    MyXML.Add_TwoParameterMultiply("q", "max", "(1+sin(angle))", "", "q", "max", Math.Round(x1, MyI.RoundF + 1), MyI.UnitS)
                End If

            Else '###########################################################################
                'IRREGULAR excavation 

                If ST.Drive_UseHfromBrokenSlope = True Then

                    MyXML.Add_SimpleText("For broken slope user is assuming maximum surface height from excavation.")

                    ' The side index picks which side's maximum surface elevation is used: left
                    ' when iTop <= 0, otherwise right.
                    If iTop <= 0 Then
                        tempQ = ST.GetMaxSurfaceELleft()
                    Else
                        tempQ = ST.GetMaxSurfaceELright()
                    End If

                    MyXML.Add_SimpleEqual("Max. surface elevation at retained ground EL", "max", Math.Round(tempQ, 3), MyI.UnitL)
                    MyXML.Add_SimpleEqual("Excavation subgrade EL", "exc", Math.Round(Exc, 3), MyI.UnitL)

                    ' The height is taken from the highest retained surface instead of Hexc. For
                    ' example, a surface at 105 over a subgrade at 95 gives H = 10 and qmax =
                    ' m·10.
                    H = tempQ - Exc
                    MyXML.Add_SimpleEqual("Max. excavation H", "exc2", Math.Round(H, 3), MyI.UnitL)

                    x1 = x * H
                    MyXML.Add_TwoParameterMultiply("q", "max", "m", "app", "H", "exc2", Math.Round(x1, MyI.RoundF + 1), MyI.UnitS)
                Else

                    x1 = x * Hexc

                    ' This is ONE way to define the intensity from Schnabel 1983, just to be alternative with slpoing retained ground:
                    MyXML.Add_TwoParameterMultiply("q", "max", "m", "app", "H", "exc", Math.Round(x1, MyI.RoundF + 1), MyI.UnitS)
                    MyXML.Add_SimpleText("25H applicable for level ground, approximate adjustment for irregular sloped ground")

                    ' The adjustment factor compares the integrated active thrust with the Rankine
                    ' thrust above subgrade, and the mClay pressures are added to both.
                    sigV = Integrate_ActivePressures(MyW, MyN, 0, iExc, iTop)
                    Fh_rank = IntegrateCalculate_ActiveRankinePressures(MyW, MyN, 0, iExc, iTop)
                    Fmatsuo = Integrate_mClayPressures(MyW, MyN, 0, iExc, iTop, ST.mClay)

                    ' Worked case: active 80, Rankine 100 and mClay 20 give (80+20)/(100+20) =
                    ' 0.833, which multiplies qmax.
                    sigV += Fmatsuo
                    Fh_rank += Fmatsuo

                    ' If the Rankine total is not positive, sinA keeps its earlier value of 1 +
                    ' sin(AlphaSur) instead of the ratio.
                    If Fh_rank > 0.0 Then
                        sinA = sigV / Fh_rank
                    End If

                    MyXML.Add_FractionSimple("m", "ang", "", "F", "h.active", "", "", "F", "h.Rankine", "", "", Math.Round(sinA, 3), " adjustment for apparent pressures")
                    x1 *= sinA

                    MyXML.Add_TwoParameterMultiply("q", "max", "m", "ang", "q", "max", Math.Round(x1, MyI.RoundF + 1), MyI.UnitS)
                End If

            End If

        Else '#########################################################################################################
            'User factor (basal pressures):
            MyXML.Add_SimpleText("Schnabel 1982 diagram for apparent pressures with user factor, 20 percent top and bottom triangular portions.")
            ' The user factor replaces m after the unit conversion above, so it is used as
            ' entered, in consistent units.
            x = ST.Drive_TwoStep_RM1
            MyXML.Add_SimpleEqual("m", "app", Math.Round(x, 5), " in consistent units")
            MyXML.Add_SimpleEqual("H", "exc", Math.Round(Hexc, 3), MyI.UnitL)

            x1 = x * Hexc
            MyXML.Add_TwoParameterMultiply("q", "max", "m", "app", "H", "exc", Math.Round(x1, MyI.RoundF + 1), MyI.UnitS)

        End If

        ' Every branch ends here, with x1 as the trapezoid peak and 20-percent triangle heights at
        ' top and bottom.
        Call Drive_PlaceTrapezoidalPressures(MyN, iTop, MyW, i, iExc, Hexc, HsupTop, HsupBot, x1)
        '======================================================================================
    End Sub
    ''' <summary>
    ''' Dispatches on Drive_AdaptiveApparent_PressureMethod (0 to 3) to build retained-side driving
    ''' pressures for step MyN; each method ends by writing pressures into MyW.
    ''' </summary>
    Public Sub Drive_AdaptiveAparent(ByRef MyN As Integer, ByRef DS As DesignSection, _
                                 ByRef MyI As ProjectInformation, ByRef MyW As WallResults, _
                                 ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef SP As List(Of Support), _
                                 MyB As Boring, ByRef SL As List(Of Soil), ByRef tempUserCode As General_SoilCode, _
                                 ByRef Windex As Integer, ByVal SkipKaCalcs As Boolean, _
                                 ByRef UseCustomLineMode As Boolean, ByRef MyXML As MyXML_Result, _
                                 ByRef UseSingleAlpha As Boolean, ByRef AlphaSur As Double, _
                                 ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim Hexc As Double 'excavation height
        Dim iSupTop As Integer = -1
        Dim iTop As Integer = 0
        Dim iExc As Integer = 0
        Dim Exc As Double
        Dim i As Integer = 0 'side
        Dim texcSoilSvl As Double '= texcEffVerticalStress
        Dim texcSoilSvT As Double '= total vertical stress at excavation subrade
        Dim HsupTop As Double
        Dim HsupBot As Double
        Dim fws As String = ""
        Dim TAB As String

        Dim ELsurEXC As Double = 0
        Dim ELtrHB As Double = 0
        Dim ELtrHU As Double = 0

        Dim xavPress As Double

        Dim fakaADJ As Double

        Dim FSbasal As Double
        Dim SuBasex As Double
        Dim NsiN As Double

        Dim txtFSbasal As String

        If MyScratch IsNot Nothing Then
            MyScratch.WriteMSG(" ")
        End If
        '###################################################################################################################
        'DRIVING:
        '###################################################################################################################
        TAB = vbTab & vbTab
        MyXML.Add_SimpleText(" ")
        SetExcavationLevelsAndIndexes(ST, MyW, Exc, ELsurEXC, Hexc, iTop, i, iExc)
        'exit if excavation is at 0 height (level fills etc)
        If Hexc = 0.0 Then Exit Sub

        ' Effective vertical stress at the excavation node, taken from the left or right arrays
        ' according to iTop.
        If iTop <= 0 Then texcSoilSvl = MyW.SvL(iExc, MyN) Else texcSoilSvl = MyW.SvR(iExc, MyN)

        ' Total vertical stress at the excavation node, using the same side rule; it feeds the
        ' basal stability number below.
        Select Case iTop
            Case Is <= 0
                texcSoilSvT = MyW.SvTL(iExc, MyN)
            Case Is > 0
                texcSoilSvT = MyW.SvTR(iExc, MyN)
        End Select
        MyXML.Add_SimpleText("Adaptive apparent driving earth pressures, stage: " & ST.Name)
        MyXML.Add_SimpleText("Excavation height H= " & Math.Round(Hexc, 3) & ", Surface ELtop: = " & Math.Round(ELsurEXC, 3) & ", Excavation ELexc: " & Math.Round(Exc, 3))
        MyXML.Add_SimpleEqual("Total vertical stress " & GREEK_Sigma, "vt.Bot", Math.Round(texcSoilSvT, 3), MyI.UnitS & " at excavation level.")
        MyXML.Add_SimpleEqual("Effective vertical stress " & GREEK_Sigma, "ve.Bot", Math.Round(texcSoilSvl, 3), MyI.UnitS & " at excavation level.")

        Call GetTopBottomSupportElevations(SP, MyN, Windex, ELtrHU, ELtrHB, Exc, ELsurEXC, iSupTop)
        ' Type 0 takes triangle heights as fractions of Hexc. Type 1 takes them as fractions of
        ' the surface-to-top-support and bottom-support-to-subgrade spans. Any other value leaves
        ' both at zero, which gives a rectangle.
        Select Case ST.Drive_AdaptiveApparent_HtriangType
            Case 0
                HsupTop = Hexc * ST.Drive_AdaptiveApparent_HsupTop
                HsupBot = Hexc * ST.Drive_AdaptiveApparent_HsupBot
            Case 1
                HsupTop = (ELsurEXC - ELtrHU) * ST.Drive_AdaptiveApparent_HsupTop
                HsupBot = (ELtrHB - Exc) * ST.Drive_AdaptiveApparent_HsupBot
        End Select

        ' ELtrHU and ELtrHB are overwritten with the elevations where the top and bottom triangles
        ' end, for use by Drive_SetApparentPressures.
        ELtrHU = ELsurEXC - HsupTop
        ELtrHB = Exc + HsupBot
        'CALCULATE APPARENT PRESSURE DIAGRAM:
        '##############################################################################
        Select Case ST.Drive_AdaptiveApparent_PressureMethod
            Case 0 'Peck 1969:
                'Calculates active pressures:
                ST.MinPressureOpts.SetMinActivePressures(MyW, MyN, iTop, ST, DS, Windex, -1)
                ST.MinPressureOpts.SetSpringMinR(MyW, MyN, iTop, ST, DS, Windex)
                Dim Fact As Double = Integrate_ActivePressures(MyW, MyN, 0, iExc, iTop)
                ' The trapezoid area is q·(H − (Ht+Hb)/2), so q = 2F/(2H − Ht − Hb). For example,
                ' F = 100, H = 10 and Ht = Hb = 2 give q = 12.5. mFact is the target thrust scaled
                ' by mKa.
                Dim mFact As Double = Fact * ST.Drive_AdaptiveApparent_mKa
                'use corrected normal distribution approximation:
                xavPress = 2.0 * Fact / (2.0 * Hexc - HsupTop - HsupBot)

                'update drive pressures in WallResults: 
                '###########################################################################################
                Call Drive_PlaceTrapezoidalPressures(MyN, iTop, MyW, i, iExc, Hexc, HsupTop, HsupBot, xavPress)

                ' Work arrays are sized to the wall's node count, so they can be indexed by the
                ' same node numbers as MyW.
                Dim upBound As Integer = MyW.RES.EL.GetUpperBound(0)
                Dim alphaADJ(upBound) As Double
                Dim APPm(upBound) As Double
                ' Fills per-node contribution factors (alphaADJ) and apparent coefficients (APPm)
                ' from the effective stress at subgrade and the soils.
                Call Drive_AdaptiveApparent_SetContributionFactors(MyW, iTop, ST, MyN, i, iExc, DS, alphaADJ, APPm, texcSoilSvl, Hexc, P3.Soils)

                Dim Pmax(upBound) As Double
                Dim PmaxU(upBound) As Double
                ' Turns the uniform peak xavPress into per-node maxima for the driving (Pmax) and
                ' second (PmaxU) pressure arrays.
                Call Drive_Adaptive_SetMaxVals(xavPress, Pmax, PmaxU, i, iExc, alphaADJ, APPm)

                'set new apparent pressures:
                Dim PR(upBound) As Double
                Dim PU(upBound) As Double
                ' Shapes the per-node maxima with the top and bottom triangles between the
                ' elevations set above.
                Call Drive_SetApparentPressures(PR, PU, Pmax, PmaxU, MyW, i, iExc, HsupTop, HsupBot, ELtrHU, ELtrHB, ELsurEXC, Exc)
                'update drive pressures in WallResults!
                Call PassArrayPressuresToSide(iTop, PR, PU, i, iExc, MyW, MyN, True)

                ' Integrates the pressures just placed, so they can be compared with the target
                ' thrust mFact.
                Dim ActualF As Double = Integrate_PressuresR(MyW, MyN, i, iExc, iTop)

                ' Rescales both arrays so their integral matches mFact; for example, a target of
                ' 90 against 120 placed gives a factor of 0.75. When mFact is not positive, the
                ' shaped pressures are kept as placed.
                If mFact > 0.0 Then
                    fakaADJ = mFact / ActualF
                    Call Mod_Math.Array_Multiply(PR, fakaADJ)
                    Call Mod_Math.Array_Multiply(PU, fakaADJ)
                    'update drive pressures in WallResults: (this SHOULD be exactly the same as the original)
                    Call PassArrayPressuresToSide(iTop, PR, PU, i, iExc, MyW, MyN, True)
                End If

                'use Peck for Su from FHWA
                If ST.Drive_AdaptiveApparent_UsePeckForSu = True Then
                    'output Peck extra factor to XML since Su basal for Lo is usually not given:
                    Dim FSbAS As Double = -1.0
                    ' Any exception while computing basal stability falls back to a stability
                    ' number of 5.
                    Try
                        FSbasal = Calculate_BasalFSIndex_Basic(MyN, MyW, MyB, ST, ST, GWT, MyI, SL, tempUserCode, DS, NsiN, UseCustomLineMode, txtFSbasal, TAB, True, MyXML, Winst, P3, Windex)
                        MyXML.Add_SimpleEqual("FS", "basal", Math.Round(FSbasal, 3), " basal stability safety factor")
                        txtFSbasal = TAB & "Depth to base rock layer (or other firm layer ot bottom of model) dBase = " & Math.Round(NsiN, 3) & MyI.UnitL & vbCrLf
                        MyXML.Add_SimpleEqual("d", "base", Math.Round(NsiN, 3), MyI.UnitL & " depth to base rock or other firm layer to bottom of model.")
                        ' The base strength is back-figured as Su = FS·σvt/5.7, so N = σvt/Su
                        ' reduces to 5.7/FS. For example, FS = 1.5 gives N = 3.8.
                        SuBasex = FSbasal * texcSoilSvT / 5.7
                        FSbAS = texcSoilSvT / SuBasex
                        txtFSbasal &= TAB & "FS basal = " & Math.Round(FSbasal, 3) & ", SuBase(average)= FS Basal x svtBot/ 5.7 = " & Math.Round(SuBasex, 3) & MyI.UnitS & vbCrLf
                        txtFSbasal &= TAB & "NsIndex = svtBOT / SuBase = " & Math.Round(FSbAS)
                        MyXML.Add_FractionTwoByOne("Average base undrained shear strength S", "u.Base", "FS", "basal", "", GREEK_Sigma, "vt.Bot", "", "5.7", "", "", Math.Round(SuBasex, 3), MyI.UnitS)
                        MyXML.Add_TwoParameterFraction("Stability number (index) N", "sIndex", GREEK_Sigma, "vt.Bot", "S", "u.Base", Math.Round(FSbAS, 3), " per FHWA.")
                    Catch ex As Exception
                        ' Fallback text and N = 5 are used when basal stability cannot be
                        ' computed.
                        txtFSbasal = TAB & "Error in FSbasal or FSbasal not applicable, use NsIndex = 5 "
                        FSbAS = 5.0
                        MyXML.Add_SimpleEqual("Assumed stability index N", "sIndex", "5", " error in FSbasal or FSbasal not applicable.")
                    End Try

                    ' Applies the soft-clay Peck adjustment to the placed pressures using the
                    ' stability number FSbAS and the triangle heights.
                    Call FHWA_SetUndrainedClaysPeck(MyN, MyW, iTop, ST.mClay, ST.Use50PerCentLimitStiffProfiles, fws, vbTab, UseSingleAlpha, AlphaSur, MyXML, HsupTop, HsupBot, FSbAS, P3.Soils, P3.GeneralInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)
                End If
                'add Ka zones
                Call MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, SL, DS.ProjectInfo, False, Winst, 1.0)
                ' After the Ka zones are applied, sets the driving pressures below subgrade.
                Call Drive_Ka_BelowSubgrade(MyN, iTop, MyW)
            Case 1 'direct input of M:
                Dim upBound As Integer = MyW.RES.EL.GetUpperBound(0)
                Dim APPm(upBound) As Double
                Dim mActual(upBound) As Double
                ' Computes per-node apparent coefficients and actual soil pressures directly from
                ' the user's M values.
                Call Drive_AdaptivePass_SoilPressFromM(MyW, iTop, ST, MyN, i, iExc, DS, APPm, mActual, Hexc, P3.Soils)

                'set new apparent pressures:
                Dim PR(upBound) As Double
                Dim PU(upBound) As Double
                ' APPm and mActual take the place of the maxima arrays, so no thrust rescaling is
                ' done in this method.
                Call Drive_SetApparentPressures(PR, PU, APPm, mActual, MyW, i, iExc, HsupTop, HsupBot, ELtrHU, ELtrHB, ELsurEXC, Exc)
                'update drive pressures in WallResults!
                Call PassArrayPressuresToSide(iTop, PR, PU, i, iExc, MyW, MyN, True)

            Case 2 'direct input of total thrust: 
                ' The user thrust is m·H², and dividing by the trapezoid's effective height gives
                ' the peak. For example, m = 5, H = 10 and Ht = Hb = 2 give 500/8 = 62.5.
                xavPress = ST.Drive_AdaptiveApparent_mHthrust * (Hexc ^ 2.0) / (Hexc - 0.5 * HsupTop - 0.5 * HsupBot)
                MyXML.Add_SimpleText("Adaptive pressures defined by user with total thrust method m H^2:")
                Call Drive_PlaceTrapezoidalPressures(MyN, iTop, MyW, i, iExc, Hexc, HsupTop, HsupBot, xavPress)

            ' Blends active and at-rest pressures as (1 − r)·Ka + r·Ko, with r = Drive_KaKoRat,
            ' then converts the total to a trapezoid.
            Case 3 'fraction between Ka and Ko for partial overexcavation:
                MyXML.Add_SimpleText("Adaptive pressures defined from values between active and at-rest:")
                MyXML.Add_TwoParameterAdd(GREEK_Sigma, "h.drive", Math.Round(1.0 - ST.Drive_KaKoRat, 2) & GREEK_Sigma, "h.Ka", Math.Round(ST.Drive_KaKoRat, 2) & GREEK_Sigma, "h.Ko", " total driving thrust", " ")
                'add Ka zones
                Call MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, SL, DS.ProjectInfo, False, Winst, 1.0)

                ' Ka zones are set first so that the blend starts from updated active values.
                Call Drive_KaKo(MyN, MyW, iTop, ST.Drive_KaKoRat)

                'calculate total inital thrust:
                ST.MinPressureOpts.SetMinActivePressures(MyW, MyN, iTop, ST, DS, Windex, -1)
                ST.MinPressureOpts.SetSpringMinR(MyW, MyN, iTop, ST, DS, Windex)
                ' Total thrust from node 0 to subgrade after the blend and the minimum-pressure
                ' limits.
                Dim aRest As Double = Integrate_PressuresR(MyW, MyN, 0, iExc, iTop)

                MyXML.Add_SimpleEqual("Total thrust above excavation F", "h", Math.Round(aRest, P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)

                ' Same trapezoid relation as method 0: q = 2F/(2H − Ht − Hb), so the placed
                ' diagram carries the blended thrust.
                xavPress = 2.0 * aRest / (2.0 * Hexc - HsupTop - HsupBot)
                MyXML.Add_FractionOneByTwo("Max. apparent pressure q", "max.app", "2 F", "h", "", "2H - H", "tr.Top", "", " + H", "tr.Bot", "", Math.Round(xavPress, 3), P3.GeneralInfo.UnitS)

                'update drive pressures in WallResults: 
                '###########################################################################################
                Call Drive_PlaceTrapezoidalPressures(MyN, iTop, MyW, i, iExc, Hexc, HsupTop, HsupBot, xavPress)
        End Select
    End Sub

End Module
