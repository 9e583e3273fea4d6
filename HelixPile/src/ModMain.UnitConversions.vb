' Converts every stored quantity of the loaded project from one unit system to another.
' ModifyUnitsNew builds one ratio record with DetermineUnitConvertor and multiplies values by it,
' optionally rounding them. It first does the project-wide collections, then each design section's
' stages, footings, piles, loads, water and layers, then materials, test records and profiles.
' Most steps sit in empty Try/Catch blocks, so a failing collection is skipped while the rest
' still convert. Each section's unit system number, grid spacing, axis titles and project info are
' reset, and its stages are marked uncalculated; the smaller DetermineUnitConvertor* functions
' return single ratios.
Imports HelixPile.MOD_Footings
Imports GMap.NET.WindowsForms.Markers
Imports HelixPile.MOD_3Dprojects
Imports HelixPile.MOD_Piles
Imports DeepExLinkCsharp

Partial Module ModMain

#Region "Unit Conversions"

    ''' <summary>
    ''' MyU1 and MyU2 are zero-based indices into UC, while the stored UnitSystem is one-based,
    ''' hence MyU2 + 1 below. When AskWaterConvert is False no prompt is shown and DoWater stays
    ''' False, so water unit weight is only scaled by the ratios, never replaced.
    ''' </summary>
    Public Sub ModifyUnitsNew(MyU1 As Int32, MyU2 As Int32, ByRef UC() As UnitConversion, DoRound As Boolean, ByRef DS() As DesignSection, Optional AskWaterConvert As Boolean = True)

        Dim i As Int32, j As Int32

        Dim MyConv As UnitConversion
        ' Each ratio is the source factor over the target factor, so multiplying a stored value
        ' converts it: with UC(MyU1).L = 2 and UC(MyU2).L = 4, U.L = 0.5 and a length of 10
        ' becomes 5.
        MyConv = DetermineUnitConvertor(UC(MyU1), UC(MyU2))

        'Change units of all tiebacks
        Try
            ' If Tiebacks is Nothing, GetUpperBound throws and the empty Catch skips all tiebacks;
            ' a throw midway leaves earlier tiebacks converted and later ones not.
            For i = 0 To Project3D.Tiebacks.GetUpperBound(0)
                ModifyUnits_Tieback(Project3D.Tiebacks(i), MyConv, DoRound)
            Next
        Catch

        End Try


        'Change units of all soils
        Try
            For i = 0 To Project3D.Soils.Count - 1
                ModifyUnits_Soil(Project3D.Soils(i), MyConv, DoRound)
            Next
        Catch

        End Try
        Try
            For i = 0 To Project3D.Borings.Count - 1
                ' The inner Try lets one failing boring be skipped while the loop goes on to the
                ' next.
                Try
                    ModifyUnits_Layers(Project3D.Borings(i), MyConv, DoRound)
                Catch
                End Try

            Next
        Catch

        End Try
        'Helical Anchors
        Try
            For i = 0 To HelicalAnchors.GetUpperBound(0)
                HelicalAnchors(i).ModifyUnits(MyConv, DoRound)
            Next
        Catch

        End Try

        Try
            For Each P In Project3D.PileFinConfigs
                ' Fin configurations receive only the D ratio and its rounding digits, not the
                ' whole conversion record.
                P.ModifyUnits(MyConv.D, DoRound, MyConv.rD)
            Next
        Catch

        End Try

        Try
            ' Runs from 1 to Count and reads index i - 1, so it covers elements 0 to Count - 1.
            For i = 1 To NonHelicalSections.Count
                NonHelicalSections(i - 1).ModifyUnits(MyConv, DoRound)
            Next
        Catch

        End Try

        'Change Pre-stressing reinforcement
        Try
            For i = 0 To Project3D.PrestressedReinforcements.Count - 1
                Project3D.PrestressedReinforcements(i).ModifyUnits(MyConv, DoRound)
            Next
        Catch

        End Try

        ' The stage conversion at the top of this loop is outside any Try, so an exception there
        ' leaves ModifyUnitsNew with later sections and later steps unconverted.
        For K = 0 To DS.GetUpperBound(0)

            'Change units of all stages
            ModifyUnits_Stage(DS(K).Stages, MyConv, DoRound)

            Try
                For Each Fnd In DS(K).Footings
                    Fnd.modifyunits(MyConv, DoRound, DS(K))
                Next
            Catch

            End Try

            'change units of all pile supports
            Try
                For Each PP In DS(K).PileSupports
                    PP.ModifyUnits(MyConv, DoRound, DS(K))
                Next
            Catch

            End Try
            ' Plate positions are regenerated from the already scaled pile data, so this block
            ' must follow the pile conversion above; the section-wide update runs once per pile.
            Try
                For Each PP In DS(K).PileSupports
                    PP.MyPile.GeneratePlatePositions(True, Project3D.HelicalAnchors)
                    DS(K).UpdateAllPlatePositions(True)
                Next
            Catch

            End Try
            'change units of Surcharges
            Try
                For i = 0 To DS(K).Surcharges.Count - 1
                    DS(K).Surcharges(i).ModifyUnits(MyConv, DoRound)
                Next
            Catch

            End Try

            Try
                For i = 0 To DS(K).LineLoads.Count - 1
                    ModifyUnits_LineLoads(DS(K).LineLoads(i), MyConv, DoRound, DS(K))
                Next
            Catch

            End Try
            'change units of ground water
            Try
                ModifyUnits_GroundWater(DS(K).Water, MyConv, DoRound, DS(K))
            Catch

            End Try

            'change units of Pore Pressure Lines
            Try
                If DS(K).PorePressureLines IsNot Nothing Then
                    For i = 0 To DS(K).PorePressureLines.Count - 1
                        DS(K).PorePressureLines(i).ModifyUnits(MyConv, DoRound)
                    Next
                End If
            Catch

            End Try


            ' Pore pressures are converted only for stages whose flow net and results are both
            ' flagged calculated, so this must run before the flags are cleared below.
            For i = 0 To DS(K).Stages.Count - 1
                If DS(K).Stages(i).FlowNetIsCalculated And DS(K).Stages(i).IsCalculated = True Then
                    Try
                        ModifyUnits_FlowNet(DS(K).Stages(i).Pwp, MyConv, DoRound)
                    Catch

                    End Try

                End If
            Next

            'Change the Quick results Calcualted Status
            DS(K).IsCalculated = False
            ' GetNumberOfStages is used as an inclusive upper bound, as in ModifyUnits_LineLoads,
            ' so it is treated as the last stage index.
            For i = 0 To DS(K).GetNumberOfStages()
                DS(K).Stages(i).IsCalculated = False
            Next

            'Now, change the Unit System for this Project
            DS(K).MyInfo.UnitSystem = MyU2 + 1

            DS(K).ProjectInfo.UnitSystem = MyU2 + 1

            ' One-based systems 2 and above get a 2/1 grid; system 1 (index 0) gets a 10/5 grid.
            If DS(K).MyInfo.UnitSystem >= 2 Then
                DS(K).GlobalXY.MajorGridY = 2
                DS(K).GlobalXY.MinorGridY = 1
                DS(K).GlobalXY.MajorGridX = 2
                DS(K).GlobalXY.MinorGridX = 1
            Else
                DS(K).GlobalXY.MajorGridY = 10
                DS(K).GlobalXY.MinorGridY = 5
                DS(K).GlobalXY.MajorGridX = 10
                DS(K).GlobalXY.MinorGridX = 5
            End If
            DS(K).MyInfo.UnitSystem = MyU2 + 1

            'change project info
            ModifyUnits_ProjectInfo(DS(K).MyInfo, MyConv, DoRound)
            ModifyUnits_ProjectInfo(DS(K).ProjectInfo, MyConv, DoRound)
            ResetProjectInfo(DS(K).MyInfo, DS(K).MyInfo.UnitSystem)
            ResetProjectInfo(DS(K).ProjectInfo, DS(K).MyInfo.UnitSystem)

            ' After this assignment MyInfo holds ProjectInfo, so the separate conversion and reset
            ' of MyInfo above are replaced; the bounds and titles below read the converted
            ' extents.
            DS(K).MyInfo = DS(K).ProjectInfo

            With DS(K).GlobalXY
                .Xmin = DS(K).ProjectInfo.Left
                .Xmax = DS(K).ProjectInfo.Right
                .Ymax = DS(K).ProjectInfo.Top
                .Ymin = DS(K).ProjectInfo.Bottom
                ' Axis titles carry the length unit label taken from the reset project info.
                .Xtitle = "X (" & DS(K).MyInfo.UnitL & ")"
                .Ytitle = "Z (" & DS(K).MyInfo.UnitL & ")"
            End With
            Recheck_StagesDaldaDex(DS(K).Stages, DS(K).ProjectInfo, DS(K), Project3D)


            ' Every section's grid defaults are set from the first section's info, not its own.
            SetDefaultGlobal(DS(K).GlobalXY, DS(0).MyInfo)

            'Change the unit system for the Layer Line

            Try
                If DS(K).LayerLines IsNot Nothing Then
                    For j = 0 To DS(K).LayerLines.Count - 1
                        DS(K).LayerLines(j).ModifyUnits(MyConv, DoRound)
                    Next
                End If
            Catch

            End Try

        Next

        ' Materials belong to Project3D, so they are converted once, after all sections, not per
        ' section.
        ModifyUnits_Materials(Project3D.Concrete, MyConv, DoRound)
        ModifyUnits_Materials(Project3D.Steel, MyConv, DoRound)
        ModifyUnits_Materials(Project3D.RebarSteel, MyConv, DoRound)
        ModifyUnits_Materials(Project3D.UserMat, MyConv, DoRound)
        ModifyUnits_Materials(Project3D.Timber, MyConv, DoRound)

        ' The project's general info becomes the first section's converted ProjectInfo.
        Project3D.GeneralInfo = DS(0).ProjectInfo
        ResetProjectInfo(GeneralInfo, MyU2 + 1)

        Try
            SPT_Analysis_Settings.ModifyUnits(MyConv)
        Catch

        End Try

        Try
            If Project3D.SPT_Records IsNot Nothing Then
                For i = 0 To Project3D.SPT_Records.Count - 1
                    Project3D.SPT_Records(i).ConvertUnits(MyConv, DoRound)
                Next

            End If
        Catch

        End Try

        Try
            If LoadTestRecords() IsNot Nothing Then
                For i = 0 To LoadTestRecords().GetUpperBound(0)
                    LoadTestRecords(i).ModifyUnits(MyConv, DoRound)
                Next

            End If
        Catch

        End Try

        Try
            If LoadTestRecordsLat() IsNot Nothing Then
                For i = 0 To LoadTestRecordsLat().GetUpperBound(0)
                    LoadTestRecordsLat(i).ModifyUnits(MyConv, DoRound)
                Next

            End If
        Catch

        End Try

        Try
            If TorqueInstallationProfiles IsNot Nothing Then
                For i = 0 To TorqueInstallationProfiles.GetUpperBound(0)
                    TorqueInstallationProfiles(i).ModifyUnits(MyConv, DoRound)
                Next

            End If
        Catch

        End Try

        ' Converting into index 0 offers 62.4; converting from index 0 into any higher index
        ' offers 10 scaled by UnitConvert(1).g / UnitConvert(MyU2).g, so for target index 1 the
        ' ratio is 1 and g becomes 10. Conversions between two indices above 0 show no prompt.
        Dim DoWater As Boolean = False
        If MyU2 = 0 Then
            Dim s As String = "Would you like to change the water density to 62.4 pcf?"
            If AskWaterConvert Then
                Dim ans As MsgBoxResult
                ans = MsgBox(s, MsgBoxStyle.YesNo, "Recommendation: Water density")
                If ans = MsgBoxResult.Yes Then
                    DoWater = True
                Else
                    DoWater = False
                End If
            End If
            If DoWater Then
                For K = 0 To DS.GetUpperBound(0)
                    ' Writes the accepted value into the water of each staging entry from 0 to
                    ' GetNumberOfWalls inclusive, in every section.
                    For I = 0 To DS(K).GetNumberOfWalls()
                        DS(K).Staging(I).Water.g = 62.4
                    Next
                Next
            End If
        ElseIf MyU1 = 0 And MyU2 >= 1 Then
            Dim s As String = "Would you like to change the water density to 10 kN/m3?"
            If AskWaterConvert Then
                Dim ans As MsgBoxResult
                ans = MsgBox(s, MsgBoxStyle.YesNo, "Recommendation: Water density")
                If ans = MsgBoxResult.Yes Then
                    DoWater = True
                Else
                    DoWater = False
                End If
            End If
            If DoWater Then
                For K = 0 To DS.GetUpperBound(0)
                    For I = 0 To DS(K).GetNumberOfWalls()
                        DS(K).Staging(I).Water.g = 10 * UnitConvert(1).g / UnitConvert(MyU2).g
                    Next
                Next
            End If
        End If

        ' Geotextiles and stone column sections are not inside a Try, so a Nothing collection or a
        ' failing item throws out of this method.
        For Each Geo In Project3D.GeoTextiles
            Geo.ModifyUnits_Geotextile(MyConv, DoRound)
        Next

        For Each SC In Project3D.StoneColumnSections
            SC.ModifyUnits(MyConv, DoRound)
        Next

    End Sub

    ''' <summary>
    ''' Each field is scaled by the ratio of its own dimension: diameters by Dx, areas by A,
    ''' strengths Fc and Fy by the fc ratio, loads by F. Ixx uses Dx ^ 4, so a Dx ratio of 2
    ''' multiplies Ixx by 16. When rounding, Afree keeps two extra digits, Ixx and Sxx three extra,
    ''' and Pressure a fixed 2.
    ''' </summary>
    Public Sub ModifyUnits_Tieback(ByRef S As Tieback, U As UnitConversion, DoRound As Boolean)
        S.Dfix *= U.Dx
        S.Dinternal *= U.Dx
        S.Dstrand *= U.Dx
        S.Afree *= U.A
        S.Astrand *= U.A
        S.Afix *= U.A
        S.Ixx *= U.Dx ^ 4
        S.Sxx *= U.Sx
        S.Efix *= U.E
        S.Efree *= U.E
        S.Fc *= U.fc
        S.Fy *= U.fc
        S.Pressure *= U.PR
        S.Clim1 *= U.S
        S.Clim2 *= U.S
        S.Fall *= U.F
        S.FallGEO *= U.F
        S.Fmax *= U.F
        S.FmaxGEO *= U.F

        If DoRound = True Then
            S.Dfix = Math.Round(S.Dfix, U.rD)
            S.Dinternal = Math.Round(S.Dinternal, U.rD)
            S.Dstrand = Math.Round(S.Dstrand, U.rD)
            S.Afree = Math.Round(S.Afree, U.rA + 2)
            S.Astrand = Math.Round(S.Astrand, U.rA)
            S.Afix = Math.Round(S.Afix, U.rA)
            S.Ixx = Math.Round(S.Ixx, U.rI + 3)
            S.Sxx = Math.Round(S.Sxx, U.rSx + 3)
            S.Efix = Math.Round(S.Efix, U.rE)
            S.Efree = Math.Round(S.Efree, U.rE)
            S.Fc = Math.Round(S.Fc, U.rfc)
            S.Fy = Math.Round(S.Fy, U.rfc)
            S.Pressure = Math.Round(S.Pressure, 2)
            S.Clim1 = Math.Round(S.Clim1, U.rS)
            S.Clim2 = Math.Round(S.Clim2, U.rS)
            S.Fall = Math.Round(S.Fall, U.rF)
            S.FallGEO = Math.Round(S.FallGEO, U.rF)
            S.Fmax = Math.Round(S.Fmax, U.rF)
            S.FmaxGEO = Math.Round(S.FmaxGEO, U.rF)
        End If


    End Sub

    ''' <summary>
    ''' Px and Pz are per-stage loads per unit length, scaled by F / L; with an F ratio of 4 and an
    ''' L ratio of 2 they double. The stage arrays must have at least GetNumberOfStages + 1 entries
    ''' or the loop throws.
    ''' </summary>
    Public Sub ModifyUnits_LineLoads(ByRef L As LineLoad, U As UnitConversion, DoRound As Boolean, ByRef DS As DesignSection)
        Dim i As Int32
        Dim NS As Int32 = DS.GetNumberOfStages()
        For i = 0 To NS
            L.Px(i) *= U.F / U.L
            L.Pz(i) *= U.F / U.L
            L.Z(i) *= U.L
        Next
        L.X *= U.L

        If DoRound = True Then
            For i = 0 To NS
                L.Px(i) = Math.Round(L.Px(i), 3)
                L.Pz(i) = Math.Round(L.Pz(i), 3)
                ' Stage depths keep one more digit than the X position.
                L.Z(i) = Math.Round(L.Z(i), U.rL + 1)
            Next
            L.X = Math.Round(L.X, U.rL)
        End If

    End Sub

    ''' <summary>
    ''' Layers are indexed from 1 to Nlayers, so entry 0 of MyLayers is not scaled. Rounding uses a
    ''' fixed 3 digits, not the rounding digits of U.
    ''' </summary>
    Public Sub ModifyUnits_Layers(ByRef L As Boring, U As UnitConversion, DoRound As Boolean)

        Dim i As Int32
        Dim MyN As Int32 = L.Nlayers

        L.X *= U.L
        L.Y *= U.L
        L.Z *= U.L
        For i = 1 To MyN
            L.MyLayers(i).EL *= U.L
        Next

        If DoRound = True Then
            For i = 1 To MyN
                L.MyLayers(i).EL = Math.Round(L.EL(i), 3)
            Next
            L.X = Math.Round(L.X, 3)
            L.Y = Math.Round(L.Y, 3)
            L.Z = Math.Round(L.Z, 3)
        End If

    End Sub

    ''' <summary>
    ''' Fields not set here, such as the rounding digit counts rD, rA and rL, come from U2, so
    ''' rounding follows the target system. Each ratio is U1 over U2: with U1.F = 10 and U2.F = 5,
    ''' U.F = 2.
    ''' </summary>
    Public Function DetermineUnitConvertor(ByRef U1 As UnitConversion, ByRef U2 As UnitConversion) As UnitConversion

        'from unit systems 1 to 2
        Dim U As UnitConversion
        U = U2

        U.A = U1.A / U2.A
        U.c = U1.c / U2.c
        U.D = U1.D / U2.D
        U.Dx = U1.Dx / U2.Dx
        U.Dmm = U1.Dmm / U2.Dmm
        U.E = U1.E / U2.E
        U.F = U1.F / U2.F
        U.fc = U1.fc / U2.fc
        U.g = U1.g / U2.g
        U.I = U1.I / U2.I
        U.L = U1.L / U2.L
        U.M = U1.M / U2.M
        U.S = U1.S / U2.S
        U.Sx = U1.Sx / U2.Sx
        U.W = U1.W / U2.W
        U.PR = U1.PR / U2.PR
        U.Fsub = U1.Fsub / U2.Fsub

        DetermineUnitConvertor = U

    End Function

    ''' <summary>
    ''' Takes one-based system numbers, as stored in UnitSystem, and subtracts 1 to index
    ''' UnitConvert; the ByRef arguments are not changed.
    ''' </summary>
    Public Function DetermineUnitConvertor(ByRef U1 As Int32, ByRef U2 As Int32) As UnitConversion

        'from unit systems 1 to 2
        Return DetermineUnitConvertor(UnitConvert(U1 - 1), UnitConvert(U2 - 1))

    End Function

    ''' <summary>
    ''' Returns only the stress ratio, for callers that convert a single quantity.
    ''' </summary>
    Public Function DetermineUnitConvertorStress(ByRef U1 As UnitConversion, ByRef U2 As UnitConversion) As Double

        Return U1.S / U2.S

    End Function

    Public Function DetermineUnitConvertorStress(ByRef U1 As Int32, ByRef U2 As Int32) As Double

        Return DetermineUnitConvertorStress(UnitConvert(U1 - 1), UnitConvert(U2 - 1))

    End Function

    ''' <summary>
    ''' One-based system numbers are shifted to zero-based UnitConvert indices, as in the other
    ''' integer overloads.
    ''' </summary>
    Public Function DetermineUnitConvertorForce(ByRef MyU1 As Int32, ByRef MyU2 As Int32) As Double

        Return DetermineUnitConvertorForce(UnitConvert(MyU1 - 1), UnitConvert(MyU2 - 1))

    End Function

    Public Function DetermineUnitConvertorForce(ByRef U1 As UnitConversion, ByRef U2 As UnitConversion) As Double

        Return U1.F / U2.F

    End Function


    Public Function DetermineUnitConvertorFy(ByRef U1 As UnitConversion, ByRef U2 As UnitConversion) As Double

        Return U1.fc / U2.fc

    End Function

    Public Function DetermineUnitConvertorCohesion(ByRef MyU1 As Int32, ByRef MyU2 As Int32) As Double

        Return DetermineUnitConvertorCohesion(UnitConvert(MyU1 - 1), UnitConvert(MyU2 - 1))

    End Function

    ''' <summary>
    ''' Cohesion has its own factor c, separate from the stress factor S.
    ''' </summary>
    Public Function DetermineUnitConvertorCohesion(ByRef U1 As UnitConversion, ByRef U2 As UnitConversion) As Double

        Return U1.c / U2.c

    End Function


    Public Function DetermineUnitConvertorDensity(ByRef MyU1 As Int32, ByRef MyU2 As Int32) As Double

        Return DetermineUnitConvertorDensity(UnitConvert(MyU1 - 1), UnitConvert(MyU2 - 1))

    End Function

    ''' <summary>
    ''' Density uses the g factor, the same one the water prompt uses.
    ''' </summary>
    Public Function DetermineUnitConvertorDensity(ByRef U1 As UnitConversion, ByRef U2 As UnitConversion) As Double

        Return U1.g / U2.g

    End Function

    Public Function DetermineUnitConvertorLength(ByRef MyU1 As Int32, ByRef MyU2 As Int32) As Double

        Return DetermineUnitConvertorLength(UnitConvert(MyU1 - 1), UnitConvert(MyU2 - 1))

    End Function

    ''' <summary>
    ''' Length ratio U1.L / U2.L, matching the L field of the full converter.
    ''' </summary>
    Public Function DetermineUnitConvertorLength(ByRef U1 As UnitConversion, ByRef U2 As UnitConversion) As Double

        Return U1.L / U2.L

    End Function

    ''' <summary>
    ''' Yield strength shares the fc factor with concrete strength, as in ModifyUnits_Tieback.
    ''' </summary>
    Public Function DetermineUnitConvertorFy(ByRef MyU1 As Int32, ByRef MyU2 As Int32) As Double

        Return DetermineUnitConvertorFy(UnitConvert(MyU1 - 1), UnitConvert(MyU2 - 1))

    End Function

    ''' <summary>
    ''' Although A is passed ByVal, an array is a reference type, so its elements are scaled in
    ''' place and the caller sees the new values. Nothing is a no-op. Rounding is a second pass to
    ''' iR digits, applied only after every element is scaled.
    ''' </summary>
    Public Sub UnitsConvertArray(ByVal A() As Double, ByRef u As Double, ByRef iR As Integer, ByRef DoRound As Boolean)

        Dim i As Int32
        If A IsNot Nothing Then
            For i = 0 To A.GetUpperBound(0)
                A(i) *= u
            Next

            If DoRound = True Then
                For i = 0 To A.GetUpperBound(0)
                    A(i) = Math.Round(A(i), iR)
                Next
            End If

        End If

    End Sub

#End Region


End Module
