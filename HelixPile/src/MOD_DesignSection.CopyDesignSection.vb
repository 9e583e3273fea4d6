' Copies the complete state of one design section into a second section, DS2, and creates DS2
' first when the caller passes Nothing. The copy runs in a fixed order: scalar settings first,
' then the wall count and staging size, then walls and per-wall stages, then each support, load
' and geometry collection. The restored soil codes and the per-stage copy both depend on DS2's
' staging having been sized before them. Most collections on DS2 are cleared and rebuilt with
' fresh objects. Each block traps its own exceptions so that later blocks still run, and an
' unexpected error in the outer block shows a message box.
Partial Module MOD_DesignSection

    Partial Public Class DesignSection

        ''' <summary>
        ''' Fills DS2 in place from Me. DS2 is ByRef so that a section created here reaches the
        ''' caller. Of the Boolean options, this body reads CopyNames, OptCopyAnalysisTypeNotLinked,
        ''' OptDoNotCopyAnalysisType, CopySoilCodeOptionsB, CopyLoadCombinationsB,
        ''' OptionCopySlopeCodeCase and OptCopyTags. P3 is passed on for the RT wall paths and the
        ''' train embankment points.
        ''' </summary>
        Public Sub Copy_DesignSection(ByRef DS2 As DesignSection, ByVal CopyMethods As Boolean, ByVal CopyWalls As Boolean, ByVal CopyWaters As Boolean, ByVal CopySurfaces As Boolean, ByVal CopyLoads As Boolean,
                                      ByVal CopyBLGDindexes As Boolean, CopyNames As Boolean, CopySoilCodeOptionsB As Boolean, CopyLoadCombinationsB As Boolean,
                                      ByVal OptionCopySlopeCodeCase As Boolean, ByVal OptDoNotCopyAnalysisType As Boolean, ByRef OptCopyAnalysisTypeNotLinked As Boolean, ByRef OptCopyTags As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' When no target is supplied, a new section is built, and the ByRef parameter hands it
            ' back to the caller.
            If DS2 Is Nothing Then DS2 = New DesignSection

            ' nodd is reused throughout: it holds the wall upper bound in the wall loops and the
            ' last index of whichever collection is being copied. The loops run 0 To nodd, so it
            ' is an index, not a count.
            Dim s, i, j, iw, js, numStages, nodd, je, nstages1, nstagesMax As Integer
            Dim oldsoilcode() As Integer
            Dim oldsoilcase() As Integer
            Dim oldsoiluse() As Boolean
            ' LpassA starts True and is set False only when the link flags are not copied and DS2
            ' already has DoNotLinkWallFriction set. It is then passed to each wall copy and to
            ' every stage's Copy_Methods.
            Dim LpassA As Boolean = True

            Try
                'copy input variables to existing DS2...................................................................................

                If CopyNames = True Then
                    DS2.Name = Name
                End If

                ' When the option is off, DS2 keeps its own link flags, and its wall-friction flag
                ' decides LpassA.
                If OptCopyAnalysisTypeNotLinked = True Then
                    DS2.DoNotLinkAnalysisType = DoNotLinkAnalysisType
                    DS2.DoNotLinkWallFriction = DoNotLinkWallFriction
                Else
                    If DS2.DoNotLinkWallFriction = True Then LpassA = False
                End If
                DS2.DontUseWalls = DontUseWalls

                ' When OptDoNotCopyAnalysisType is True, DS2 keeps its analysis type. The same
                ' option is also passed to the stage surface and method copies further down.
                If OptDoNotCopyAnalysisType = False Then

                    DS2.UseConventional = UseConventional
                    DS2.UseSprings = UseSprings
                    DS2.ModelType = ModelType
                End If

                ' Both info fields take the source's ProjectInfo before SetDefaultGlobal runs on
                ' DS2. The following line then assigns the source's GlobalXY, so DS2 ends with the
                ' source value rather than the default.
                DS2.MyInfo = ProjectInfo
                DS2.ProjectInfo = ProjectInfo
                Call SetDefaultGlobal(DS2.GlobalXY, DS2.MyInfo)

                DS2.GlobalXY = GlobalXY


                DS2.OptionNoTension = OptionNoTension
                DS2.OptUseDistributionSurchargeApproachLEM = OptUseDistributionSurchargeApproachLEM
                DS2.AlgorithmicMethod = AlgorithmicMethod
                DS2.MeshDiscritization = MeshDiscritization
                DS2.FEMenableK0Conditions = FEMenableK0Conditions
                DS2.NL_ANALYSIS_TYPE = NL_ANALYSIS_TYPE
                DS2.AngleFromY = AngleFromY


                DS2.Auto_Redesign_Supports = Auto_Redesign_Supports
                DS2.Auto_Redesign_Toe = Auto_Redesign_Toe
                DS2.Auto_Redesign_Wall = Auto_Redesign_Wall
                DS2.Auto_SoilKp = Auto_SoilKp
                DS2.Auto_SoilKp_Caquot = Auto_SoilKp_Caquot
                DS2.Auto_SoikKo_Paratie = Auto_SoikKo_Paratie

                DS2.AutoTiebackMethod = AutoTiebackMethod
                DS2.AutoTiebackZuser = AutoTiebackZuser
                DS2.UserDrivingSide = UserDrivingSide


                DS2.ProblemType = ProblemType
                DS2.ShapeType = ShapeType

                DS2.IgnoreWallHoopAction = IgnoreWallHoopAction
                DS2.ExcavationLength = ExcavationLength

                DS2.ConsiderSOEeffectOnFootingPiles = ConsiderSOEeffectOnFootingPiles
                DS2.SOEfactorOnFootingPiles = SOEfactorOnFootingPiles
                DS2.EmbankmentEffectOnPiles = EmbankmentEffectOnPiles


                DS2.BoringIndex = BoringIndex
                DS2.SPTindex = SPTindex
                DS2.CPTindex = CPTindex

                DS2.ConcCodeIndex = ConcCodeIndex

                DS2.MySupportConcCodeALL = MySupportConcCodeALL
                DS2.MySupportConcCodeULT = MySupportConcCodeULT
                DS2.MySteelCode = MySteelCode
                DS2.ControlESP = ControlESP

                DS2.CopyParatieDirectory = CopyParatieDirectory
                DS2.MySupportSteelCodeALL = MySupportSteelCodeALL
                DS2.MySupportSteelCodeULT = MySupportSteelCodeULT

                DS2.PARATIE_Iterations = PARATIE_Iterations
                DS2.PARATIE_Mesh = PARATIE_Mesh

                DS2.SizeStandard = SizeStandard

                'these vares are like II project but no new windows form to change these:
                DS2.UseRightWall = UseRightWall
                DS2.UseSlopeFSforClough = UseSlopeFSforClough
                DS2.UseSoilBonds = UseSoilBonds
                DS2.UseActualKpEquationsInParatie = UseActualKpEquationsInParatie
                DS2.StackDiagramsTypeL = StackDiagramsTypeL
                DS2.StackDiagramsTypeR = StackDiagramsTypeR


                DS2.SteelCodeIndex = SteelCodeIndex
                DS2.ConcCodeIndex = ConcCodeIndex

                DS2.CopyParatieDirectory = CopyParatieDirectory

                DS2.DoNotPerformStructuralDesign = DoNotPerformStructuralDesign
                DS2.ExamineHighSeismicReinfRequire = ExamineHighSeismicReinfRequire
                DS2.UseOnlySteelForSecantPileShearCheck = UseOnlySteelForSecantPileShearCheck

                ' DS2 keeps its own load combination choice unless CopyLoadCombinationsB is True.
                If CopyLoadCombinationsB = True Then
                    DS2.UseLoadCombination = UseLoadCombination
                    DS2.LoadCombinationIndex = LoadCombinationIndex
                End If
                DS2.Crack_AllowWidth_LongTerm = Crack_AllowWidth_LongTerm
                DS2.Crack_AllowWidth_ShortTerm = Crack_AllowWidth_ShortTerm

                DS2.CustomSoilLineTablePosition = CustomSoilLineTablePosition

                DS2.UseCustomResultAxisElevation = UseCustomResultAxisElevation
                DS2.CustomAxisElevationDifference = CustomAxisElevationDifference

                DS2.UseCNmethodForSupportStiffness = UseCNmethodForSupportStiffness
                DS2.OptUseDistributionSVEImpactApproachLEM = OptUseDistributionSVEImpactApproachLEM
                DS2.BaseShearDistributionApproach = BaseShearDistributionApproach

                DS2.GravityWallDistributionImpactApproachLEM = GravityWallDistributionImpactApproachLEM
                ' A missing Soil_Equation on the source is created here, so the source itself may
                ' change, and CopyTo always has an object to run on.
                If Soil_Equation Is Nothing Then Soil_Equation = New MOD_Soil_Equations.Soil_Equations
                Soil_Equation.CopyTo(DS2.Soil_Equation)

                'FEA input variables---------------------------


                DS2.FE_MeshRefineMent = FE_MeshRefineMent
                DS2.FE_RefineMeshSurfaces = FE_RefineMeshSurfaces
                DS2.FE_TensionCutoffMode = FE_TensionCutoffMode
                DS2.FE_HardeningSoil_Solution = FE_HardeningSoil_Solution
                DS2.FE_UserdefinedMesh = FE_UserdefinedMesh
                DS2.FE_soilmeshDL = FE_soilmeshDL
                DS2.FE_wallmeshN = FE_wallmeshN
                DS2.FE_supportmeshN = FE_supportmeshN
                DS2.FE_MinCohesion = FE_MinCohesion
                DS2.FE_UseMinimumCohesion = FE_UseMinimumCohesion
                DS2.StoreMSELEMsearches = StoreMSELEMsearches

                'stationary wall input variables---------------------------
                DS2.STAT_Use = STAT_Use
                DS2.STAT_nITER = STAT_nITER
                DS2.STAT_Confidence = STAT_Confidence
                DS2.STAT_AutoSTRconfidence = STAT_AutoSTRconfidence

                DS2.UseRightWall = UseRightWall


                'copy walls -----------------------------------------------------------------------------------------------------
                nodd = GetNumberOfWalls()
                Call DS2.SetNumberOfWalls(nodd)

                numStages = Me.GetNumberOfStages()
                Call DS2.RedimPreserveStaging(numStages)
                DS2.MyPlotDate = Me.MyPlotDate
                DS2.UseActiveFactorBelowExcavation = Me.UseActiveFactorBelowExcavation
                DS2.ConsequenceIndex = Me.ConsequenceIndex

                'copy additional service terms
                DS2.SPTC_LaggingCheckDepthIncrease = Me.SPTC_LaggingCheckDepthIncrease
                DS2.SPTC_LaggingMode = Me.SPTC_LaggingMode
                DS2.SPTC_FS_MODE = Me.SPTC_FS_MODE
                DS2.SPTC_FS_STANDARD = Me.SPTC_FS_STANDARD
                DS2.SPTC_FS_EXTREME = Me.SPTC_FS_EXTREME

                DS2.PileAbutmentPileMODE = Me.PileAbutmentPileMODE

                ' If the clone fails, for example when the source has no TagManager, DS2 keeps
                ' whatever TagManager it already had.
                Try
                    DS2.TagManager = Me.TagManager.Clone()
                Catch ex As Exception

                End Try

                ' Each wall is copied into the matching wall of DS2. OptCopyTags and LpassA decide
                ' how tags and the friction link are handled.
                For s = 0 To nodd
                    Staging(s).MyWall.Copy(DS2.Staging(s).MyWall, True, True, OptCopyTags, True, LpassA)
                Next s

                ' The RT wall is copied first, and its path is then rebuilt from DS2's own wall
                ' and project info so that it refers to the target. An exception on one wall skips
                ' the remaining walls in this block.
                Try

                    nodd = GetNumberOfWalls()
                    For s = 0 To nodd
                        Dim RT As New RT_WALL
                        Copy_RT_Wall(Staging(s).RT_Wal, DS2.Staging(s).RT_Wal)
                        Call Set_RT_WallPath(DS2.Staging(s).RT_Wal, DS2.Staging(s).MyWall, DS2.ProjectInfo, P3)


                    Next s
                Catch ex As Exception


                End Try

                Try
                    ' Wall elements are copied by a separate routine. A failure here leaves DS2's
                    ' wall elements as that routine left them, and the walers below are still
                    ' attempted.
                    Call CopyWallElements(WallElements, DS2.WallElements)
                Catch ex As Exception

                End Try


                Try
                    Call CopyWaleBeams(WaleBeams, DS2.WaleBeams, False)
                Catch ex As Exception

                End Try


                'copy LAYER LINES--------------------------------------
                Try
                    DS2.UseCustomLineMode = UseCustomLineMode

                    ' Each SurfaceLine is added before Copy fills it, so DS2.LayerLines(s) exists
                    ' and matches source index s.
                    DS2.LayerLines.Clear()

                    If LayerLines.Count > 0 Then


                        For s = 0 To LayerLines.Count - 1
                            DS2.LayerLines.Add(New SurfaceLine)
                            LayerLines(s).Copy(LayerLines(s), DS2.LayerLines(s))
                        Next s


                    End If

                Catch ex As Exception

                End Try

                ' numStages is the source's last stage index. It bounds the stage loops below.
                numStages = GetNumberOfStages()
                ' When soil code options are not copied, DS2's existing SoilCode_Index,
                ' SoilCode_Case and SoilCode_Use are saved from its wall 0. They are written back
                ' into every wall before the per-stage copy, which receives CopySoilCodeOptionsB.
                If CopySoilCodeOptionsB = False Then
                    Try
                        nstages1 = DS2.GetNumberOfStages()
                    Catch ex As Exception
                        ' A value of -1 means nothing is saved or restored, and the arrays are
                        ' sized from the source alone.
                        nstages1 = -1
                    End Try

                    ' The arrays are sized for the larger of the two stage ranges, so indexing up
                    ' to either upper bound stays in range.
                    nstagesMax = Math.Max(nstages1, numStages)

                    ReDim oldsoilcode(nstagesMax), oldsoilcase(nstagesMax), oldsoiluse(nstagesMax)

                    'store old soil code in DS2...
                    If nstages1 >= 0 Then
                        ' Only wall 0 of DS2 is read. Every wall then receives these same values.
                        For s = 0 To nstages1
                            oldsoilcode(s) = DS2.Staging(0).S(s).SoilCode_Index
                            oldsoilcase(s) = DS2.Staging(0).S(s).SoilCode_Case
                            oldsoiluse(s) = DS2.Staging(0).S(s).SoilCode_Use
                        Next s

                    End If
                    nodd = GetNumberOfWalls()
                    For j = 0 To nodd

                        'save new soil data..
                        If nstages1 >= 0 Then
                            ' The restore range is limited to stages present in both sections.
                            ' Example: if DS2 had stages 0..5 and the source has 0..3, stages 0..3
                            ' get their old codes. If the source has 0..7, stages 0..5 get their
                            ' old codes and stages 6..7 reuse the codes of stage 5. Math.Min gives
                            ' the same result on later walls.
                            nstages1 = Math.Min(nstages1, numStages)
                            For s = 0 To nstages1
                                If DS2.Staging(j).S(s) Is Nothing Then DS2.Staging(j).S(s) = New Stage

                                DS2.Staging(j).S(s).SoilCode_Index = oldsoilcode(s)
                                DS2.Staging(j).S(s).SoilCode_Case = oldsoilcase(s)
                                DS2.Staging(j).S(s).SoilCode_Use = oldsoiluse(s)

                            Next s

                            If numStages > nstages1 Then
                                ' New stages beyond DS2's old range inherit the last saved stage's
                                ' soil code settings.
                                For s = nstages1 + 1 To nstagesMax
                                    If DS2.Staging(j).S(s) Is Nothing Then DS2.Staging(j).S(s) = New Stage

                                    DS2.Staging(j).S(s).SoilCode_Index = oldsoilcode(nstages1)
                                    DS2.Staging(j).S(s).SoilCode_Case = oldsoilcase(nstages1)
                                    DS2.Staging(j).S(s).SoilCode_Use = oldsoiluse(nstages1)
                                Next s
                            End If
                        End If

                    Next j
                End If
                ' For every wall and source stage, the DS2 stage is created if missing and then
                ' receives names, active flags, surfaces, methods and water. Stage names always
                ' come from the source's wall 0. A failed name lookup is ignored.
                nodd = GetNumberOfWalls()
                For j = 0 To nodd
                    'do not copy below grade method for any stage..


                    For s = 0 To numStages

                        If DS2.Staging(j).S(s) Is Nothing Then DS2.Staging(j).S(s) = New Stage

                        Try
                            DS2.Staging(j).S(s).Name = Staging(0).S(s).Name
                        Catch aa As Exception

                        End Try

                        DS2.Staging(j).S(s).BaseWallIsActive = Staging(j).S(s).BaseWallIsActive
                        DS2.Staging(j).S(s).AnyWallIsActive = Staging(j).S(s).AnyWallIsActive
                        ' The surface copy receives False and the analysis-type option. The method
                        ' copy receives the soil code option and LpassA.
                        Staging(j).S(s).CopyStage_Surfaces(DS2.Staging(j).S(s), False, OptDoNotCopyAnalysisType)
                        Staging(j).S(s).Copy_Methods(DS2.Staging(j).S(s), CopySoilCodeOptionsB, True, True, OptDoNotCopyAnalysisType, LpassA)

                        Staging(j).S(s).CopyStage_WaterData(Staging(j).S(s).Water, DS2.Staging(j).S(s).Water)

                    Next s
                    ' Wall-level water is copied after all of that wall's stage water.
                    CopyWater(Staging(j).Water, DS2.Staging(j).Water, True, False)

                Next j

                ' For stages 1..numStages of every wall, the multiple-code list is replaced by
                ' clones of DS2's wall 0, stage 0 list, which was filled by the stage copy above.
                ' Stage 0 of walls other than wall 0 is left as copied. Nothing happens when the
                ' source has only stage 0.
                Try
                    If numStages > 0 Then
                        iw = GetNumberOfWalls()
                        For j = 0 To iw
                            s = 0
                            js = numStages
                            'do not copy below grade method for any stage..
                            For s = 1 To js
                                DS2.Staging(j).S(s).MultCode.Clear()
                                DS2.Staging(j).S(s).UseMultipleCodes = DS2.Staging(0).S(0).UseMultipleCodes
                                For i = 0 To DS2.Staging(0).S(0).MultCode.Count - 1
                                    DS2.Staging(j).S(s).MultCode.Add(DS2.Staging(0).S(0).MultCode.Item(i).Clone)
                                Next i
                            Next s

                        Next j

                    End If
                Catch ex As Exception

                End Try

                'design surface plot variables---------------------------
                Try
                    ' ReDim gives DS2 the same upper bound as the source. Each entry ends up as
                    ' the source entry, assigned after the default pen.
                    nodd = Me.SurfaceSettings.GetUpperBound(0)
                    ReDim DS2.SurfaceSettings(nodd)
                    For s = 0 To nodd

                        If DS2.SurfaceSettings(s).MyPen Is Nothing Then
                            DS2.SurfaceSettings(s).MyPen = New Pen(Color.Black)
                        End If
                        DS2.SurfaceSettings(s) = Me.SurfaceSettings(s)
                    Next s
                Catch ex As Exception

                End Try

                'copy Borehole layer line setting variable----------
                Try
                    ' The layer line settings follow the same pattern: they are sized to the
                    ' source's upper bound and then set element by element from the source.
                    nodd = Me.LayerLineSettings.GetUpperBound(0)
                    ReDim DS2.LayerLineSettings(nodd)

                    For s = 0 To nodd
                        DS2.LayerLineSettings(s).MyPen = New Pen(Color.LightGray)
                        DS2.LayerLineSettings(s) = Me.LayerLineSettings(s)
                    Next s
                Catch ex As Exception

                End Try

                'copy water line setting variable----------
                Try
                    nodd = Me.WaterSettings.GetUpperBound(0)
                    ReDim DS2.WaterSettings(nodd)

                    For s = 0 To nodd
                        DS2.WaterSettings(s).MyPen = New Pen(Color.Blue)
                        DS2.WaterSettings(s) = Me.WaterSettings(s)
                    Next s
                Catch ex As Exception

                End Try

                'COPY SUPPORTS'------------------------------------------------------------------


                Try
                    ' The supports are rebuilt from an empty list. Each new Support is added
                    ' before CopySupport fills it, and OptCopyTags is passed through.
                    DS2.Supports.Clear()
                    If Supports.Count > 0 Then

                        nodd = Supports.Count - 1

                        numStages = Supports(0).IsActive.GetUpperBound(0)

                        For i = 0 To nodd
                            DS2.Supports.Add(New Support)
                            Call CopySupport(Supports(i), DS2.Supports(i), False, True, OptCopyTags)
                        Next i

                    End If
                Catch ex As Exception

                End Try

                Try
                    'copy heel blocks.......................................................
                    DS2.HeelBlocks.Clear()
                    If HeelBlocks.Count > 0 Then
                        nodd = HeelBlocks.Count - 1
                        For i = 0 To nodd
                            DS2.HeelBlocks.Add(New HeelBlock)
                            HeelBlocks(i).CopyTo(DS2.HeelBlocks(i))
                        Next i
                    End If
                Catch ex As Exception
                    ' On failure, the heel block list is emptied rather than left partly copied.
                    DS2.HeelBlocks.Clear()
                End Try

                'copy soil nails ........................................................
                Try
                    ' Soil nails are rebuilt one by one. A failure leaves the entries copied so
                    ' far.
                    DS2.SoilNails.Clear()
                    If SoilNails.Count > 0 Then
                        nodd = SoilNails.Count - 1
                        For i = 0 To nodd
                            DS2.SoilNails.Add(New SoilNail)
                            SoilNails(i).Copy(DS2.SoilNails(i))
                        Next i
                    End If
                Catch ex As Exception

                End Try


                'copy Soil Reinforcements ........................................................
                Try
                    DS2.SoilReinforcements.Clear()
                    If SoilReinforcements.Count > 0 Then
                        nodd = SoilReinforcements.Count - 1
                        For i = 0 To nodd
                            ' Each reinforcement is created with the constructor values shown and
                            ' then overwritten by Copy from the matching source entry.
                            DS2.SoilReinforcements.Add(New SoilReinforcement(0, 0, 0, 0, 0, 0, 0, 0, 1))
                            SoilReinforcements(i).Copy(SoilReinforcements(i), DS2.SoilReinforcements(i))
                        Next i
                    End If
                Catch ex As Exception

                End Try
                ' copy support elements........................................................................

                Try
                    Dim se As SupportElement
                    DS2.SupportElements.Clear()

                    ' Each support element is copied into a new object, so DS2 does not share
                    ' elements with the source.
                    For Each item In SupportElements
                        se = New SupportElement()
                        item.CopyTo(se, True)
                        DS2.SupportElements.Add(se)
                    Next
                Catch ex As Exception


                End Try


                'COPY THE Tunnel properties..............................................................................

                Try
                    DS2.TunnelInstances.Clear()

                    For Each item In TunnelInstances
                        ' Tunnel instances are cloned with True, one for each source instance.
                        DS2.TunnelInstances.Add(item.Clone(True))
                    Next


                Catch ex As Exception

                End Try


                Try


                    Dim NLF As New SoilNailFacing(0)
                    ' NLF only serves to call Copy, which transfers the whole facing collection
                    ' into DS2.
                    NLF.Copy(SoilNailFacings, DS2.SoilNailFacings)
                Catch ex As Exception

                End Try
                'copy surcharges.................................................................................
                Try
                    DS2.Surcharges.Clear()

                    If Surcharges.Count > 0 Then
                        nodd = Surcharges.Count - 1
                        For i = 0 To nodd
                            DS2.Surcharges.Add(New Surcharge)
                            Surcharges(i).Copy(DS2.Surcharges(i))
                        Next i
                    End If
                Catch ex As Exception
                    Try
                        ' The nested Try keeps a failure while clearing from reaching the outer
                        ' handler.
                        DS2.Surcharges.Clear()
                    Catch aa As Exception

                    End Try
                End Try


                'copy line loads...................................................
                Try

                    DS2.LineLoads.Clear()
                    If LineLoads.Count > 0 Then
                        nodd = LineLoads.Count - 1
                        For i = 0 To nodd
                            DS2.LineLoads.Add(New LineLoad)
                            ' Line loads are copied with False into fresh LineLoad objects at
                            ' matching indices.
                            LineLoads(i).Copy(DS2.LineLoads(i), False)
                        Next i
                    End If
                Catch ex As Exception

                End Try
                'copy RED lines...................................................
                Try
                    nodd = 0

                    Call DEEP_RED.Copy(DS2.DEEP_RED)
                Catch ex As Exception

                End Try

                'copy building loads...................................................

                Try
                    ' BuildingUsed is a two-dimensional array and is copied element by element. If
                    ' the source array is Nothing, GetUpperBound throws and DS2.BuildingUsed is
                    ' set to Nothing as well.
                    je = BuildingUsed.GetUpperBound(0)
                    nodd = BuildingUsed.GetUpperBound(1)
                    ReDim DS2.BuildingUsed(je, nodd)

                    For j = 0 To je
                        For i = 0 To nodd
                            DS2.BuildingUsed(j, i) = BuildingUsed(j, i)
                        Next i
                    Next j
                Catch ex As Exception

                    Try
                        DS2.BuildingUsed = Nothing
                    Catch aa As Exception


                    End Try


                End Try
                'copy footings...................................................
                Try
                    ' The footing array is copied the same way, and it also becomes Nothing on DS2
                    ' when the source is Nothing or the copy fails.
                    je = FootingUsed.GetUpperBound(0)
                    nodd = FootingUsed.GetUpperBound(1)
                    ReDim DS2.FootingUsed(je, nodd)
                    For j = 0 To je
                        For i = 0 To nodd
                            DS2.FootingUsed(j, i) = FootingUsed(j, i)
                        Next i
                    Next j
                Catch ex As Exception

                    Try
                        DS2.FootingUsed = Nothing
                    Catch aa As Exception

                    End Try

                End Try

                Try
                    DS2.MomentLoads.Clear()
                    ' MomentLoad.Copy fills the list that was just cleared from the source list.
                    MomentLoad.Copy(Me.MomentLoads, DS2.MomentLoads)
                Catch ex As Exception

                End Try

                'copy slope SR searchs......................................................................
                Try
                    ' ReDim Preserve keeps DS2's existing searches up to index je and drops any
                    ' beyond it. Each kept slot is then overwritten by CopySlopeSearch, using the
                    ' slope code case option.
                    je = SlopeSR.GetUpperBound(0)
                    ReDim Preserve DS2.SlopeSR(je)
                    For js = 0 To je
                        CopySlopeSearch(SlopeSR(js), DS2.SlopeSR(js), OptionCopySlopeCodeCase)
                    Next js
                Catch ex As Exception

                End Try

                'copy slope stage assumptions
                Try
                    ' The stage assumptions are replaced by a cloned list. The slope code case
                    ' option is passed to the cloning.
                    DS2.SlopeStageAssumptions = SlopeStabilityStageAssumptions.CloneList(Me.SlopeStageAssumptions, OptionCopySlopeCodeCase)
                Catch ex As Exception

                End Try

                'copy soil changes(in stage menu).................................................
                Try
                    DS2.Soil_Changes.Clear()
                    If Soil_Changes.Count > 0 Then
                        je = Soil_Changes.Count - 1

                        For i = 0 To je
                            DS2.Soil_Changes.Add(New SOIL_CHANGE)
                            Soil_Changes(i).Copy(DS2.Soil_Changes(i))

                        Next i

                    End If
                Catch ex As Exception

                    ' On failure, the soil changes are emptied so that no partial list remains.
                    DS2.Soil_Changes.Clear()

                End Try

                Try
                    DS2.MAT_Changes.Clear()
                    If MAT_Changes.Count > 0 Then
                        je = MAT_Changes.Count - 1


                        For i = 0 To je

                            ' Each material change is rebuilt from the same five values of the
                            ' source change: ID, stage, type, index and the new value.
                            DS2.MAT_Changes.Add(New MOD_Materials.MaterialChange(MAT_Changes(i).ID, MAT_Changes(i).ActStage, MAT_Changes(i).MatType, MAT_Changes(i).MatIndex, MAT_Changes(i).Enew))

                        Next i


                    End If
                Catch ex As Exception

                    DS2.MAT_Changes.Clear()

                End Try

                'copy prescribed conditions.................................................
                Try
                    DS2.PrescribedLoads.Clear()
                    If PrescribedLoads.Count > 0 Then
                        nodd = PrescribedLoads.Count - 1
                        For i = 0 To nodd
                            DS2.PrescribedLoads.Add(New PrescribedLoad)
                            PrescribedLoads(i).Copy_Prescribed(DS2.PrescribedLoads(i))
                        Next i

                    End If
                Catch ex As Exception

                End Try

                'copy trains .............................................................................................................
                Try
                    DS2.Trains.Clear()
                    For i = 0 To Trains.Count - 1
                        Dim tl As New TrainTrackLoad
                        Trains(i).CopyTo(tl)

                        DS2.Trains.Add(tl)
                        ' The embankment base points are set after the train is added, and they
                        ' are computed against DS2 and P3, not the source. Index i matches because
                        ' the list was cleared first.
                        DS2.Trains(i).SetEmbankmentBasePTSallStages(DS2, P3)
                    Next
                Catch ex As Exception

                End Try

                Try
                    DS2.SoilZones.Clear()
                    For Each item In SoilZones
                        ' Soil zones are cloned item by item, so DS2 gets its own copies.
                        DS2.SoilZones.Add(item.Clone)
                    Next

                Catch ex As Exception

                End Try


                Try
                    DS2.MeshRefinements.Clear()
                    For Each item In MeshRefinements
                        DS2.MeshRefinements.Add(item.Clone)
                    Next

                Catch ex As Exception

                End Try


                ' Nstages is refreshed on the source itself before DS2 takes the same value.
                Nstages = GetNumberOfStages() 'ALWAYS KEEP NUMER OF DESIGN SECTION DS STAGES AS (ONLY) THE FIRST WALL STAGE GetNumberOfStages() in a single wall scenario('no multiple soil layering)
                DS2.Nstages = Nstages
                DS2.EQ_SeismicModeTwoWalls = EQ_SeismicModeTwoWalls


                DS2.UpdateSuAtEveryStage = UpdateSuAtEveryStage


                Try
                    ' Model options are copied into DS2's existing ModelOptOptions. A failure, for
                    ' example when that object is missing, is ignored.
                    ModelOptOptions.Copy(DS2.ModelOptOptions)
                Catch ex As Exception

                End Try

                'copy SU PROFILE TAGS
                Try
                    ' A new string list is built, so later edits to either list do not affect the
                    ' other.
                    DS2.SuProfileTags = New List(Of String)
                    For Each item In SuProfileTags
                        DS2.SuProfileTags.Add(item)
                    Next
                Catch ex As Exception

                End Try

                'copy
                Try
                    ' Stone columns are replaced by a cloned list instead of sharing the source
                    ' list.
                    DS2.StoneColumns = StoneColumn.CloneList(StoneColumns)
                Catch ex As Exception

                End Try

                'copy
                Try
                    DS2.EquationInclude = EquationInclude.Clone
                Catch ex As Exception

                End Try


                Try
                    DS2.HydCalcSettings = HydCalcSettings.Clone
                Catch ex As Exception

                End Try

                'copy
                DS2.HydFractureLines = MOD_SubwayAlignment.SubwayAlignment.CloneList(HydFractureLines, True)

            Catch ex As Exception
                ' The error text is shown to the user, and every remaining step inside the outer
                ' Try is skipped.
                MsgBox(ex.ToString, , MyProgName & ": ERROR COPYING DESIGN SECTION")
            End Try
            ' This runs after the outer Try, so DS2 receives this flag even when an earlier step
            ' failed.
            DS2.IgnoreSupportElementChecks = Me.IgnoreSupportElementChecks
        End Sub

    End Class

End Module
