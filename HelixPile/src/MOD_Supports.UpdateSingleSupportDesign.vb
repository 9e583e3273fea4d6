' Runs the per-stage design check for one support and keeps its result arrays consistent for every
' support type. UpdateSingleSupportDesign gets the factors of safety for stage MyN, resets that
' stage's slots and then branches on Support.Type: to tieback, strut, raker, slab, wale, pile or
' soil-reinforcement calculators, to zeroed results for types 4 and 5, and to zeroed forces and
' moments when the support is inactive. StrutClearLength measures the strut span between wale
' faces. Check_Steel_Strut and StrutSupportPassBeamLoads both use that span, build the unbraced
' lengths, axial load, dead-load moments and settlement or eccentricity moments, and then add
' accidental loads. Check_Support_WallIndexes clears end-wall links that point back at the start
' wall.
Partial Module MOD_Supports

    '*****SUPPORTS****
    Public Sub UpdateSingleSupportDesign(ByRef MySP As Support, ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallInstance, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils As List(Of soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef P3 As Project3D_Deep, Optional UseFEMresults As Boolean = False)

        Dim BotDepth, topB As Integer
        Dim MxPR, MyPR As Double
        Dim PultSTR, PultGEO As Double
        Dim BottomPier As Integer
        Dim WaleLength As Double
        Dim Check_It As Boolean
        Dim D1, D2, DC, AC As Double

        Dim ConcreteType As eConcreteDesignType
        Dim cMo, cMu As Double
        Dim sMo, sMu As Double

        Dim Concrete_code As String
        Dim Steel_code As String

        Dim tempSlab As Slab
        Dim Accidental_FS As Double = 1.0
        Dim Permanent_FS As Double = 1.0
        Dim Temporary_FS As Double = 1.0

        Dim UseAccidentalLoadFactors As Boolean = False

        Dim SlabStrengthReductionFactor As Double = 1.6
        Dim SlabServiceReductionFactor As Double = 1.2

        Dim FS_STR_UNB As Double = 1
        Dim FS_STRESS As Double = 1
        Dim FS_WALE As Double = 1
        Dim Unb_WaleLength As Double = 1
        Dim FS_GEO As Double = 1
        Dim DitoSTRboolean As Boolean
        ' Converting False to Double gives 0. The flag is passed to SetDesignFactorsForSupport as
        ' a Double, and any nonzero value left in DitoSTR afterwards turns it on.
        Dim DitoSTR As Double = DitoSTRboolean
        Call SetDesignFactorsForSupport(DS, MyN, tempUserCode, Accidental_FS, Temporary_FS, Permanent_FS, UseAccidentalLoadFactors, SlabStrengthReductionFactor, SlabServiceReductionFactor, FS_STRESS, Unb_WaleLength, FS_STR_UNB, FS_GEO, FS_WALE, DitoSTR)
        DitoSTRboolean = DitoSTR <> 0

        ' Clears the report rows for this stage before any branch below writes to them, so a rerun
        ' does not append to old output.
        MySP.MyXML(MyN).MyRow.Clear()

        If MySP.uBottom Is Nothing Then
            ' ReDim Preserve on a Nothing array allocates one slot per IsActive entry. This keeps
            ' the MyN index valid for arrays that an older Support never filled. CapGEOcalc and
            ' CapSTRcalc are allocated the same way below.
            ReDim Preserve MySP.uBottom(MySP.IsActive.GetUpperBound(0))
        End If
        MySP.uBottom(MyN) = 0
        ' A value of -1 marks the geotechnical and structural checks as not computed. In this
        ' method, type 7 overwrites both from the pile results and type 6 sets the structural
        ' check to 0.
        MySP.StressCheckGEO(MyN) = -1
        MySP.StressCheckSTR(MyN) = -1
        MySP.StressCheck(MyN) = 0

        If MySP.CapGEOcalc Is Nothing Then
            ReDim Preserve MySP.CapGEOcalc(MySP.IsActive.GetUpperBound(0))
        End If

        If MySP.CapSTRcalc Is Nothing Then
            ReDim Preserve MySP.CapSTRcalc(MySP.IsActive.GetUpperBound(0))
        End If

        ' A single space is the reset value for the capacity text, so stale text from an earlier
        ' run is not shown.
        MySP.CapGEOcalc(MyN) = " "
        MySP.CapSTRcalc(MyN) = " "

        If MySP.IsActive(MyN) = True Then

            ' FS_ANCH stays 1 unless accidental load factors are in use. In that case it takes the
            ' permanent or temporary factor, chosen by IsPermanent, and FS_critical carries the
            ' matching explanation to the tieback checks.
            Dim FS_ANCH As Double = 1
            Dim FS_critical As String = ""

            If UseAccidentalLoadFactors = True Then
                If MySP.IsPermanent = True Then
                    FS_ANCH = Permanent_FS
                    FS_critical = "* Support is permanent, code specified factor M_Anch = " & Math.Round(FS_ANCH, 3)
                Else
                    FS_ANCH = Temporary_FS
                    FS_critical = "* Support is temporary, code specified factor M_Anch = " & Math.Round(FS_ANCH, 3)
                End If
            End If

            ' Type codes: 0 tieback, 1 strut, 2 raker, 3 slab, 4 and 5 no capacity, 6 wale
            ' support, 7 helical pile, 8 to 10 soil reinforcement. Any other value leaves only the
            ' resets made above.
            Select Case MySP.Type
                Case 0
                    Dim MySupport_NEW As New Support_New()
                    Call MySupport_NEW.PerformTiebackChecks(MySP, BotDepth, MyN, DS, FS_STR_UNB, tempUserCode, UseSlopeCodeB, FS_ANCH, Unb_WaleLength, FS_GEO, MyW, MySoils, MyB, UseCustomLineMode, tempECHO, MySpaceS, FS_critical, Project3D)

                Case 1
                    Dim MySupport_NEW As New Support_New()
                    Call MySupport_NEW.PerformStrutSTRchecks(MySP, MyN, BotDepth, DS, DitoSTRboolean, FS_WALE, P3)
                Case 2
                    Dim MySupport_NEW As New Support_New()
                    Call MySupport_NEW.PerformRakerSTRchecks(MySP, MyN, BotDepth, DS, DitoSTRboolean, FS_WALE, P3)
                Case 3
                    Dim TempSupportIndex As Integer = MySP.Index
                    MySP.ResultsExist(MyN) = True
                    MySP.uBottom(MyN) = 0

                    Dim FS_ult_capacity As Double = 1.0
                    ' The precedence is a default of 1.0, then the stage-0 wall factor if enabled,
                    ' then FS_WALE when the flag is on. For example, with FS_STR_Wall 1.5 and the
                    ' flag on with FS_WALE 1.67, the result is 1.67.
                    If DS.Staging(0).S(MyN).UseWallFS Then FS_ult_capacity = DS.Staging(0).S(MyN).FS_STR_Wall

                    If DitoSTRboolean Then FS_ult_capacity = FS_WALE
                    MySP.FS_ULT(MyN) = FS_ult_capacity

                    Dim WaleLengthX As Double = P3.Slabs(TempSupportIndex).Bf / DS.ProjectInfo.ConvLD

                    ' The slab moments and shears come from either the simple method or the FEM
                    ' results. They must be in place before GenerateFiles_SlabSupportOneStage
                    ' writes the slab report.
                    If UseFEMresults = False Then
                        SlabSupportFactoredMomentsShears(MySP, MyN, P3.Slabs(MySP.Index), SlabStrengthReductionFactor, SlabServiceReductionFactor, DS.ProjectInfo, P3.Slabs, P3.Concrete)
                    Else
                        SlabSupportFactoredMomentsShearsFEM(MySP, MyN, P3.Slabs(MySP.Index), SlabStrengthReductionFactor, SlabServiceReductionFactor, DS.ProjectInfo, P3.Concrete)
                    End If

                    Dim MySupport_NEW As New Support_New()
                    Call MySupport_NEW.GenerateFiles_SlabSupportOneStage(DS, BotDepth, P3.Concrete, P3.RebarSteel, ConcreteCodes(DS.ConcCodeIndex), Concrete_code, DSindex, Steel_code, MyN, True, FS_ult_capacity, MySP.MyXML(MyN), P3.Slabs, MySP)

                Case 4
                    ' Types 4 and 5 carry no capacity. ResultsExist is still set True with every
                    ' load and capacity at zero, so the stage reports as done.
                    MySP.ResultsExist(MyN) = True
                    MySP.PultGEO(MyN) = 0
                    MySP.PallGEO(MyN) = 0
                    MySP.PallSTR(MyN) = 0
                    MySP.PultSTR(MyN) = 0
                    MySP.StressCheck(MyN) = 0
                    MySP.M(MyN) = 0

                Case 5
                    MySP.ResultsExist(MyN) = True
                    MySP.PultGEO(MyN) = 0
                    MySP.PallGEO(MyN) = 0
                    MySP.PallSTR(MyN) = 0
                    MySP.PultSTR(MyN) = 0
                    MySP.StressCheck(MyN) = 0
                    MySP.M(MyN) = 0

                Case 6

                    MySP.ResultsExist(MyN) = True
                    MySP.PultGEO(MyN) = 0
                    MySP.PallGEO(MyN) = 0
                    MySP.PallSTR(MyN) = 0
                    MySP.PultSTR(MyN) = 0
                    MySP.StressCheck(MyN) = 0
                    MySP.StressCheckSTR(MyN) = 0
                    MySP.M(MyN) = 0

                    ' Uses the same factor precedence as the slab case: 1.0, then the wall factor,
                    ' then FS_WALE when the flag is on.
                    Dim FS_ult_capacity As Double = 1.0
                    If DS.Staging(0).S(MyN).UseWallFS Then FS_ult_capacity = DS.Staging(0).S(MyN).FS_STR_Wall

                    If DitoSTRboolean Then FS_ult_capacity = FS_WALE
                    MySP.FS_ULT(MyN) = FS_ult_capacity

                    ' Loads and moments are computed first because CalculateCapacity uses the
                    ' values this call leaves on MySP for stage MyN.
                    WaleSupports(MySP.Index).CalculateSupportLoadsAndMoments(MySP, MyN, P3.WaleSections, FS_ult_capacity, DS)

                    WaleSupports(MySP.Index).CalculateCapacity(MySP, P3.WaleSections, MyN, DSindex, BotDepth, SteelCodes(DS.MySupportSteelCodeALL), ConcreteCodes(DS.ConcCodeIndex), P3.Concrete, P3.Steel, P3.RebarSteel, DS.ProjectInfo, DS, FS_ult_capacity, P3.HydraulicWalers)

                Case 7
                    ' The stage index is the negated DR_Side of the support's own wall, not wall
                    ' 0. For example, a DR_Side of 1 becomes -1.
                    Dim _StageIndex As Integer = -DS.Staging(MySP.WallIndex).S(MyN).DR_Side
                    Dim useFE As Boolean = DS.UseFE()

                    Dim PileResults As MOD_HelicalPileResults.HelicalPileResults = MOD_SupportElementCalculator.SupportElementCalculator.PerformSupportPileAnalysisOneStage(DS, MySP, MySoils, MyN, useFE, P3, _StageIndex)
                    ' Only the MyN slot of each pile result array is copied, so results for other
                    ' stages on MySP are left unchanged.
                    MySP.PallGEO(MyN) = PileResults.PallGEO(MyN)
                    MySP.PultGEO(MyN) = PileResults.PultGEO(MyN)
                    MySP.PultSTR(MyN) = PileResults.PultSTR(MyN)
                    MySP.PallSTR(MyN) = PileResults.PallSTR(MyN)
                    MySP.StressCheck(MyN) = PileResults.StressCheck(MyN)
                    MySP.StressCheckGEO(MyN) = PileResults.StressCheckGEO(MyN)
                    MySP.StressCheckSTR(MyN) = PileResults.StressCheckSTR(MyN)
                    MySP.ResultsExist(MyN) = PileResults.ResultsExist(MyN)

                    PileResults.CopyStageResults(MySP.MyPileRes, MyN)

                Case 8, 9, 10
                    ''Temporary supports created by soil reinforcements (EPS, Jet Grouts or Generic reinforcements...)
                    MySP.SetSoilReinforcementCapacities(MyN, DS, tempUserCode, P3, MyB, MySP.MyXML(MyN))
                    MySP.ResultsExist(MyN) = True
            End Select

        Else
            ' An inactive support still gets zeroed forces, moments and reactions for this stage,
            ' so reports and later checks never read values left from an earlier active run.
            ' ResultsExist is not changed here.
            MySP.Pall(MyN) = 0
            MySP.Pult(MyN) = 0
            MySP.PultGEO(MyN) = 0
            MySP.PallGEO(MyN) = 0
            MySP.PallSTR(MyN) = 0
            MySP.PultSTR(MyN) = 0
            MySP.StressCheck(MyN) = 0
            MySP.M(MyN) = 0
            MySP.MxALL(MyN) = 0
            MySP.MxULT(MyN) = 0
            MySP.MyALL(MyN) = 0
            MySP.MyULT(MyN) = 0
            MySP.Rnormal(MyN) = 0
        End If

    End Sub

    ''' <summary>
    ''' Only wall counts 0 and 1 are handled. With no walls, every end link is cleared. With one
    ''' wall, a support whose start and end both point at wall 0, or both at wall 1, loses its end
    ''' link. Other counts leave the list unchanged, and any exception is swallowed.
    ''' </summary>
    Public Sub Check_Support_WallIndexes(ByRef SP As List(Of Support), ByRef nW As Integer)

        ' An empty list returns at once without entering the Try.
        If SP.Count = 0 Then Exit Sub

        Dim WallIdx As Integer
        Dim i As Integer
        Try

            If nW = 0 Then
                For i = 0 To SP.Count - 1
                    SP(i).WallIndexEnd = -1
                Next
            ElseIf nW = 1 Then
                WallIdx = 0
                For i = 0 To SP.Count - 1
                    If SP(i).WallIndex = WallIdx AndAlso SP(i).WallIndexEnd = WallIdx Then SP(i).WallIndexEnd = -1
                Next
                WallIdx = 1
                For i = 0 To SP.Count - 1
                    If SP(i).WallIndex = WallIdx AndAlso SP(i).WallIndexEnd = WallIdx Then SP(i).WallIndexEnd = -1
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns |XB − XA|. This is nonzero only for a type-1 strut in a design with a right wall
    ''' whose start and end wall indexes are both set. Every other case leaves XA and XB at 0 and
    ''' returns 0, and callers then fall back to Lfree.
    ''' </summary>
    Public Function StrutClearLength(ByRef MySP As Support, ByRef DS As DesignSection) As Double
        Dim XA As Double
        Dim XB As Double
        Dim Lfree As Double = MySP.Lfree
        If DS.UseRightWall = True Then
            If MySP.Type = 1 Then
                If MySP.WallIndex >= 0 And MySP.WallIndexEnd >= 0 Then
                    ' With a nonzero angle, the strut runs forward from X to X+Lfree. With zero
                    ' angle, it runs backward from X−Lfree to X.
                    XA = MySP.X
                    XB = MySP.X + MySP.Lfree
                    If MySP.Angle <> 0 Then
                        Try
                            If MySP.WaleBeamIndex >= 0 Then
                                ' XB = face + Lfree − (face − X) works out to X + Lfree, so only
                                ' the start moves inward. For example, X=0, Lfree=20 and a face at
                                ' 1.5 give XA=1.5 and XB=20, a length of 18.5.
                                XA = DS.WaleBeams(MySP.WaleBeamIndex).tempXface
                                XB = XA + MySP.Lfree - (DS.WaleBeams(MySP.WaleBeamIndex).tempXface - MySP.X)
                            End If
                        Catch ex As Exception

                        End Try
                        Try
                            If MySP.WaleBeamIndexEnd >= 0 Then
                                ' A wale at the far end sets the end to that wale's face. If the
                                ' lookup throws, the Catch keeps the previous XB.
                                XB = DS.WaleBeams(MySP.WaleBeamIndexEnd).tempXface
                            End If

                        Catch ex As Exception

                        End Try
                    Else
                        XA = MySP.X - MySP.Lfree
                        XB = MySP.X
                        Try
                            If MySP.WaleBeamIndex >= 0 Then
                                XB = DS.WaleBeams(MySP.WaleBeamIndex).tempXface
                                ' XA shifts by the same face offset that moved XB. For example,
                                ' X=20, Lfree=20 and a face at 19 give XB=19 and XA=−1, so the
                                ' length stays 20 unless an end wale resets XA.
                                XA = XA - (MySP.X - DS.WaleBeams(MySP.WaleBeamIndex).tempXface)
                            End If

                        Catch ex As Exception

                        End Try
                        Try
                            If MySP.WaleBeamIndexEnd >= 0 Then
                                XA = DS.WaleBeams(MySP.WaleBeamIndexEnd).tempXface
                            End If

                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If
        End If
        StrutClearLength = Math.Abs(XB - XA)
    End Function

    Public Sub Check_Steel_Strut(MyN As Integer, ByRef MyBM As Beam_Check, ByRef MyL As BeamLoad, ByRef MyS As Support, ByRef MySTRS As Strut, ByRef MyC As Steel_Code, PassBeamParam As Boolean, PassBeamLoads As Boolean, ByRef TextR As String, ByRef MyU As Integer, ByRef iSP As Integer, ByRef MyI As ProjectInformation, ByRef PassToAllowableB As Boolean, ByRef DS As DesignSection, ByRef MyXML As MyXML_Result, ByRef OptIncludeSecondaryDY As Boolean, ByRef FS_Accidental As Double)

        Dim TW As Double
        Dim TopPlace As Integer = MyS.Index

        Dim MyBeam As SteelBeam
        Dim Dy_Lx As Double

        If PassBeamParam = True Then

            Dim Lfree As Double = MyS.Lfree
            ' A positive clear length between wale faces replaces Lfree. A zero result, meaning
            ' the case is not handled above, keeps the support's own Lfree.
            If StrutClearLength(MyS, DS) > 0 Then Lfree = StrutClearLength(MyS, DS)

            ' Defaults are effective-length factors of 1, Cb of 1, and all unbraced lengths equal
            ' to the span. The custom unbraced lengths below may override them.
            MyBM.AnA = 0
            MyBM.AnB = 0
            MyBM.Cb = 1.0
            MyBM.CmX = 1
            MyBM.CmY = 1
            MyBM.Kx = 1.0
            MyBM.Ky = 1.0
            MyBM.Lb = Lfree
            MyBM.Lx = Lfree
            MyBM.Ly = Lfree
            MyBM.UseAngleA = True
            MyBM.IncludeWeight = True

            If MyS.UseCustomUnbraced = True Then

                ' Only a rotation of exactly 90 swaps the vertical and horizontal unbraced
                ' lengths. Any other rotation maps them the same way as 0. Lb is always the
                ' shorter of the two.
                If MySTRS.BM.Rotation = 0 Then
                    MyBM.Lx = MyS.LuV
                    MyBM.Ly = MyS.LuH
                    MyBM.Lb = Math.Min(MyS.LuV, MyS.LuH)
                ElseIf MySTRS.BM.Rotation = 90 Then
                    MyBM.Lx = MyS.LuH
                    MyBM.Ly = MyS.LuV
                    MyBM.Lb = Math.Min(MyS.LuV, MyS.LuH)
                Else
                    MyBM.Lx = MyS.LuV
                    MyBM.Ly = MyS.LuH
                    MyBM.Lb = Math.Min(MyS.LuV, MyS.LuH)
                End If
            End If

            ' Flat W, CH and CM sections get a section angle of 90. Every other case gets 0.
            If MySTRS.BM.Type = eSteelBeamType.W Or MySTRS.BM.Type = eSteelBeamType.CH Or MySTRS.BM.Type = eSteelBeamType.CM Then
                If MySTRS.BM.IsFlat = True Then
                    MyBM.AnB = 90
                Else
                    MyBM.AnB = 0
                End If
            Else
                MyBM.AnB = 0
            End If
        End If

        TW = MySTRS.BM.W
        ' Converts the section weight per length into force units for DL_Moments.
        TW = TW * MyI.ConvWLtoF

        If PassBeamLoads = True Then
            ' The design axial load is the larger of the basic force plus factored thermal force,
            ' and Fx. For example, FxBasic 100, Pthermal 20 and a factor of 1.5 give 130, which is
            ' used over an Fx of 120.
            MyL.P = Math.Max(MyS.FxBasic(MyN) + MyS.Pthermal(MyN) * FS_Accidental, MyS.Fx(MyN))
            ' With FE in use, the FE envelope force returned by ReturnFmax can raise the axial
            ' load further.
            If DS.UseFE Then MyL.P = Math.Max(MyL.P, MyS.ReturnFmax(MyN, False))

            MyL.Mx = 0
            MyL.Myy = 0
            MyL.MxDL = 0
            MyL.MyDL = 0
            DL_Moments(MyBM, TW, MyL.MxDL, MyL.MyDL)
            MyL.MxDL *= MyC.LF_DL
            MyL.MyDL *= MyC.LF_DL

            If MyC.LF_DL <> 1 Then
                MyXML.Add_SimpleEqual("Dead load moments multiplied by load factor LF", "dl", Math.Round(MyC.LF_DL, 3))
            End If

            ' The recorded support moment uses the dead-load moment about the strong axis for
            ' rotation 0 and about the weak axis otherwise.
            If MySTRS.BM.Rotation = 0 Then
                MyS.M(MyN) = MyL.MxDL
            Else
                MyS.M(MyN) = MyL.MyDL
            End If

            MyL.Vx = 0
            MyL.Vy = 0
            MyL.T = 0

            If OptIncludeSecondaryDY Then
                MyXML.Add_SimpleText("Consider secondary moments due to beam settlement")

                ' The settlement at mid-span is computed over Lx. A nonzero minimum eccentricity
                ' replaces it when larger, so Dy is the greater of the two.
                Dim Dy As Double = StrutCenterSettlement(MyBM.Lx, MySTRS, MyXML, MyI)
                Dim Add_y As Double = MyS.MinEccentricity
                If Add_y <> 0 Then
                    MyXML.Add_SimpleEqual(GREEK_DELTA, "y.min", Math.Round(MyS.MinEccentricity, MyI.RoundDX), MyI.UnitD & " min eccentricity")
                    Dy = Math.Max(Dy, Add_y)
                    MyXML.Add_TwoParameterMinComma(GREEK_DELTA, "y", GREEK_DELTA, "y.min", GREEK_DELTA, "y.settlement", Math.Round(Dy, MyI.RoundDX), MyI.UnitD)
                End If

                ' The secondary moment is P times the eccentricity Dy, scaled by ConvDX. It is
                ' added to any Mx already present.
                Dim MdEcc As Double = Math.Abs(Dy * MyI.ConvDX * MyL.P)

                MyL.Mx += MdEcc
                MyXML.Add_TwoParameterMultiply("Due to self settlement M", "x.Dy", GREEK_DELTA, "y", "P", "axial", Math.Round(MdEcc, MyI.RoundM), MyI.UnitM)
                MyXML.Add_SimpleEqual("Moments increased M", "xx", Math.Round(MyL.MxDL, 3), MyI.UnitM)

                If MyS.MinEccentricityY <> 0 Then
                    ' A horizontal eccentricity sets Myy outright to P × |ecc|, scaled by ConvDX.
                    ' It is not added to an existing value.
                    MyL.Myy = MyL.P * Math.Abs(MyS.MinEccentricityY * MyI.ConvDX)
                    MyXML.Add_SimpleEqual("User defined horizontal strut eccentricity " & GREEK_DELTA, "ecc.y", Math.Round(MyS.MinEccentricityY, MyI.RoundDX), MyI.UnitD)
                    MyXML.Add_TwoParameterMultiply("Eccentricity M", "y.Dy", GREEK_DELTA, "ecc.y", "P", "axial", Math.Round(MyL.Myy, MyI.RoundM), MyI.UnitM & " user specified")
                End If

            End If

            ' Accidental loads are added last, after the axial load and moments above are final.
            Add_AccidentalLoadFromSupport(MyL, MyBM, MyS, MyN, MyXML, FS_Accidental, MyI)

        End If

        ' Copies the section properties into a separate SteelBeam, which is what
        ' Analyze_SteelBeamComb takes.
        MyBeam.A = MySTRS.BM.A
        MyBeam.bf = MySTRS.BM.bf
        MyBeam.Cw = MySTRS.BM.Cw
        MyBeam.D = MySTRS.BM.D
        MyBeam.E = MySTRS.BM.E
        MyBeam.Fy = MySTRS.BM.Fy
        MyBeam.Type = MySTRS.BM.Type
        MyBeam.IsCustom = MySTRS.BM.IsCustom
        MyBeam.IsFlat = MySTRS.BM.IsFlat
        MyBeam.Ixx = MySTRS.BM.Ixx
        MyBeam.Iyy = MySTRS.BM.Iyy
        MyBeam.J = MySTRS.BM.J
        MyBeam.k = MySTRS.BM.k
        MyBeam.rT = MySTRS.BM.rT
        MyBeam.rX = MySTRS.BM.rX
        MyBeam.rY = MySTRS.BM.rY
        MyBeam.Section = MySTRS.BM.Section
        MyBeam.Sxx = MySTRS.BM.Sxx
        MyBeam.Syy = MySTRS.BM.Syy
        MyBeam.T = MySTRS.BM.T
        MyBeam.tf = MySTRS.BM.tf
        MyBeam.tP = MySTRS.BM.tP
        MyBeam.tw = MySTRS.BM.tw
        MyBeam.W = MySTRS.BM.W
        MyBeam.Zxx = MySTRS.BM.Zxx
        MyBeam.Zyy = MySTRS.BM.Zyy
        MyBeam.DES = MySTRS.BM.DES
        MyBeam.Section = MySTRS.BM.Section

        ' For a double member, the analysis runs on one member carrying half the load, and its
        ' capacity is doubled afterwards. For example, P=400 gives 200 per member, and a
        ' single-member Pa of 250 becomes 500.
        If MySTRS.IsDoubleMember = True Then

            MyXML.Add_SimpleEqual("Axial load on double steel member P", "2", Math.Round(MyL.P, MyI.RoundF), MyI.UnitF)
            MyL.P *= 0.5
            MyXML.Add_TwoParameterMultiply("Load on single member load P", "1", "0.5", "", "P", "2", Math.Round(MyL.P, MyI.RoundF), MyI.UnitF)

            ' Bracing between the flanges replaces the unbraced length Lb with the strut's own Lb.
            If MySTRS.FlangeIsBraced = True Then
                MyBM.Lb = MySTRS.Lb
            End If

        End If

        Dim MySteelBeamCalculator As New SteelBeamCalculator()
        Call MySteelBeamCalculator.Analyze_SteelBeamComb(MyBeam, MyL, MyBM, TextR, MyC, MyU, MySTRS.SteelMatIndex, False, MyXML, MyI)

        If MySTRS.IsDoubleMember = True Then
            MyXML.Add_SimpleEqual("Design axial capacity for single member of strut P", "cap.1", Math.Round(MyBM.Pa, MyI.RoundF), MyI.UnitF)
            MyBM.Pa *= 2
            MyXML.Add_TwoParameterMultiply("Design axial capacity for double member of strut P", "cap", "2", "", "P", "cap.1", Math.Round(MyBM.Pa, MyI.RoundF), MyI.UnitF)

        End If

        ' Marked complete even when PassBeamParam and PassBeamLoads are both False.
        MyS.ResultsExist(MyN) = True
    End Sub

    ''' <summary>
    ''' This is the timber version of the steel strut setup. It fills MyBM and MyL but runs no
    ''' capacity analysis, so the caller must analyse the beam afterwards. The dead-load factor and
    ''' section rotation come in as arguments, and custom unbraced lengths are not swapped by
    ''' rotation.
    ''' </summary>
    Public Sub StrutSupportPassBeamLoads(MyN As Integer, ByRef MyBM As Beam_Check, ByRef MyL As BeamLoad, ByRef MyS As Support, ByRef MySTRS As TimberSection, PassBeamParam As Boolean, PassBeamLoads As Boolean, ByRef iSP As Integer, ByRef MyI As ProjectInformation, ByRef PassToAllowableB As Boolean, ByRef DS As DesignSection, ByRef MyXML As MyXML_Result, ByRef OptIncludeSecondaryDY As Boolean, ByRef FS_Accidental As Double, ByRef LF_DL As Double, ByRef BMrotation As Double, ByRef P3 As Project3D_Deep)

        Dim MyBeam As SteelBeam
        Dim Dy_Lx As Double

        ' Sets the same defaults as the steel check: clear span between wale faces,
        ' effective-length factors of 1, Cb of 1 and a section angle of 0.
        If PassBeamParam = True Then
            Dim Lfree As Double = MyS.Lfree
            If StrutClearLength(MyS, DS) > 0 Then Lfree = StrutClearLength(MyS, DS)

            MyBM.AnA = 0
            MyBM.AnB = 0
            MyBM.Cb = 1.0
            MyBM.CmX = 1
            MyBM.CmY = 1
            MyBM.Kx = 1.0
            MyBM.Ky = 1.0
            MyBM.Lb = Lfree
            MyBM.Lx = Lfree
            MyBM.Ly = Lfree
            MyBM.UseAngleA = True
            MyBM.IncludeWeight = True

            If MyS.UseCustomUnbraced = True Then

                MyBM.Lx = MyS.LuV
                MyBM.Ly = MyS.LuH
                MyBM.Lb = Math.Min(MyS.LuV, MyS.LuH)
            End If
            MyBM.AnB = 0
        End If
        ' The self weight per length is the timber unit weight times the section area, with the
        ' area converted by ConvDX squared.
        Dim TW As Double = P3.Timber(MySTRS.TimbMatIndex).g * MySTRS.A * (MyI.ConvDX ^ 2)

        If PassBeamLoads = True Then
            ' Uses the same axial-load envelope as the steel strut: the basic force plus factored
            ' thermal force or Fx, whichever is larger, raised by the FE force when FE is used.
            MyL.P = Math.Max(MyS.FxBasic(MyN) + MyS.Pthermal(MyN) * FS_Accidental, MyS.Fx(MyN))
            If DS.UseFE Then MyL.P = Math.Max(MyL.P, MyS.ReturnFmax(MyN, False))

            MyL.Mx = 0
            MyL.Myy = 0
            MyL.MxDL = 0
            MyL.MyDL = 0

            DL_Moments(MyBM, TW, MyL.MxDL, MyL.MyDL)
            MyL.MxDL *= LF_DL
            MyL.MyDL *= LF_DL

            If LF_DL <> 1 Then
                MyXML.Add_SimpleEqual("Dead load moments multiplied by load factor LF", "dl", Math.Round(LF_DL, 3))
            End If

            ' Rotation 0 stores the strong-axis dead-load moment. Any other rotation stores the
            ' weak-axis one.
            If BMrotation = 0 Then
                MyS.M(MyN) = MyL.MxDL
            Else
                MyS.M(MyN) = MyL.MyDL
            End If

            MyL.Vx = 0
            MyL.Vy = 0
            MyL.T = 0

            If OptIncludeSecondaryDY Then
                MyXML.Add_SimpleText("Consider secondary moments due to beam settlement")

                Dim Ixx As Double = MySTRS.ReturnIxx()
                Dim ee As Double = P3.Timber(MySTRS.TimbMatIndex).E
                ' The settlement is the simple-beam deflection under self weight, using the
                ' section's Ixx and the timber E. It is multiplied by P to give the added Mx.
                ' There is no minimum-eccentricity floor or horizontal eccentricity, unlike the
                ' steel check.
                Dim MdEcc As Double = Math.Abs(SimpleBeam_Deflection(Ixx, ee, MyBM.Lx, TW, MyXML, MyI) * MyI.ConvDX * MyL.P)

                MyL.Mx += MdEcc
                MyXML.Add_TwoParameterMultiply("Due to self settlement M", "x.Dy", GREEK_DELTA, "y", "P", "axial", Math.Round(MdEcc, MyI.RoundM), MyI.UnitM)
                MyXML.Add_SimpleEqual("Moments increased M", "xx", Math.Round(MyL.MxDL, 3), MyI.UnitM)
            End If

            ' Accidental loads are applied last, as in the steel check, so they act on the final
            ' axial load and moments.
            Add_AccidentalLoadFromSupport(MyL, MyBM, MyS, MyN, MyXML, FS_Accidental, MyI)
        End If

    End Sub

End Module
