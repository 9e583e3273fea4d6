' Builds design envelopes across walls and applies load-combination factors to a wall's earth and
' water pressures. Calculate_CompositeWallEnvelopes merges one wall's per-stage moment, shear and
' displacement results into shared stage-by-elevation arrays. At each elevation it keeps the value
' of largest magnitude, and it keeps the lowest enabled safety factor per stage. Elevations
' outside the envelope's range are appended, and the columns are re-sorted top-down. The result
' can be written back to the stages and the wall. The two Conventional_ routines scale the
' pressures in place for one index MyN, optionally logging the steps to the XML report.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_Strata
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_SoilLayers
Imports HelixPile.MOD_Log
Imports HelixPile.MOD_InteractionGW
Imports HelixPile.MOD_3dPoint
Imports HelixPile.MOD_RigidBody
Imports HelixPile.FEMbackEnd2D
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_DesignConditions
Imports HelixPile.MOD_EarthPressure
Imports HelixPile.MOD_Geometry

Partial Module MOD_DeepCalculator




    ''' <summary>
    ''' Callers pass the same M, VI, VJ, Dx, EL and FS arrays on each call so that results from
    ''' several walls accumulate in them. An unallocated or empty EL starts a fresh envelope sized
    ''' from MyW.
    ''' </summary>
    Sub Calculate_CompositeWallEnvelopes(ByRef MyW As MOD_WallResults.WallResults, ByRef M(,) As Double,
                     ByRef VI(,) As Double, ByRef VJ(,) As Double, ByRef EL() As Double, ByRef Dx(,) As Double,
                                                   CopyBackToWallB As Boolean, ByRef FS_ROT1() As Double,
    ByRef FS_PAS1() As Double, ByRef FS_EMBED1() As Double, ByRef FS_BAS1() As Double, ByRef ST As List(Of MOD_StageClass.Stage),
                                         ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef Winst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i As Integer
        ' The stage count is taken from the length of the first left spring's IsActive array, so
        ' every stage is assumed to have an entry there.
        Dim NumSp As Integer = MyW.SpLI(0).IsActive.GetUpperBound(0)
        Dim tu As Integer
        Dim NumEL As Integer = MyW.RES.EL.GetUpperBound(0)
        Dim ks As Integer
        Dim ku As Integer
        Dim Z As Double
        Try
            ' GetUpperBound throws on an unallocated array and returns -1 on an empty one, and
            ' both cases fall into the initialisation in the Catch.
            tu = EL.GetUpperBound(0)
            If tu < 0 Then Throw New Exception
        Catch ex As Exception
            ' Envelope arrays are indexed (stage, elevation). Elevation must be the last dimension
            ' because ReDim Preserve can only grow the last dimension of a multi-dimensional
            ' array.
            ReDim M(NumSp, NumEL)
            ReDim VI(NumSp, NumEL)
            ReDim EL(NumEL)
            ReDim VJ(NumSp, NumEL)
            ReDim Dx(NumSp, NumEL)
            ReDim FS_EMBED1(NumSp)
            ReDim FS_PAS1(NumSp)
            ReDim FS_ROT1(NumSp)
            ReDim FS_BAS1(NumSp)
            ' Safety factors start at 1000 so that the first real value passed to Math.Min always
            ' replaces the seed.
            For i = 0 To NumSp
                FS_EMBED1(i) = 1000
                FS_ROT1(i) = 1000
                FS_PAS1(i) = 1000
                FS_BAS1(i) = 1000
            Next
            For i = 0 To NumEL
                EL(i) = MyW.RES.EL(i)
            Next
        End Try

        Dim lM() As Double
        Dim lVi() As Double
        Dim lVj() As Double
        Dim lDx() As Double
        Dim tmpEl() As Double

        ReDim lM(NumEL)
        ReDim lVi(NumEL)
        ReDim lVj(NumEL)
        ReDim lDx(NumEL)
        ReDim tmpEl(NumEL)
        Dim starter As Integer = 0
        Dim Kk As Integer
        ' tmpEl holds this wall's own node elevations, which are used as the x-axis when the
        ' wall's results are looked up at the envelope elevations.
        For Kk = 0 To tmpEl.GetUpperBound(0)
            tmpEl(Kk) = MyW.RES.EL(Kk)
        Next
        ' This is the elevation range the envelope covered before this wall was merged. Wall
        ' elevations outside it are appended after the interpolation pass.
        Dim ELmin As Double = +1.0E+100
        Dim ELmax As Double = -1.0E+100
        For Kk = 0 To tu
            ELmin = Math.Min(ELmin, EL(Kk))
            ELmax = Math.Max(ELmax, EL(Kk))
        Next
        ku = M.GetUpperBound(0)
        ' Only stages present in both this wall and the envelope are merged, which protects
        ' against walls that have different stage counts.
        Dim LastSp As Integer = Math.Min(NumSp, ku)

        For i = 0 To LastSp
            ' A factor is lowered only when the stage enables that check, and the same flags gate
            ' the write-back in Copy_Results_ToStageFS.
            If ST(i).Use_FS_Embed Then FS_EMBED1(i) = Math.Min(FS_EMBED1(i), ST(i).ToeFSembed)
            If ST(i).Use_FS_PAS Then FS_PAS1(i) = Math.Min(FS_PAS1(i), ST(i).ToeFSpas)
            If ST(i).Use_FS_ROT Then FS_ROT1(i) = Math.Min(FS_ROT1(i), ST(i).ToeFSrot)
            If ST(i).Calculate_BasalFS And ST(i).FS_BasalIsCalculated Then FS_BAS1(i) = Math.Min(FS_BAS1(i), ST(i).FS_BasalStability)
            ' MyW.RES stores results as (elevation, stage), the transpose of the envelope layout,
            ' so each stage's column is copied into 1D arrays for interpolation.
            For Kk = 0 To tmpEl.GetUpperBound(0)
                lM(Kk) = MyW.RES.M(Kk, i)
                lVi(Kk) = MyW.RES.VI(Kk, i)
                lVj(Kk) = MyW.RES.VJ(Kk, i)
                lDx(Kk) = MyW.dx(Kk, i)
            Next
            ' A stage is skipped only when the design section uses springs and that stage has no
            ' computed springs. Otherwise its results are merged.
            If Not (ST(i).SpringIsCalculated = False And DS.UseSprings) Then
                ' starter is reset for each stage because Find_VALatX receives it and it is then
                ' used as the lower node of the bracketing segment for the shear and displacement
                ' interpolation.
                starter = 0
                For ks = 0 To EL.GetUpperBound(0)
                    If Find_VALatX(tmpEl, lM, EL(ks), Z, starter) Then
                        ' The signed value with the larger absolute value wins. For example, a
                        ' stored -120 against a new 95 stays -120, while a new -150 replaces it.
                        If Math.Abs(Z) > Math.Abs(M(i, ks)) Then M(i, ks) = Z
                        ' VI, VJ and Dx are interpolated between wall nodes starter and starter+1,
                        ' the same segment Find_VALatX located for the moment.
                        Z = Find_VALinBetweenX(EL(ks), tmpEl(starter), lVi(starter), tmpEl(starter + 1), lVi(starter + 1))
                        If Math.Abs(Z) > Math.Abs(VI(i, ks)) Then VI(i, ks) = Z
                        Z = Find_VALinBetweenX(EL(ks), tmpEl(starter), lVj(starter), tmpEl(starter + 1), lVj(starter + 1))
                        If Math.Abs(Z) > Math.Abs(VJ(i, ks)) Then VJ(i, ks) = Z
                        Z = Find_VALinBetweenX(EL(ks), tmpEl(starter), lDx(starter), tmpEl(starter + 1), lDx(starter + 1))
                        If Math.Abs(Z) > Math.Abs(Dx(i, ks)) Then Dx(i, ks) = Z
                    End If
                Next
            End If


        Next

        ' Wall elevations above ELmax or below ELmin get new envelope columns. Their values are
        ' copied straight in because there is no earlier value to compare against.
        Dim KKKjj As Boolean = False
        For Kk = 0 To tmpEl.GetUpperBound(0)
            If tmpEl(Kk) > ELmax Or tmpEl(Kk) < ELmin Then
                tu = tu + 1
                KKKjj = True
                ' Each append grows EL and all four result arrays by one column while keeping
                ' existing data. Stage rows beyond the merged stages remain zero.
                ReDim Preserve EL(tu)
                ReDim Preserve M(ku, tu)
                ReDim Preserve VI(ku, tu)
                ReDim Preserve VJ(ku, tu)
                ReDim Preserve Dx(ku, tu)
                EL(tu) = tmpEl(Kk)
                For i = 0 To Math.Min(NumSp, ku)
                    M(i, tu) = MyW.RES.M(Kk, i)
                    VI(i, tu) = MyW.RES.VI(Kk, i)
                    VJ(i, tu) = MyW.RES.VJ(Kk, i)
                    Dx(i, tu) = MyW.dx(Kk, i)
                Next
            End If
        Next
        ' Only after an append, the columns are exchange-sorted into descending elevation, and
        ' every stage row is swapped with its column. For example, EL {10, 5, 12} becomes {12, 5,
        ' 10} after ks=0 and {12, 10, 5} after ks=1.
        If KKKjj Then
            For ks = 0 To EL.GetUpperBound(0) - 1
                ' ku is reused as the inner loop index here, so it no longer holds the stage bound
                ' after the sort.
                For ku = ks + 1 To EL.GetUpperBound(0)
                    If EL(ks) < EL(ku) Then
                        SwapValues(EL(ks), EL(ku))
                        For i = 0 To M.GetUpperBound(0)
                            SwapValues(M(i, ks), M(i, ku))
                            SwapValues(VI(i, ks), VI(i, ku))
                            SwapValues(VJ(i, ks), VJ(i, ku))
                            SwapValues(Dx(i, ks), Dx(i, ku))
                        Next
                    End If
                Next
            Next
        End If
        ' The accumulated minima are written back to the stages before the envelope is handed to
        ' Copy_Results_ToWall.
        If CopyBackToWallB Then
            Copy_Results_ToStageFS(ST, FS_BAS1, FS_EMBED1, FS_ROT1, FS_PAS1)

            MOD_Walls.Copy_Results_ToWall(MyW, M, EL, VI, VJ, Dx, True, ST, False, DS, Windex, Winst, P3)
        End If

    End Sub

    ''' <summary>
    ''' Writes envelope safety factors back onto the stages using the same enable flags that
    ''' controlled reading them, so stages with a check disabled keep their own value.
    ''' </summary>
    Public Sub Copy_Results_ToStageFS(ByRef ST As List(Of Stage), ByRef FS_BAS() As Double, ByRef FS_EMBED() As Double,
    ByRef FS_ROT() As Double, ByRef FS_PAS() As Double)
        Dim KSt As Integer
        ' The loop is bounded by the stage count and the length of FS_EMBED. The other three
        ' arrays are expected to be at least as long.
        For KSt = 0 To Math.Min(ST.Count - 1, FS_EMBED.GetUpperBound(0))
            If ST(KSt).Use_FS_Embed Then ST(KSt).ToeFSembed = FS_EMBED(KSt)
            If ST(KSt).Use_FS_PAS Then ST(KSt).ToeFSpas = FS_PAS(KSt)
            If ST(KSt).Use_FS_ROT Then ST(KSt).ToeFSrot = FS_ROT(KSt)
            If ST(KSt).Calculate_BasalFS And ST(KSt).FS_BasalIsCalculated Then ST(KSt).FS_BasalStability = FS_BAS(KSt)
        Next

    End Sub

    ''' <summary>
    ''' Multiplies the I- and J-end spring pressures and the water pressures at every node, for
    ''' index MyN, by the side factors. Calling it twice compounds the factors because the values
    ''' are changed in place.
    ''' </summary>
    Public Sub Conventional_ApplyActionToEarthPressures(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer,
ByRef DR_Side As Integer, ByRef FS_Drive As Double, ByRef FS_Resist As Double, ByRef FS_WAT_DR As Double, ByRef FS_WAT_RES As Double,
ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)


        Dim FSDrive As Double = 1
        Dim FSResist As Double = 1
        Dim FS_Water_Dr As Double
        Dim FS_Water_Res As Double
        Dim NCRV As Integer
        FS_Water_Res = 1
        FS_Water_Dr = 1
        ' With DR_Side -1 the left side is driving and the factors are used as given. With 1 the
        ' pairs are swapped so the right side gets FS_Drive. Any other value leaves every factor
        ' at 1, so nothing changes.
        Select Case DR_Side
            Case -1 'Active pressures 
                FSDrive = FS_Drive
                FSResist = FS_Resist
                FS_Water_Dr = FS_WAT_DR
                FS_Water_Res = FS_WAT_RES

                ' Only factors different from 1 are logged, so a neutral load combination adds no
                ' lines to the report.
                If OptRecordXML Then
                    If FS_Drive <> 1 Then MyXML.Add_SimpleEqual("Multiply earth pressures on left side by FS", "earth", Math.Round(FS_Drive, 3), " (load combination or design approach)")
                    If FS_Resist <> 1 Then MyXML.Add_SimpleEqual("Multiply earth pressures on right side by " & GREEK_PHI, "resist", Math.Round(FS_Resist, 3), " (load combination or design approach)")
                    If FS_WAT_DR <> 1 Then MyXML.Add_SimpleEqual("Multiply water pressures on left side by FS", "water.Drive", Math.Round(FS_WAT_DR, 3), " (load combination or design approach)")
                    If FS_WAT_RES <> 1 Then MyXML.Add_SimpleEqual("Multiply water pressures on right side by FS", "earth", Math.Round(FS_WAT_RES, 3), " (load combination or design approach)")

                End If
            Case 1
                FSDrive = FS_Resist
                FSResist = FS_Drive
                FS_Water_Dr = FS_WAT_RES
                FS_Water_Res = FS_WAT_DR
                If OptRecordXML Then
                    If FS_Drive <> 1 Then MyXML.Add_SimpleEqual("Multiply earth pressures on right side by FS", "earth", Math.Round(FS_Drive, 3), " (load combination or design approach)")
                    If FS_Resist <> 1 Then MyXML.Add_SimpleEqual("Multiply earth pressures on left side by " & GREEK_PHI, "resist", Math.Round(FS_Resist, 3), " (load combination or design approach)")
                    If FS_WAT_DR <> 1 Then MyXML.Add_SimpleEqual("Multiply water pressures on right side by FS", "water.Drive", Math.Round(FS_WAT_DR, 3), " (load combination or design approach)")
                    If FS_WAT_RES <> 1 Then MyXML.Add_SimpleEqual("Multiply water pressures on left side by FS", "earth", Math.Round(FS_WAT_RES, 3), " (load combination or design approach)")
                End If

        End Select

        ' Any exception is swallowed, so nodes processed before a failure keep their factored
        ' values while later nodes stay unfactored.
        Try
            Dim lastNode As Integer = MyW.SpLI.GetUpperBound(0)
            Dim TIE_Layer_L As Integer = -1
            Dim TIE_Layer_R As Integer = -1
            ' Both branches apply identical multiplications. The XML branch also logs the factored
            ' pressures.
            If OptRecordXML = False Then
                For NCRV = 0 To lastNode
                    MyW.SpLI(NCRV).R(MyN) *= FSDrive
                    MyW.SpLJ(NCRV).R(MyN) *= FSDrive
                    MyW.SpRI(NCRV).R(MyN) *= FSResist
                    MyW.SpRJ(NCRV).R(MyN) *= FSResist

                    MyW.WpresL(NCRV, MyN) *= FS_Water_Dr
                    MyW.WpresR(NCRV, MyN) *= FS_Water_Res
                Next
            Else
                For NCRV = 0 To lastNode
                    MyW.SpLI(NCRV).R(MyN) *= FSDrive
                    MyW.SpLJ(NCRV).R(MyN) *= FSDrive
                    If FSDrive <> 1 Then
                        ' And binds tighter than Or, so an entry is logged at the last node or
                        ' wherever the soil index differs from the last logged layer and SvL is
                        ' positive. This gives one entry per layer change rather than one per
                        ' node.
                        If MyW.SpLI(NCRV).SoilIndex(MyN) <> TIE_Layer_L And MyW.SvL(NCRV, MyN) > 0 Or NCRV = lastNode Then
                            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(FSDrive, 3), "", Math.Round(MyW.SpLI(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                            TIE_Layer_L = MyW.SpLI(NCRV).SoilIndex(MyN)
                        End If
                        If MyW.SpLJ(NCRV).SoilIndex(MyN) <> TIE_Layer_L And MyW.SvL(NCRV, MyN) > 0 Then
                            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(FSDrive, 3), "", Math.Round(MyW.SpLJ(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")

                            TIE_Layer_L = MyW.SpLJ(NCRV).SoilIndex(MyN)
                        End If
                    End If
                    MyW.SpRI(NCRV).R(MyN) *= FSResist
                    MyW.SpRJ(NCRV).R(MyN) *= FSResist
                    If FSResist <> 1 Then
                        If MyW.SpRI(NCRV).SoilIndex(MyN) <> TIE_Layer_R And MyW.SvR(NCRV, MyN) > 0 Or NCRV = lastNode Then
                            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(FSResist, 3), "", Math.Round(MyW.SpRI(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                            TIE_Layer_R = MyW.SpRI(NCRV).SoilIndex(MyN)
                        End If
                        If MyW.SpRJ(NCRV).SoilIndex(MyN) <> TIE_Layer_R And -(MyW.SvR(NCRV, MyN) > 0) Then
                            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(FSResist, 3), "", Math.Round(MyW.SpRJ(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                            TIE_Layer_R = MyW.SpRI(NCRV).SoilIndex(MyN)
                        End If
                    End If
                    ' Water pressures use their own factors, which follow the same side swap as
                    ' the earth pressures.
                    MyW.WpresL(NCRV, MyN) *= FS_Water_Dr
                    MyW.WpresR(NCRV, MyN) *= FS_Water_Res
                Next
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Factors only the pressures from node i1 down to the last node on one side, for index MyN.
    ''' FS_Drive goes to the left side for DR_Side -1 and to the right side for 1.
    ''' </summary>
    Public Sub Conventional_MultiplDrivingPressuresBelowNode(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer,
        ByRef DR_Side As Integer,
        ByRef FS_Drive As Double,
        ByRef i1 As Integer,
        ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)


        Dim FSDrive As Double = 1
        Dim FSResist As Double = 1
        Dim NCRV As Integer

        Select Case DR_Side
            Case -1 'Active pressures 
                FSDrive = FS_Drive
                If OptRecordXML Then If FS_Drive <> 1 Then MyXML.Add_SimpleEqual("Multiply earth pressures on left side by m", "earth", Math.Round(FS_Drive, 3), " (load combination or design approach)")
            Case 1
                FSResist = FS_Drive
                If OptRecordXML Then If FS_Drive <> 1 Then MyXML.Add_SimpleEqual("Multiply earth pressures on right side by m", "earth", Math.Round(FS_Drive, 3), " (load combination or design approach)")
        End Select

        Try
            Dim lastNode As Integer = MyW.SpLI.GetUpperBound(0)
            ' When i1 is at or beyond the last node, the routine returns without factoring
            ' anything.
            If i1 >= lastNode Then Exit Sub

            Dim TIE_Layer_L As Integer = -1
            Dim TIE_Layer_R As Integer = -1
            If OptRecordXML = False Then
                Select Case DR_Side
                    ' DR_Side 0 also enters this case, but FSDrive is then still 1, so the left
                    ' pressures are unchanged.
                    Case Is <= 0 'Trunc left
                        For NCRV = i1 To lastNode
                            MyW.SpLI(NCRV).R(MyN) *= FSDrive
                            MyW.SpLJ(NCRV).R(MyN) *= FSDrive
                        Next
                    Case Else
                        For NCRV = i1 To lastNode
                            MyW.SpRI(NCRV).R(MyN) *= FSResist
                            MyW.SpRJ(NCRV).R(MyN) *= FSResist
                        Next
                End Select
            Else
                Select Case DR_Side
                    Case Is <= 0 'Trunc left
                        ' The J-end value at node i1 is logged first and seeds TIE_Layer_L. The
                        ' loop then multiplies and logs from the next node down.
                        NCRV = i1
                        MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff", Math.Round(FSDrive, 3), "", Math.Round(MyW.SpLJ(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                        TIE_Layer_L = MyW.SpLJ(NCRV).SoilIndex(MyN)
                        For NCRV = i1 + 1 To lastNode
                            MyW.SpLI(NCRV).R(MyN) *= FSDrive
                            MyW.SpLJ(NCRV).R(MyN) *= FSDrive
                            If FSDrive <> 1 Then
                                If MyW.SpLI(NCRV).SoilIndex(MyN) <> TIE_Layer_L And MyW.SvL(NCRV, MyN) > 0 Or NCRV = lastNode Then
                                    MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff", Math.Round(FSDrive, 3), "", Math.Round(MyW.SpLI(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                                    TIE_Layer_L = MyW.SpLI(NCRV).SoilIndex(MyN)
                                End If
                                If MyW.SpLJ(NCRV).SoilIndex(MyN) <> TIE_Layer_L And MyW.SvL(NCRV, MyN) > 0 Then
                                    MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff", Math.Round(FSDrive, 3), "", Math.Round(MyW.SpLJ(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")

                                    TIE_Layer_L = MyW.SpLJ(NCRV).SoilIndex(MyN)
                                End If
                            End If
                        Next
                    ' The right-side logging mirrors the left. With OptRecordXML set, a DR_Side
                    ' other than -1 or 1 matches neither case, so nothing is multiplied.
                    Case 1 'Truc Right
                        NCRV = i1
                        MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(FSResist, 3), "", Math.Round(MyW.SpRJ(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                        TIE_Layer_R = MyW.SpRI(NCRV).SoilIndex(MyN)

                        For NCRV = i1 + 1 To lastNode
                            MyW.SpRI(NCRV).R(MyN) *= FSResist
                            MyW.SpRJ(NCRV).R(MyN) *= FSResist
                            If FSResist <> 1 Then
                                If MyW.SpRI(NCRV).SoilIndex(MyN) <> TIE_Layer_R And MyW.SvR(NCRV, MyN) > 0 Or NCRV = lastNode Then
                                    MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(FSResist, 3), "", Math.Round(MyW.SpRI(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                                    TIE_Layer_R = MyW.SpRI(NCRV).SoilIndex(MyN)
                                End If
                                If MyW.SpRJ(NCRV).SoilIndex(MyN) <> TIE_Layer_R And -(MyW.SvR(NCRV, MyN) > 0) Then
                                    MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.RES.EL(NCRV), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(FSResist, 3), "", Math.Round(MyW.SpRJ(NCRV).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                                    TIE_Layer_R = MyW.SpRI(NCRV).SoilIndex(MyN)
                                End If
                            End If

                        Next
                End Select
            End If
        Catch ex As Exception

        End Try


    End Sub


End Module
