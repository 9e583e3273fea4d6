' Adds helpers to the design-section class that tidy section geometry, place walls on the plan,
' pick analysis options and export results. Rounding, surface rechecks and trimming of the
' right-hand ground surface edit the Staging arrays in place. Staging(0) holds the left wall's
' stages, and Staging(1) holds the right wall's stages, used when UseRightWall is set or a second
' wall exists. Plan placement moves each wall's X offset from the first wall along the direction
' given by AngleFromY. The stored GlobalXY node pairs and the plan drawing both use this
' placement, and the drawing also records a widened hit-test path. The results export reads a
' summary table built elsewhere and writes one JSON object per stage column.
Partial Module MOD_DesignSection
    Partial Public Class DesignSection
        Public Const SurchargeMethod_Wedge_Difference As Integer = 11

        Public Sub Copy_DrivingSideStatus(ByRef DS2 As DesignSection)
            ' Copies the DR_Side of every stage into DS2, for the left wall and, only when
            ' UseRightWall is set, for the right wall too. Any exception, such as DS2 having fewer
            ' stages, is swallowed, and the stages already copied keep their new values.
            Try
                For i As Integer = 0 To GetNumberOfStages() Step 1
                    DS2.Staging(0).S(i).DR_Side = Staging(0).S(i).DR_Side
                Next
                If UseRightWall = True Then
                    For i As Integer = 0 To GetNumberOfStages() Step 1
                        DS2.Staging(1).S(i).DR_Side = Staging(1).S(i).DR_Side
                    Next
                End If
            Catch ex As Exception

            End Try
        End Sub

        Public Sub RoundDesignSectionElevations(ByRef iR As Integer, ByRef P3 As Project3D_Deep)
            ' Any statement that fails is skipped and the next one runs, so a bad index in one
            ' group does not stop the rounding of the others. iR is the number of decimal places.
            On Error Resume Next
            Dim step2 As Integer
            For i As Integer = 0 To GetNumberOfWalls() Step 1
                Staging(i).MyWall.Top = System.Math.Round(Staging(i).MyWall.Top, iR)
                Staging(i).MyWall.L = System.Math.Round(Staging(i).MyWall.L, iR)
            Next
            If WallElements.Count <> 0 Then
                For i As Integer = 0 To WallElements.Count - 1 Step 1
                    WallElements(i).Top = System.Math.Round(WallElements(i).Top, iR)
                    WallElements(i).Bottom = System.Math.Round(WallElements(i).Bottom, iR)
                Next
            End If

            '--stages
            For i As Integer = 0 To GetNumberOfStages() Step 1
                ' Only the junction points are rounded: the last point of the left surface and the
                ' first point of the right surface. Interior surface points keep full precision.
                step2 = Staging(0).S(i).SurfaceL.GetUpperBound(0)
                Staging(0).S(i).SurfaceL(step2).Y = System.Math.Round(Staging(0).S(i).SurfaceL(step2).Y, iR) 'make level
                Staging(0).S(i).SurfaceR(0).Y = System.Math.Round(Staging(0).S(i).SurfaceR(0).Y, iR) 'make level
            Next

            '--
            If UseRightWall = True Then '--stages

                For i As Integer = 0 To GetNumberOfStages() Step 1
                    step2 = Staging(1).S(i).SurfaceL.GetUpperBound(0)
                    Staging(1).S(i).SurfaceL(step2).Y = System.Math.Round(Staging(1).S(i).SurfaceL(step2).Y, iR) 'make level
                    Staging(1).S(i).SurfaceR(0).Y = System.Math.Round(Staging(1).S(i).SurfaceR(0).Y, iR) 'make level
                Next

            End If

            '--supports
            If Supports.Count <> 0 Then
                For i As Integer = 0 To Supports.Count - 1 Step 1
                    Supports(i).Z = System.Math.Round(Supports(i).Z, iR)
                    If Supports(i).Type = SupportType.Slab Then 'slab
                        ' The slab index is clamped to the last entry of P3.Slabs so that a
                        ' support never indexes past the slab list. Its S is then raised to at
                        ' least the slab's Bf times ConvDX, rounded to 3 decimals. For example,
                        ' with Bf 0.6 and ConvDX 1, an S of 0.4 becomes 0.6, and an S of 0.8 stays
                        ' as it is.
                        Supports(i).Index = System.Math.Min(Supports(i).Index, P3.Slabs.GetUpperBound(0))
                        Supports(i).S = System.Math.Max(Supports(i).S, System.Math.Round(P3.Slabs(Supports(i).Index).Bf * ProjectInfo.ConvDX, 3))
                    End If
                Next
            End If
        End Sub

        Public Sub RecheckSurfacesAndItems(ByRef P3 As Project3D_Deep)
            ' Runs the stage-level recheck once for the whole section, then the item recheck once
            ' per wall index.
            Recheck_Stages(ProjectInfo, Me, P3)
            For i As Integer = 0 To GetNumberOfWalls() Step 1
                Recheck_StagesAndItems(Me, i, P3)
            Next
        End Sub
        '--define sections from elements
        '--same as number of walls, BUT WallProperty allows for multiple sections under EACH wall
        '--OLD TIMES ARE FOR LOGIC WHERE MULTIPLE WALLS USED EACH WITH OWN SECTIONS
        Public Function ListOfWallSections() As List(Of Integer)
            ' Collects the distinct section indices in order of first appearance, first from each
            ' wall's MyWallIndex and then from every WallProperty entry of the wall elements. For
            ' example, walls with indices 0,0 and elements {1,0},{2} give [0,1,2].
            Dim rv As New List(Of Integer)
            For i As Integer = 0 To GetNumberOfWalls() Step 1
                If rv.Contains(Staging(i).MyWall.MyWallIndex) = False Then rv.Add(Staging(i).MyWall.MyWallIndex)
            Next
            For Each myW As WallElement In WallElements
                If myW.WallProperty IsNot Nothing Then
                    For Each I As Integer In myW.WallProperty
                        If rv.Contains(I) = False Then rv.Add(I)
                    Next
                End If
            Next
            Return rv
        End Function
        Public Sub RecheckSurfaceCoordinatesForTwoWalls(ByRef MyI As MODprojectInfo.ProjectInformation)
            ' Runs only with a second wall. It exits unless the project's right boundary lies
            ' beyond the right wall's far face at X plus W.
            If GetNumberOfWalls() = 0 Then Exit Sub
            If MyI.Right <= Staging(1).MyWall.X + Staging(1).MyWall.W() Then Exit Sub

            Dim w2 As Integer
            For i As Integer = 0 To GetNumberOfStages() Step 1
                ' Moves the last point of the right wall's right-hand surface out to the project
                ' boundary, stage by stage.
                w2 = Staging(1).S(i).SurfaceR.GetUpperBound(0)
                Staging(1).S(i).SurfaceR(w2).X = MyI.Right
            Next
            Try
' After a point is erased the surface array shrinks, so the scan restarts from the first stage. It
' repeats until no interior point (index 1 to last-1) lies at or beyond the last point's X. Index
' 0 is never erased, and any exception ends the trimming silently.
L1:
                For i As Integer = 0 To GetNumberOfStages() Step 1
                    w2 = Staging(1).S(i).SurfaceR.GetUpperBound(0)
                    If w2 > 1 Then
                        For j As Integer = 1 To w2 - 1 Step 1
                            If Staging(1).S(i).SurfaceR(j).X >= Staging(1).S(i).SurfaceR(w2).X Then
                                Erase_SurfacePoint(Staging(1).S(i), j, False)
                                GoTo L1
                            End If
                        Next
                    End If
                Next
            Catch ex As Exception

            End Try
        End Sub
        Public Sub ResetGlobalXY()
            ' Resets the plot extents to the project boundary, with Top and Bottom giving the
            ' vertical range.
            GlobalXY.Xmax = ProjectInfo.Right
            GlobalXY.Xmin = ProjectInfo.Left
            GlobalXY.Ymax = ProjectInfo.Top
            GlobalXY.Ymin = ProjectInfo.Bottom
        End Sub
        Public Function GeneneralAnalysisTypeIndex() As Integer
            ' Returns 0 for conventional, 1 for springs and 2 for FEM. The FEM flag is tested
            ' last, so it wins when both flags are set. The Double is converted to Integer on
            ' return.
            Dim rv As Double = 0
            If UseSprings = True Then rv = 1
            If UseFEM_DeepEX = True Then rv = 2

            Return rv
        End Function
        Public Sub ApplyGeneralHigherOrderAnalysis(ByRef MyMethod As Integer)
            ' Only switches the matching flag on and clears none, so flags set earlier stay on.
            ' Codes not listed leave everything unchanged.
            Select Case MyMethod
                Case MethodOfAnalysis.CONVENTIONAL
                    UseConventional = True
                Case MethodOfAnalysis.BEAMoONsPRINGS
                    UseSprings = True
                Case MethodOfAnalysis.FEM_DEEPEXCAVATION
                    UseFEM_DeepEX = True
            End Select

        End Sub
        Public Sub ApplyWallFrictionBasedOnAnalysisAndWAll(ByRef MyMethod As Integer, ByRef P3 As Project3D_Deep)
            Dim MyWall As Wall
            Dim tempD, tempW As Double
            For i As Integer = 0 To GetNumberOfWalls() Step 1
                MyWall = GetWallSection(i, P3)
                ' The wall section from GetWallSection is read only for its beam depth and width.
                ' The results are written to Staging(i).MyWall.
                tempD = MyWall.Beam.D
                tempW = MyWall.W * ProjectInfo.ConvLD
                Dim F As Double = WallTypeClasses(MyWall.WallTypeClassIndex).ReturnInterfaceR(tempW, tempD, ProjectInfo.RoundDX)
                ' The interface ratio becomes a whole percentage; for example, 0.66 becomes 66.
                F *= 100
                F = System.Math.Round(F)

                Select Case MyMethod
                    Case MethodOfAnalysis.BEAMoONsPRINGS
                        ' For beam-on-springs the passive value is capped at 50, and the active
                        ' value is half of that, rounded. For example, F 66 gives DFRP 50 and
                        ' DFR_AP 25, and F 30 gives 30 and 15.
                        F = System.Math.Min(50, F)
                        Staging(i).MyWall.DFrictionType = FrictionType.INPUT_USER
                        Staging(i).MyWall.OptUseDifferentActiveDelta = True
                        Staging(i).MyWall.DFRP = F
                        Staging(i).MyWall.DFR_AP = System.Math.Round(0.5 * F)

                    Case MethodOfAnalysis.FEM_DEEPEXCAVATION
                        ' FEM keeps the uncapped value and turns off the separate active delta.
                        ' Any other method computes F but stores nothing.
                        Staging(i).MyWall.DFrictionType = FrictionType.INPUT_USER
                        Staging(i).MyWall.OptUseDifferentActiveDelta = False
                        Staging(i).MyWall.DFRP = F
                End Select

            Next
        End Sub
        Public Function SecondWallCanOptEmbed() As Boolean
            ' Scans from the last stage down to stage 1, leaving out stage 0. It returns True at
            ' the first stage where the left wall's DR_Side is -1 and the right wall's is 1.
            For i As Integer = GetNumberOfStages() To 1 Step -1
                If Staging(0).S(i).DR_Side = -1 And Staging(1).S(i).DR_Side = 1 Then Return True
            Next
            Return False
        End Function
        Public Shared Function NumberOfParentDSusingSameRTwall(ByRef DS() As DesignSection, ByRef iDS1 As Integer, ByRef RTIndx As Integer) As Integer
            ' Counts walls, not sections, that use RT wall RTIndx. The parent of iDS1 and any
            ' linked sections are left out, so a section with two such walls adds 2.
            Dim rv As Integer = 0, iDS0 As Integer = GetMyDSparent(DS, iDS1)
            For i As Integer = 0 To DS.GetUpperBound(0) Step 1
                If i <> iDS0 AndAlso DS(i).LinkToDesignSection = False Then
                    For j As Integer = 0 To DS(i).GetNumberOfWalls() Step 1
                        If DS(i).MyWall(j).UseRT_Wall = True AndAlso DS(i).MyWall(j).MyRT_WallIndex = RTIndx Then
                            rv += 1
                        End If
                    Next
                End If
            Next
            Return rv
        End Function
        Public Function GetGlobalWallCoordinates(ByRef Windex As Integer, ByRef P3 As Project3D_Deep) As List(Of NODE)
            ' Returns two nodes at the wall top elevation: the wall's start and the start plus the
            ' section width.
            Dim rv As New List(Of NODE)
            Dim W As Double = GetWallSection(Windex, P3).GetSectionWidth
            If AngleFromY = 0 Then '-- no angle
                rv.Add(New NODE() With {.X = Staging(Windex).MyWall.X, .Y = Staging(Windex).MyWall.Y, .Z = Staging(Windex).MyWall.Top})
                rv.Add(New NODE() With {.X = Staging(Windex).MyWall.X + W, .Y = Staging(Windex).MyWall.Y, .Z = Staging(Windex).MyWall.Top})
            Else 'with angle
                Dim myX, myY, myAngRad As Double
                myAngRad = RAD(AngleFromY)
                ' Moves along the section direction from wall 0 by this wall's X offset d. With
                ' cos 0.6, sin 0.8 and d 10, the start lies 6 and 8 from wall 0. A width of 5 then
                ' adds 3 and 4 for the end node. Both nodes share wall 0's Y base, while the
                ' zero-angle branch uses each wall's own Y.
                myX = Staging(0).MyWall.X + (Staging(Windex).MyWall.X - Staging(0).MyWall.X) * Math.Cos(myAngRad)
                myY = Staging(0).MyWall.Y + (Staging(Windex).MyWall.X - Staging(0).MyWall.X) * Math.Sin(myAngRad)
                rv.Add(New NODE() With {.X = myX, .Y = myY, .Z = Staging(Windex).MyWall.Top})
                myX += W * Math.Cos(myAngRad)
                myY += W * Math.Sin(myAngRad)
                rv.Add(New NODE() With {.X = myX, .Y = myY, .Z = Staging(Windex).MyWall.Top})
            End If
            Return rv
        End Function
        Public Sub SetGlobalXYcoordinatesForAllWalls(ByRef P3 As Project3D_Deep)
            For i As Integer = 0 To GetNumberOfWalls() Step 1
                ' Stores the node pair on each staged wall. It must be run again after a change to
                ' a wall's X, its width or the angle for GlobalXY to stay current.
                Staging(i).MyWall.GlobalXY = GetGlobalWallCoordinates(i, P3)
            Next
        End Sub
        Public Sub DrawSectionOnPlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyPen As Pen, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DSindex As Integer)
            Dim WW(1) As Double, ZZ(1) As Double
            Dim AngleRad As Double = RAD(AngleFromY)
            ' The section line runs from the project's Left to Right boundary, measured along the
            ' angled axis through wall 0's plan position.
            WW(0) = Staging(0).MyWall.X + (ProjectInfo.Left - Staging(0).MyWall.X) * Math.Cos(AngleRad)
            ZZ(0) = Staging(0).MyWall.Y + (ProjectInfo.Left - Staging(0).MyWall.X) * Math.Sin(AngleRad)
            WW(1) = Staging(0).MyWall.X + (ProjectInfo.Right - Staging(0).MyWall.X) * Math.Cos(AngleRad)
            ZZ(1) = Staging(0).MyWall.Y + (ProjectInfo.Right - Staging(0).MyWall.X) * Math.Sin(AngleRad)

            'draw width
            Dim PP(1) As Point
            For i As Integer = 0 To 1 Step 1
                ' Converts from model to screen units. Y is measured down from MyG.Ymax because
                ' screen Y grows downward.
                PP(i).X = Xo + (WW(i) - MyG.Xmin) * MyG.ScaleX
                PP(i).Y = Yo + (MyG.Ymax - ZZ(i)) * MyG.ScaleY
            Next
            g.DrawLine(MyPen, PP(0), PP(1))
            ' W is a marker size in model units: 5 for unit system 1 or lower, and 1.5 for larger
            ' unit systems, which SetDefaultGraphSettingsEtc labels in metres.
            Dim W As Double = 5
            If ProjectInfo.UnitSystem > 1 Then W = 1.5

            ' flX is the arrow length in pixels, 2W times ScaleX. Arrows are drawn only when it
            ' exceeds 3 pixels, and they point perpendicular to the section, labelled with
            ' DSindex.
            Dim flX As Double = W * 2 * MyG.ScaleX
            Dim dXY As Double = 0.4 * W * MyG.ScaleX
            If flX > 3 Then
                Draw_Arrow_From(g, dXY, PP(0).X, PP(0).Y, flX, AngleRad + 0.5 * Math.PI, DSindex, True, MyPen, MyFontLarge)
                Draw_Arrow_From(g, dXY, PP(1).X, PP(1).Y, flX, AngleRad + 0.5 * Math.PI, DSindex, True, MyPen, MyFontLarge)
            End If

            ' Builds a four-point outline: arrow tip, start, end, arrow tip. The Y offsets are
            ' negated for the flipped screen axis. The pen widens this path into MyPlanDetect.GRP
            ' for hit testing, even when the arrows are not drawn.
            Dim PD(3) As Point
            PD(0) = PP(0)
            PD(1) = PP(0)
            PD(2) = PP(1)
            PD(3) = PP(1)

            PD(0).X += flX * Math.Cos(AngleRad + 0.5 * Math.PI)
            PD(0).Y += -flX * Math.Sin(AngleRad + 0.5 * Math.PI)

            PD(3).X += flX * Math.Cos(AngleRad + 0.5 * Math.PI)
            PD(3).Y += -flX * Math.Sin(AngleRad + 0.5 * Math.PI)
            MyPlanDetect.GRP = New System.Drawing.Drawing2D.GraphicsPath
            MyPlanDetect.GRP.AddLines(PD)
            MyPlanDetect.GRP.Widen(MyPen)

            ' Draws a tick of total length 2W across the section line at each wall's position
            ' along the angled axis, using the same offset rule as GetGlobalWallCoordinates.
            For i As Integer = 0 To GetNumberOfWalls() Step 1
                'calculate W depending on Angle
                WW(0) = Staging(0).MyWall.X + (Staging(i).MyWall.X - Staging(0).MyWall.X) * Math.Cos(AngleRad)
                ZZ(0) = Staging(0).MyWall.Y + (Staging(i).MyWall.X - Staging(0).MyWall.X) * Math.Sin(AngleRad)

                WW(1) = WW(0) + W * Math.Cos(AngleRad + 0.5 * Math.PI)
                ZZ(1) = ZZ(0) + W * Math.Sin(AngleRad + 0.5 * Math.PI)

                WW(0) -= W * Math.Cos(AngleRad + 0.5 * Math.PI)
                ZZ(0) -= W * Math.Sin(AngleRad + 0.5 * Math.PI)

                For j As Integer = 0 To 1 Step 1
                    PP(j).X = Xo + (WW(j) - MyG.Xmin) * MyG.ScaleX
                    PP(j).Y = Yo + (MyG.Ymax - ZZ(j)) * MyG.ScaleY
                Next
                g.DrawLine(MyPen, PP(0), PP(1))
            Next
        End Sub
        Public Shared Sub DrawSectionsOnPlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyPen As Pen, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DS() As DesignSection)
            ' Linked sections are skipped, and each drawn section is labelled with its array
            ' index.
            For i As Integer = 0 To DS.GetUpperBound(0) Step 1
                If DS(i).LinkToDesignSection = False Then
                    DS(i).DrawSectionOnPlan(g, MyG, MyPen, Xo, Yo, i)
                End If
            Next
        End Sub
        Public Sub ApplyOnlyLEM()
            ' When the version is limited, this forces conventional analysis only and clears the
            ' springs and FEM flags.
            If VersionIsLimitedToLEMfixed = True Then
                UseConventional = True
                UseSprings = False
                UseFEM_DeepEX = False
            End If
        End Sub
        Public Shared Sub ResetFEdisplacements(ByRef DS() As DesignSection)
            For i As Integer = 0 To DS.GetUpperBound(0) Step 1
                ' Flags only the left wall's first stage of every section, including linked ones.
                DS(i).Staging(0).S(0).FE_resetdisps = True
            Next
        End Sub
        Public Sub SetDefaultGraphSettingsEtc(ByRef P3 As Project3D_Deep)
            SetDefaultGlobal(GlobalXY, MyInfo)
            ' Unit system 1 gets foot grids and titles, and values of 2 and above get metre grids
            ' and titles. Any other value keeps what SetDefaultGlobal set.
            Select Case MyInfo.UnitSystem
                Case 1
                    GlobalXY.MajorGridX = 10
                    GlobalXY.MinorGridX = 2.5
                    GlobalXY.MajorGridY = 10
                    GlobalXY.MinorGridY = 2.5
                    GlobalXY.Xtitle = "X (ft)"
                    GlobalXY.Ytitle = "Z (ft)"
                Case Is >= 2
                    GlobalXY.MajorGridX = 3
                    GlobalXY.MinorGridX = 1
                    GlobalXY.MajorGridY = 3
                    GlobalXY.MinorGridY = 1
                    GlobalXY.Xtitle = "X (m)"
                    GlobalXY.Ytitle = "Z (m)"
            End Select
            Try
                ' ProjectInfo is taken from MyInfo before Recheck_Stages runs. If any step fails,
                ' the extents keep their defaults.
                ProjectInfo = MyInfo
                Recheck_Stages(ProjectInfo, Me, P3)
                GlobalXY.Xmin = MyInfo.Left
                GlobalXY.Xmax = MyInfo.Right
                GlobalXY.Ymax = MyInfo.Top
                GlobalXY.Ymin = MyInfo.Bottom
            Catch ex As Exception

            End Try
            ' Keeps only the first surface setting, whose existing values are preserved before
            ' being overwritten, and drops the rest.
            ReDim Preserve SurfaceSettings(0)
            SurfaceSettings(0).AutoLine = True
            SurfaceSettings(0).UseLine = True
            SurfaceSettings(0).UseBackColor = False
            SurfaceSettings(0).Title = " "
            SurfaceSettings(0).ForeColor = Color.Black
            SurfaceSettings(0).MarkSize = 5
            SurfaceSettings(0).ShowYvalues = False
            SurfaceSettings(0).ShowXvalues = False
            SurfaceSettings(0).MarkStyle = 4
            SurfaceSettings(0).MyPen = New Pen(Color.Black)
            SurfaceSettings(0).MyPen.Width = 2
        End Sub
        Public Function RecommendApplyFEMko(ByRef Borings As List(Of Boring)) As Boolean
            ' Returns True when any layer has OCR above 1. Custom line mode checks every layer
            ' line, and otherwise the chosen boring's layers are checked from index 1, skipping
            ' layer 0. Any error, such as a bad BoringIndex, gives False.
            Try
                If UseCustomLineMode = True Then
                    For Each myL As SurfaceLine In LayerLines
                        If myL.OCR > 1 Then Return True
                    Next
                Else
                    For i As Integer = 1 To Borings(BoringIndex).MyLayers.Count - 1 Step 1
                        If Borings(BoringIndex).MyLayers(i).OCR > 1 Then Return True
                    Next
                End If
            Catch ex As Exception

            End Try
            Return False
        End Function
        Public Function AnalysisResultsToJSON(ByRef iW As Integer, ByRef P3 As Project3D_Deep) As String
            Dim Table(,) As String = Nothing
            ' The table rows are quantities and the columns are stages. It needs at least 35 rows
            ' and nS+1 columns, or an index exception leaves this function.
            CreateSummaryTableAllDesignSectionsExtendedViewOneDS(Me, Table, True, iW, P3)
            Dim rv As New Dictionary(Of String, Object)
            Dim nS As Integer = GetNumberOfStages()
            rv.Add("designSectionName", Name)
            rv.Add("wallIndex", iW)
            ' Stage indices run from 0 to nS inclusive, so the count is nS+1.
            rv.Add("numberOfStages", nS + 1)
            Dim StageResults As New List(Of Dictionary(Of String, Object))
            For i As Integer = 0 To nS Step 1
                Dim SR As New Dictionary(Of String, Object)
                ' Rows 0 and 1 stay as text. Rows 2 to 34 go through ParseNumericOrNA, so each
                ' value is either a number or its marker text.
                SR.Add("stageName", Table(0, i))
                SR.Add("calculationState", Table(1, i))
                SR.Add("wallDisplacement", ParseNumericOrNA(Table(2, i)))
                SR.Add("settlement", ParseNumericOrNA(Table(3, i)))
                SR.Add("maximumMoment", ParseNumericOrNA(Table(4, i)))
                SR.Add("maximumMomentPerElement", ParseNumericOrNA(Table(5, i)))
                SR.Add("maximumShear", ParseNumericOrNA(Table(6, i)))
                SR.Add("maximumShearPerElement", ParseNumericOrNA(Table(7, i)))
                SR.Add("combinedWallRatio", ParseNumericOrNA(Table(8, i)))
                SR.Add("wallMomentRatio", ParseNumericOrNA(Table(9, i)))
                SR.Add("wallShearRatio", ParseNumericOrNA(Table(10, i)))
                SR.Add("wallFICRatio", ParseNumericOrNA(Table(11, i)))
                SR.Add("wallFISRatio", ParseNumericOrNA(Table(12, i)))
                SR.Add("maximumSupportReaction", ParseNumericOrNA(Table(13, i)))
                SR.Add("maximumSupportReactionPerSupport", ParseNumericOrNA(Table(14, i)))
                SR.Add("criticalSupportCheck", ParseNumericOrNA(Table(15, i)))
                SR.Add("maximumStructuralRatio", ParseNumericOrNA(Table(16, i)))
                SR.Add("maximumGeotechnicalCapacityRatio", ParseNumericOrNA(Table(17, i)))
                SR.Add("factorOfSafetyBasal", ParseNumericOrNA(Table(18, i)))
                SR.Add("factorOfSafetyPassiveClassic", ParseNumericOrNA(Table(19, i)))
                SR.Add("factorOfSafetyRotationClassic", ParseNumericOrNA(Table(20, i)))
                SR.Add("factorOfSafetyLengthClassic", ParseNumericOrNA(Table(21, i)))
                SR.Add("zCut", ParseNumericOrNA(Table(22, i)))
                SR.Add("factorOfSafetyPassiveMobilized", ParseNumericOrNA(Table(23, i)))
                SR.Add("factorOfSafetyTrueActive", ParseNumericOrNA(Table(24, i)))
                SR.Add("factorOfSafetyHydraulic", ParseNumericOrNA(Table(25, i)))
                SR.Add("waterFlow", ParseNumericOrNA(Table(26, i)))
                SR.Add("slopeStabilityFactorOfSafety", ParseNumericOrNA(Table(27, i)))
                SR.Add("totalCost", ParseNumericOrNA(Table(28, i)))
                SR.Add("factorOfSafetyHoopBuckling", ParseNumericOrNA(Table(29, i)))
                SR.Add("maximumHoopForce", ParseNumericOrNA(Table(30, i)))
                SR.Add("maximumHoopStress", ParseNumericOrNA(Table(31, i)))
                SR.Add("factorOfSafetyCircular", ParseNumericOrNA(Table(32, i)))
                SR.Add("factorOfSafetyTipWedge", ParseNumericOrNA(Table(33, i)))
                SR.Add("factorOfSafetyFEMcPHI", ParseNumericOrNA(Table(34, i)))
                StageResults.Add(SR)
            Next
            rv.Add("stageResults", StageResults)
            ' The keys are written in the order they were added, as indented JSON.
            Return Newtonsoft.Json.JsonConvert.SerializeObject(rv, Newtonsoft.Json.Formatting.Indented)
        End Function
        Private Function ParseNumericOrNA(ByVal value As String) As Object
            ' Numeric text becomes a Double, converted with the current culture. The listed marker
            ' texts, and any text containing "No supports", are returned unchanged.
            If IsNumeric(value) Then
                Return Convert.ToDouble(value)
            ElseIf value = "N/A" OrElse value = "N/C" OrElse value = "Not calculated" OrElse value = "Not analyzed" OrElse value.Contains("No supports") Then
                Return value
            Else
                Dim d As Double
                ' A second culture-aware parse is tried. Text that still fails is returned as it
                ' is, so the JSON holds a string for it.
                If Double.TryParse(value, d) Then
                    Return d
                Else
                    Return value
                End If
            End If
        End Function
    End Class
End Module
