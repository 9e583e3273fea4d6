' Copies one design section into another and pushes material properties from the steel, concrete,
' rebar and user material tables into walls, steel strips, slabs and struts; it also draws
' surcharges. Copy_DesignSection copies settings and allocates fresh stage holders, settings
' arrays, piles, loads, footings and building/footing tables in DS2. CopySoilCodeOptionsB decides
' whether DS2 keeps its own per-stage soil code choices, CopyNames whether the name is copied, and
' CopyLoadCombinationsB whether load combination choices are copied. The material routines clamp
' each stored index to the table's upper bound before reading, so an index past the end falls back
' to the last material.
Imports System.Reflection
Imports System.Security
Imports DeepEx2
Imports HelixPile.ModBorings
Imports HelixPile.MODsoil
Imports MathNet.Numerics
Imports HelixPile.My
Imports DevExpress.Utils.Extensions
Imports MODgraphs
Imports MODsoil
Imports DevExpress.XtraPrinting.Native
Imports MODprojectInfo
Imports HelixPile.MODcivil3D
Imports DevExpress.XtraEditors

Partial Module MOD_DesignSection

    ''' <summary>
    ''' Runs entirely inside one Try, so any uncaught failure shows a message box and leaves DS2
    ''' holding whatever was copied up to that point rather than raising to the caller.
    ''' </summary>
    Public Sub Copy_DesignSection(ByRef DS1 As DesignSection, ByRef DS2 As DesignSection, ByVal CopyMethods As Boolean, ByVal CopyWalls As Boolean, ByVal CopyWaters As Boolean, ByVal CopySurfaces As Boolean, ByVal CopyLoads As Boolean,
                                  ByVal CopyBLGDindexes As Boolean, ByVal CopyNames As Boolean, ByVal CopySoilCodeOptionsB As Boolean, ByVal CopyLoadCombinationsB As Boolean, ByVal OptionCopySlopeCodeCase As Boolean)
        Try
            ' DS2 is ByRef, so a section created here replaces the caller's Nothing reference.
            If DS2 Is Nothing Then DS2 = New DesignSection()
            If CopyNames = True Then DS2.Name = DS1.Name
            DS2.MyInfo = DS1.ProjectInfo
            DS2.ProjectInfo = DS1.ProjectInfo
            SetDefaultGlobal(DS2.GlobalXY, DS2.MyInfo)
            DS2.GlobalXY = DS1.GlobalXY
            DS2.OptionNoTension = DS1.OptionNoTension
            DS2.AngleFromY = DS1.AngleFromY
            DS2.Auto_Redesign_Supports = DS1.Auto_Redesign_Supports
            DS2.Auto_SoilKp = DS1.Auto_SoilKp
            DS2.Auto_SoilKp_Caquot = DS1.Auto_SoilKp_Caquot
            DS2.Auto_SoikKo_Paratie = DS1.Auto_SoikKo_Paratie
            DS2.UserDrivingSide = DS1.UserDrivingSide
            DS2.ProblemType = DS1.ProblemType
            DS2.BoringIndex = DS1.BoringIndex ' IT IS THE SAME ANYWAY!
            DS2.ConcCodeIndex = DS1.ConcCodeIndex
            DS2.MySupportConcCodeALL = DS1.MySupportConcCodeALL
            DS2.MySupportConcCodeULT = DS1.MySupportConcCodeULT
            DS2.MySteelCode = DS1.MySteelCode
            DS2.TimberCodeIndex = DS1.TimberCodeIndex
            ' ANALYSIS OPTIONS
            DS2.ControlESP = DS1.ControlESP
            DS2.CopyParatieDirectory = DS1.CopyParatieDirectory
            DS2.UseDefaultPileAnalysisProfiles = DS1.UseDefaultPileAnalysisProfiles
            DS2.MySupportSteelCodeALL = DS1.MySupportSteelCodeALL
            DS2.MySupportSteelCodeULT = DS1.MySupportSteelCodeULT
            ' Copies into DS2's existing Soil_Equation object through CopyTo instead of assigning
            ' DS1's object.
            DS1.Soil_Equation.CopyTo(DS2.Soil_Equation)
            DS2.SizeStandard = DS1.SizeStandard
            DS2.UseSoilBonds = DS1.UseSoilBonds
            DS2.StackDiagramsTypeL = DS1.StackDiagramsTypeL
            DS2.StackDiagramsTypeR = DS1.StackDiagramsTypeR
            DS2.SteelCodeIndex = DS1.SteelCodeIndex
            DS2.ConcCodeIndex = DS1.ConcCodeIndex
            DS2.CopyParatieDirectory = DS1.CopyParatieDirectory
            DS2.DoNotPerformStructuralDesign = DS1.DoNotPerformStructuralDesign
            DS2.ExamineHighSeismicReinfRequire = DS1.ExamineHighSeismicReinfRequire
            If CopyLoadCombinationsB = True Then
                DS2.UseLoadCombination = DS1.UseLoadCombination
                DS2.LoadCombinationIndex = DS1.LoadCombinationIndex
            End If
            DS2.Crack_AllowWidth_LongTerm = DS1.Crack_AllowWidth_LongTerm
            DS2.Crack_AllowWidth_ShortTerm = DS1.Crack_AllowWidth_ShortTerm
            DS2.CustomSoilLineTablePosition = DS1.CustomSoilLineTablePosition
            DS2.UseCustomResultAxisElevation = DS1.UseCustomResultAxisElevation
            DS2.CustomAxisElevationDifference = DS1.CustomAxisElevationDifference
            DS2.TorqueFactorProfile = DS1.TorqueFactorProfile
            DS2.PerformTorqueAnalysis = DS1.PerformTorqueAnalysis
            DS2.CPTindex = DS1.CPTindex
            DS2.DaldaDexanalysisMode = DS1.DaldaDexanalysisMode
            DS2.ModelType = DS1.ModelType
            DS2.meshrefinement = DS1.meshrefinement
            DS2.userMesh = DS1.userMesh
            DS2.meshNpilePY = DS1.meshNpilePY
            DS2.meshNpileFEM = DS1.meshNpileFEM
            DS2.meshSoilFEM = DS1.meshSoilFEM
            DS2.meshraftFEM = DS1.meshraftFEM
            DS2.ViewWidth = DS1.ViewWidth
            DS2.ViewY = DS1.ViewY
            ' A new list is built so later edits to DS2's tags do not change DS1's list; if
            ' DS1.SuProfileTags is Nothing, AddRange throws and the outer Catch ends the copy.
            DS2.SuProfileTags = New List(Of String)
            DS2.SuProfileTags.AddRange(DS1.SuProfileTags)
            ' Layer line failures are swallowed here, so DS2 may end with a partly filled
            ' LayerLines list while the rest of the copy continues.
            Try

                DS2.UseCustomLineMode = DS1.UseCustomLineMode

                DS2.LayerLines.Clear()
                If DS1.LayerLines IsNot Nothing Then
                    For i = 0 To DS1.LayerLines.Count - 1
                        DS2.LayerLines.Add(New SurfaceLine())
                        ' The index i of the destination matches the source because the list was
                        ' cleared and exactly one line is added per pass before copying into it.
                        DS1.LayerLines(i).Copy(DS1.LayerLines(i), DS2.LayerLines(i))
                    Next
                End If

            Catch ex As Exception
            End Try
            ' STAGING -------------------------
            Dim n1 = DS1.Stages.Count - 1
            ' -1 marks that DS2 had no stages whose soil code options could be remembered.
            Dim n2 As Integer = -1
            Dim SoilCodeIndex() As Integer = Nothing
            Dim SoilCodeCase() As Integer = Nothing
            Dim SoilCodeUse() As Boolean = Nothing
            ' DS2's per-stage soil code settings must be captured here because Staging is replaced
            ' with new empty holders further down, which would otherwise lose them.
            If CopySoilCodeOptionsB = False Then
                ' REMEMBER SOILCODE OPTIONS OF EACH STAGE TO DS2
                Try
                    n2 = DS2.Stages.Count - 1
                Catch ex As Exception
                    n2 = -1
                End Try
                ' Arrays are sized to the larger stage count so both the saving loop and the
                ' restoring loop stay in range; with DS2 at 3 stages (n2 = 2) and DS1 at 5 (n1 =
                ' 4) each array gets indices 0 to 4.
                Dim nmax = Math.Max(n2, n1)
                ReDim SoilCodeIndex(nmax)
                ReDim SoilCodeCase(nmax)
                ReDim SoilCodeUse(nmax)
                If n2 >= 0 Then
                    For i = 0 To n2
                        If DS2.Stages(i) Is Nothing Then
                            ' A missing stage is created in the first wall's holder and, when the
                            ' previous stage exists, takes that stage's soil code settings so the
                            ' remembered values follow the earlier stage.
                            DS2.Staging(0).S(i) = New Stage
                            ' set to previous stage, if any
                            If i > 0 Then
                                If DS2.Stages(i - 1) IsNot Nothing Then
                                    DS2.Stages(i).SoilCode_Index = DS2.Stages(i - 1).SoilCode_Index
                                    DS2.Stages(i).SoilCode_Case = DS2.Stages(i - 1).SoilCode_Case
                                    DS2.Stages(i).SoilCode_Use = DS2.Stages(i - 1).SoilCode_Use
                                End If
                            End If
                        End If
                        SoilCodeIndex(i) = DS2.Stages(i).SoilCode_Index
                        SoilCodeCase(i) = DS2.Stages(i).SoilCode_Case
                        SoilCodeUse(i) = DS2.Stages(i).SoilCode_Use
                    Next i
                End If
            End If
            ' END SOILCODE OPTIONS CASE ------------------------

            DS2.Staging = New List(Of StageHolder)
            ' The loop runs from 0 to GetNumberOfWalls inclusive, adding one holder per pass, each
            ' with n1 + 1 stages; DS1.Staging must hold a holder at every such index or the outer
            ' Catch ends the copy.
            For j = 0 To DS1.GetNumberOfWalls()
                DS2.Staging.Add(New StageHolder)
                For i = 0 To n1
                    DS2.Staging(j).S.Add(New Stage)
                    Try
                        ' Stage names come from DS1.Stages for every wall's holder; a failure
                        ' keeps the new stage's default name.
                        DS2.Staging(j).S(i).Name = DS1.Stages(i).Name
                    Catch ex As Exception

                    End Try

                    ' And then copy all other info
                    CopyStage_Surfaces(DS1.Staging(j).S(i), DS2.Staging(j).S(i), False)
                    ' The soil code flag is passed through so the stage copy itself decides
                    ' whether DS1's soil code options reach DS2.
                    CopyStage_Methods(DS1.Staging(j).S(i), DS2.Staging(j).S(i), CopySoilCodeOptionsB, True, True)
                    DS1.Staging(j).S(i).Water.CopyTo(DS2.Staging(j).S(i).Water, True, True)
                Next i
            Next

            ' Restores the remembered options; with n2 = 2 and n1 = 4, stages 0 to 2 get their own
            ' saved values and stages 3 and 4 repeat stage 2's values, while saved entries beyond
            ' n1 are dropped when DS1 has fewer stages.
            If CopySoilCodeOptionsB = False AndAlso n2 >= 0 Then
                ' Apply to DS2 the old options
                For i = 0 To Math.Min(n2, n1)
                    DS2.Stages(i).SoilCode_Index = SoilCodeIndex(i)
                    DS2.Stages(i).SoilCode_Case = SoilCodeCase(i)
                    DS2.Stages(i).SoilCode_Use = SoilCodeUse(i)
                Next i
                If n1 > n2 Then
                    For i = n2 + 1 To n1
                        DS2.Stages(i).SoilCode_Index = SoilCodeIndex(n2)
                        DS2.Stages(i).SoilCode_Case = SoilCodeCase(n2)
                        DS2.Stages(i).SoilCode_Use = SoilCodeUse(n2)
                    Next i
                End If
            End If

            Try
                ' If DS1.SurfaceSettings is Nothing, GetUpperBound throws and DS2's array is left
                ' as it was.
                Dim n As Integer = DS1.SurfaceSettings.GetUpperBound(0)
                DS2.SurfaceSettings = New DataSeriesSettings(n) {}
                For i As Integer = 0 To n
                    If DS2.SurfaceSettings(i).MyPen Is Nothing Then
                        DS2.SurfaceSettings(i).MyPen = New Pen(Color.Black)
                    End If
                    ' The whole element is overwritten with DS1's entry, so the pen assigned just
                    ' above does not survive this assignment.
                    DS2.SurfaceSettings(i) = DS1.SurfaceSettings(i)
                Next i
            Catch ex As Exception

            End Try

            Try
                Dim n As Integer = DS1.LayerLineSettings.GetUpperBound(0)
                DS2.LayerLineSettings = New DataSeriesSettings(n) {}
                For i As Integer = 0 To n
                    ' As with the surface settings, this light gray pen is replaced when the
                    ' element is overwritten on the next line.
                    DS2.LayerLineSettings(i).MyPen = New Pen(Color.LightGray)
                    DS2.LayerLineSettings(i) = DS1.LayerLineSettings(i)
                Next i
            Catch ex As Exception

            End Try

            Try
                Dim n As Integer = DS1.WaterSettings.GetUpperBound(0)
                DS2.WaterSettings = New DataSeriesSettings(n) {}
                For i As Integer = 0 To n
                    ' The blue pen is likewise replaced by the assignment of DS1's element on the
                    ' next line.
                    DS2.WaterSettings(i).MyPen = New Pen(Color.Blue)
                    DS2.WaterSettings(i) = DS1.WaterSettings(i)
                Next i
            Catch ex As Exception

            End Try

            Try
                ' On any failure the list is cleared again so DS2 never keeps a partial set of
                ' pile supports.
                DS2.PileSupports.Clear()
                n1 = DS1.PileSupports.Count - 1
                For i = 0 To n1
                    DS2.PileSupports.Add(New Pile)
                    DS1.PileSupports(i).Copy(DS2.PileSupports(i), False, True)
                Next
            Catch ex As Exception
                DS2.PileSupports.Clear()
            End Try

            ' LOADS AND SURCHARGES
            n1 = DS1.Surcharges.Count
            ' Unlike most blocks here, surcharges are not in their own Try, so a failure here
            ' reaches the outer Catch and stops the remaining copies.
            DS2.Surcharges.Clear()
            If DS1.Surcharges.Count > 0 Then
                For i = 0 To DS1.Surcharges.Count - 1
                    Dim S1 As New Surcharge
                    DS1.Surcharges(i).Copy(S1)
                    DS2.Surcharges.Add(S1)
                Next
            End If

            Try
                DS2.LineLoads.Clear()
                n1 = DS1.LineLoads.Count - 1
                For i = 0 To n1
                    Dim S1 As New LineLoad()
                    ' Each line load is copied into a new LineLoad before being added, so DS2
                    ' receives its own LineLoad objects.
                    DS1.LineLoads(i).Copy(S1, False)
                    DS2.LineLoads.Add(S1)
                Next
            Catch ex As Exception
            End Try

            Try
                ' ReDim without Preserve discards DS2's old table before the element-by-element
                ' copy; if DS1's table is Nothing or not two-dimensional, GetUpperBound throws and
                ' DS2's table is set to Nothing.
                Dim n As Integer = DS1.BuildingUsed.GetUpperBound(0)
                Dim m As Integer = DS1.BuildingUsed.GetUpperBound(1)
                ReDim DS2.BuildingUsed(n, m)
                For i As Integer = 0 To n
                    For j As Integer = 0 To m
                        DS2.BuildingUsed(i, j) = DS1.BuildingUsed(i, j)
                    Next j
                Next i
            Catch ex As Exception
                Try
                    DS2.BuildingUsed = Nothing
                Catch ex2 As Exception
                End Try

            End Try

            ' Same scheme as the building table: reallocate at DS1's bounds and copy each cell, or
            ' set DS2's table to Nothing on failure.
            Try
                Dim n As Integer = DS1.FootingUsed.GetUpperBound(0)
                Dim m As Integer = DS1.FootingUsed.GetUpperBound(1)
                ReDim DS2.FootingUsed(n, m)
                For i As Integer = 0 To n
                    For j As Integer = 0 To m
                        DS2.FootingUsed(i, j) = DS1.FootingUsed(i, j)
                    Next j
                Next i
            Catch ex As Exception
                Try
                    DS2.FootingUsed = Nothing
                Catch ex2 As Exception
                End Try

            End Try

            Try
                DS2.Footings.Clear()
                For Each F1 As Footing In DS1.Footings
                    ' Each footing gets a new destination object; a failure keeps whatever
                    ' footings were already added.
                    Dim F2 As New Footing(True)
                    F1.Copy(F2, False, False)
                    DS2.Footings.Add(F2)
                Next
            Catch ex As Exception
            End Try

            ' Nstages holds the upper stage index (count - 1) and is refreshed on the source as
            ' well before being given to DS2.
            DS1.Nstages = DS1.Stages.Count - 1
            DS2.Nstages = DS1.Nstages
        Catch ex As Exception
            ' The message shows the full exception text, including the stack trace.
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "DEEP: ERROR COPYING DESIGN SECTION")
        End Try
    End Sub

    ''' <summary>
    ''' Indexes are clamped with Math.Min against each table's upper bound, so with three steel
    ''' materials (upper bound 2) a SteelMatIndex of 5 reads material 2; the wall's own
    ''' SteelMatIndex is not changed, and a negative index is not clamped.
    ''' </summary>
    Public Sub PassWallMat(ByRef MyW As Wall, ByRef MSTL() As StructuralMaterial, ByRef MCON() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef UserMat As StructuralMaterial())
        Dim i As Integer = Math.Min(MSTL.GetUpperBound(0), MyW.SteelMatIndex)
        MyW.gSteel = MSTL(i).g
        MyW.Esteel = MSTL(i).E
        ' The first entry of Ft serves as the steel yield strength for both the wall and its beam.
        MyW.FySteel = MSTL(i).Ft(0)
        MyW.Beam.Fy = MSTL(i).Ft(0)
        MyW.Beam.E = MSTL(i).E
        ' The rebar material comes from the first diaphragm; its clamped value k is later written
        ' back to every diaphragm.
        Dim k As Integer = Math.Min(MREB.GetUpperBound(0), MyW.Diaphragm(0).RebarMatIndex) ' index of rebar material
        MyW.FyRebar = MREB(k).Ft(0)
        i = Math.Min(MCON.GetUpperBound(0), MyW.ConcMatIndex)
        MyW.Fc = MCON(i).Fc
        MyW.gConc = MCON(i).g
        MyW.FcTP = MCON(i).FcTP
        MyW.Econc = MCON(i).E
        Dim n As Integer
        ' Every diaphragm is given the wall's concrete index, strength, modulus and rebar values;
        ' if Diaphragm is Nothing the failure is swallowed here.
        Try
            n = MyW.Diaphragm.GetUpperBound(0)
            For j As Integer = 0 To n
                MyW.Diaphragm(j).ConcMatIndex = i
                MyW.Diaphragm(j).Fc = MyW.Fc
                MyW.Diaphragm(j).E = MyW.Econc
                MyW.Diaphragm(j).RebarMatIndex = k
                MyW.Diaphragm(j).Fy = MyW.FyRebar
            Next
        Catch ex As Exception
        End Try

        ' secondary piles
        Try
            MyW.SecondaryPile.ConcMatIndex = MyW.ConcMatIndex ' Must be the same!
            ' A non-negative unreinforced concrete index replaces the wall's concrete index for
            ' the secondary pile; this index is not clamped, so an out-of-range value ends this
            ' block with the pile only partly updated.
            If MyW.UnreinforcedConcMatIndex >= 0 Then MyW.SecondaryPile.ConcMatIndex = MyW.UnreinforcedConcMatIndex
            MyW.SecondaryPile.Fc = MCON(MyW.SecondaryPile.ConcMatIndex).Fc
            MyW.SecondaryPile.E = MCON(MyW.SecondaryPile.ConcMatIndex).E
            MyW.SecondaryPile.RebarMatIndex = MyW.Diaphragm(0).RebarMatIndex
            MyW.SecondaryPile.Fy = MyW.FyRebar
        Catch ex As Exception
        End Try

        ' USER BEAMS
        Try
            n = MyW.UserBeams.GetUpperBound(0)
            For j As Integer = 0 To n
                ' Each user beam's material index is clamped and stored back before its modulus is
                ' read from the user material table.
                MyW.UserBeams(j).UserMatIndex = Math.Min(MyW.UserBeams(j).UserMatIndex, UserMat.GetUpperBound(0))
                MyW.UserBeams(j).E = UserMat(MyW.UserBeams(j).UserMatIndex).E
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Each wall has its own Try, so a wall whose material transfer fails is skipped and the
    ''' remaining walls are still processed.
    ''' </summary>
    Public Sub PassWallMaterialsToWalls(ByRef W() As Wall, ByRef MSTL() As StructuralMaterial, ByRef MCON() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef UserMat() As StructuralMaterial)

        For i As Integer = 0 To W.GetUpperBound(0)
            Try
                PassWallMat(W(i), MSTL, MCON, MREB, UserMat)
                ' For secant, sheet and soldier pile walls that use reinforcement, each
                ' diaphragm's Sh is set equal to its Sv after the materials are passed.
                If W(i).WallType = WallTypes.SecantPiles Or W(i).WallType = WallTypes.SheetPile Or W(i).WallType = WallTypes.SoldierPile Then
                    If W(i).UseReinforcement Then
                        For j = 0 To W(i).Diaphragm.GetUpperBound(0)
                            W(i).Diaphragm(j).Sh = W(i).Diaphragm(j).Sv
                        Next
                    End If
                End If

            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Only the rebar table is read; the strip's Fy comes from Ft(0) of its clamped rebar index,
    ''' which is not written back.
    ''' </summary>
    Public Sub PassSteelStripMat(ByRef MyS As SteelStrip, ByRef MSTL() As StructuralMaterial, ByRef MCON() As StructuralMaterial, ByRef MREB() As StructuralMaterial)
        Dim i As Integer = Math.Min(MREB.GetUpperBound(0), MyS.Rebar_mat_index)
        MyS.Fy = MREB(i).Ft(0)
    End Sub
    ''' <summary>
    ''' Each strip is handled in its own Try so one failure does not stop the others.
    ''' </summary>
    Public Sub PassSteelStripMaterialsToSteelStrips(ByRef SS As List(Of SteelStrip), ByRef MSTL() As StructuralMaterial, ByRef MCON() As StructuralMaterial, ByRef MREB() As StructuralMaterial)
        For i As Integer = 0 To SS.Count - 1
            Try
                PassSteelStripMat(SS(i), MSTL, MCON, MREB)

            Catch ex As Exception
            End Try
        Next

    End Sub
    ''' <summary>
    ''' No Try here, so an exception for any slab propagates to the caller and later slabs are not
    ''' updated.
    ''' </summary>
    Public Sub PassMaterialsToSlabs(ByRef S() As ConcreteSection, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial)
        For i As Integer = 0 To S.GetUpperBound(0)
            PassMaterialsToSlab(S(i), MCONC, MREB)
        Next
    End Sub
    ''' <summary>
    ''' Both indexes are clamped and stored back before use, so later reads of the slab see the
    ''' valid index; Fy is taken from the rebar material's Fb value.
    ''' </summary>
    Public Sub PassMaterialsToSlab(ByRef S As ConcreteSection, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial)
        S.ConcMatIndex = Math.Min(S.ConcMatIndex, MCONC.GetUpperBound(0))
        S.RebarMatIndex = Math.Min(S.RebarMatIndex, MREB.GetUpperBound(0))
        S.Fc = MCONC(S.ConcMatIndex).Fc
        S.E = MCONC(S.ConcMatIndex).E
        S.Fy = MREB(S.RebarMatIndex).Fb
    End Sub
    Public Sub PassMaterialsToStruts(ByRef S() As Strut, ByRef MCONC() As StructuralMaterial, ByRef MSTL() As StructuralMaterial)
        For i As Integer = 0 To S.GetUpperBound(0)
            PassMaterialsToStrut(S(i), MCONC, MSTL)
        Next
    End Sub
    ''' <summary>
    ''' Indexes are clamped and stored back as for slabs; the beam's yield comes from Ft(0) of the
    ''' steel material.
    ''' </summary>
    Public Sub PassMaterialsToStrut(ByRef S As Strut, ByRef MCONC() As StructuralMaterial, ByRef MSTL() As StructuralMaterial)
        S.ConcMatIndex = Math.Min(S.ConcMatIndex, MCONC.GetUpperBound(0))
        S.SteelMatIndex = Math.Min(S.SteelMatIndex, MSTL.GetUpperBound(0))
        S.FcConc = MCONC(S.ConcMatIndex).Fc
        S.Econc = MCONC(S.ConcMatIndex).E
        S.BM.Fy = MSTL(S.SteelMatIndex).Ft(0)
        S.BM.E = MSTL(S.SteelMatIndex).E
    End Sub
    ''' <summary>
    ''' Stages for surface surcharges are taken from DS.Stages, and surcharges marked as on the wall
    ''' but not as surfaces are not drawn here.
    ''' </summary>
    Public Sub DrawSurcharges(ByRef g As Graphics, ByVal MySUR As List(Of Surcharge), ByRef ST As List(Of Stage), ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting,
                              MyI As ProjectInformation, ByVal SCLLOAD As Double, ByRef DS As DesignSection, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font)
        For i As Integer = 0 To MySUR.Count - 1

            ' Each surcharge is drawn in its own Try so one drawing failure does not stop the
            ' rest.
            Try
                If MySUR(i).IsSurface = True Then
                    Call DrawSurfaceSurcharge(g, MySUR(i), DS.Stages, MyStage, Xo, Yo, MyG, MyI, SCLLOAD, ShowTransparentB, TranLevel, MyFont)
                End If
                ' Non-surface surcharges that are not on the wall are drawn in red.
                If MySUR(i).IsSurface = False And MySUR(i).IsOnWall = False Then
                    Call DrawSurcharge(g, MySUR(i), MyStage, Xo, Yo, MyG, MyI, SCLLOAD, ShowTransparentB, TranLevel, MyFont, Color.Red)
                End If
            Catch ex As Exception
            End Try

        Next
    End Sub

End Module
