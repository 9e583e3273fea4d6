' Builds wall result tables over the analysis stages, loads stage displacements for damage
' assessment of utility lines, buildings and extruded structures, rebases stored displacements so
' that a base or first stage reads zero, writes constitutive-model lines for soils, and links
' slabs into chains and rings. The table builders read stages one at a time through
' importDisplacement and wall.Import, which load results into the shared walls collection. The
' last stage read stays loaded, so both builders reload MOD_3D_Project.Project3D.StageNumber
' before they return. Which stages are read at all is decided by the IsCalculated flags
' throughout.
Option Explicit On

Partial Class systematicFEMmodel3D


    '// Project Settings


    Public Function GenerateWallSummaryTableAllStages(ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)
        ' Rows 0 to 9 hold the status and nine quantities; column 0 holds the labels and column 1
        ' a single envelope value for each row.
        Dim tbl(9, 1) As String
        tbl(0, 0) = "Status"
        ' Moments and forces are labelled per unit length, so with UnitM = "a" and UnitL = "b" row
        ' 1 reads "M11 (a/b)".
        Dim unitMoment As String = " (" & MyI.UnitM & "/" & MyI.UnitL & ")"
        Dim unitForce As String = " (" & MyI.UnitF & "/" & MyI.UnitL & ")"
        tbl(1, 0) = "M11" & unitMoment
        tbl(2, 0) = "M22" & unitMoment
        tbl(3, 0) = "Q11" & unitForce
        tbl(4, 0) = "Q22" & unitForce
        tbl(5, 0) = "N11" & unitForce
        tbl(6, 0) = "N22" & unitForce
        tbl(7, 0) = "dx (" & MyI.UnitD & ")"
        tbl(8, 0) = "dy (" & MyI.UnitD & ")"
        tbl(9, 0) = "dz (" & MyI.UnitD & ")"

        ' The maxima start at the Double default of 0 and are never reset, so an empty or
        ' all-uncalculated model reports 0 in every row.
        Dim maxM11, maxM22, maxQ11, maxQ22, maxN11, maxN22, maxDx, maxDy, maxDz As Double
        ' The displayed stage is captured before the scan so that its results can be reloaded
        ' afterwards.
        Dim currentStage As Integer = MOD_3D_Project.Project3D.StageNumber

        ' The envelope spans every calculated stage, wall, element and node, and stages without a
        ' calculation are skipped rather than ending the scan.
        For istage = 0 To IsCalculated.GetUpperBound(0)
            If IsCalculated(istage) Then
                ' The nodal displacements and the wall results for the stage must be loaded before
                ' reading, because the values read below come from whatever stage was imported
                ' last.
                importDisplacement(istage)
                For Each wall As FEslab3D In walls
                    wall.Import(istage)
                    For Each el As FElinearTriangle3D In wall.slabElements
                        ' Math.Max keeps the larger of the running value and this element's value,
                        ' so the order of walls and elements does not change the result.
                        maxM11 = Math.Max(maxM11, Mod_Math.Array_FindMaxABS(el.M11g))
                        maxM22 = Math.Max(maxM22, Mod_Math.Array_FindMaxABS(el.M22g))
                        maxQ11 = Math.Max(maxQ11, Mod_Math.Array_FindMaxABS(el.Q1g))
                        maxQ22 = Math.Max(maxQ22, Mod_Math.Array_FindMaxABS(el.Q2g))
                        maxN11 = Math.Max(maxN11, Mod_Math.Array_FindMaxABS(el.S11g))
                        maxN22 = Math.Max(maxN22, Mod_Math.Array_FindMaxABS(el.S22g))
                    Next
                    For Each nd As FEnode3D In wall.slabNodes
                        ' Displacements are taken as magnitudes, so ux values of -0.03 and 0.02 in
                        ' different stages give maxDx = 0.03.
                        maxDx = Math.Max(maxDx, Math.Abs(nd.ux))
                        maxDy = Math.Max(maxDy, Math.Abs(nd.uy))
                        maxDz = Math.Max(maxDz, Math.Abs(nd.uz))
                    Next
                Next
            End If
        Next

        ' Without this reload the last calculated stage would remain in the walls. If the
        ' displayed stage has no calculation, that last stage stays loaded.
        If IsCalculated(currentStage) Then
            importDisplacement(currentStage)
            For Each wall As FEslab3D In walls
                wall.Import(currentStage)
            Next
        End If

        ' The label reports the first stage without a calculation. With flags {T,T,F,T}, lastStage
        ' becomes 0, then 1, then 2, and the loop exits, giving "Calculated to stage 2" even
        ' though stage 3 is part of the envelope.
        Dim col As Integer = 1
        Dim lastIndex As Integer = IsCalculated.GetUpperBound(0)
        Dim lastStage As Integer = -1
        For istage = 0 To lastIndex
            If Not IsCalculated(istage) Then
                lastStage = istage
                Exit For
            End If
            lastStage = istage
        Next
        ' Both tests are needed because lastStage also equals lastIndex when only the final stage
        ' is uncalculated. With {T,T,F}, lastStage = 2 = lastIndex but the flag is false, so the
        ' text is "Calculated to stage 2".
        If lastStage = lastIndex AndAlso IsCalculated(lastIndex) Then
            tbl(0, col) = "All stages calculated"
        Else
            tbl(0, col) = "Calculated to stage " & CStr(lastStage)
        End If
        ' Moments are rounded to RoundM digits, forces to one more digit than RoundF, and
        ' displacements to RoundDX digits. CStr then formats the number with the current culture.
        tbl(1, col) = CStr(Math.Round(maxM11, MyI.RoundM))
        tbl(2, col) = CStr(Math.Round(maxM22, MyI.RoundM))
        tbl(3, col) = CStr(Math.Round(maxQ11, MyI.RoundF + 1))
        tbl(4, col) = CStr(Math.Round(maxQ22, MyI.RoundF + 1))
        tbl(5, col) = CStr(Math.Round(maxN11, MyI.RoundF + 1))
        tbl(6, col) = CStr(Math.Round(maxN22, MyI.RoundF + 1))
        tbl(7, col) = CStr(Math.Round(maxDx, MyI.RoundDX))
        tbl(8, col) = CStr(Math.Round(maxDy, MyI.RoundDX))
        tbl(9, col) = CStr(Math.Round(maxDz, MyI.RoundDX))
        Return tbl
    End Function

    Public Function GenerateWallSummaryTableStageTable(ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)
        Dim nSt As Integer = IsCalculated.GetUpperBound(0)
        ' With nSt as the upper bound there are nSt + 1 stages, and col is incremented before each
        ' one, so stage istage lands in column istage + 1.
        Dim tbl(9, 1 + nSt) As String
        tbl(0, 0) = "Status"
        Dim unitMoment As String = " (" & MyI.UnitM & "/" & MyI.UnitL & ")"
        Dim unitForce As String = " (" & MyI.UnitF & "/" & MyI.UnitL & ")"
        tbl(1, 0) = "M11" & unitMoment
        tbl(2, 0) = "M22" & unitMoment
        tbl(3, 0) = "Q11" & unitForce
        tbl(4, 0) = "Q22" & unitForce
        tbl(5, 0) = "N11" & unitForce
        tbl(6, 0) = "N22" & unitForce
        tbl(7, 0) = "dx (" & MyI.UnitD & ")"
        tbl(8, 0) = "dy (" & MyI.UnitD & ")"
        tbl(9, 0) = "dz (" & MyI.UnitD & ")"

        Dim col As Integer = 0
        Dim maxM11, maxM22, maxQ11, maxQ22, maxN11, maxN22, maxDx, maxDy, maxDz As Double
        For istage = 0 To nSt
            col += 1
            If IsCalculated(istage) Then
                ' Unlike the envelope table, the maxima are cleared for each stage so that each
                ' column holds that stage's values only.
                maxM11 = 0
                maxM22 = 0
                maxQ11 = 0
                maxQ22 = 0
                maxN11 = 0
                maxN22 = 0
                maxDx = 0
                maxDy = 0
                maxDz = 0
                importDisplacement(istage)
                For Each wall As FEslab3D In walls
                    wall.Import(istage)
                    For Each el As FElinearTriangle3D In wall.slabElements
                        maxM11 = Math.Max(maxM11, Mod_Math.Array_FindMaxABS(el.M11g))
                        maxM22 = Math.Max(maxM22, Mod_Math.Array_FindMaxABS(el.M22g))
                        maxQ11 = Math.Max(maxQ11, Mod_Math.Array_FindMaxABS(el.Q1g))
                        maxQ22 = Math.Max(maxQ22, Mod_Math.Array_FindMaxABS(el.Q2g))
                        maxN11 = Math.Max(maxN11, Mod_Math.Array_FindMaxABS(el.S11g))
                        maxN22 = Math.Max(maxN22, Mod_Math.Array_FindMaxABS(el.S22g))
                    Next
                    For Each nd As FEnode3D In wall.slabNodes
                        maxDx = Math.Max(maxDx, Math.Abs(nd.ux))
                        maxDy = Math.Max(maxDy, Math.Abs(nd.uy))
                        maxDz = Math.Max(maxDz, Math.Abs(nd.uz))
                    Next
                Next
                tbl(0, col) = "Calculated"
                tbl(1, col) = CStr(Math.Round(maxM11, MyI.RoundM))
                tbl(2, col) = CStr(Math.Round(maxM22, MyI.RoundM))
                tbl(3, col) = CStr(Math.Round(maxQ11, MyI.RoundF + 1))
                tbl(4, col) = CStr(Math.Round(maxQ22, MyI.RoundF + 1))
                tbl(5, col) = CStr(Math.Round(maxN11, MyI.RoundF + 1))
                tbl(6, col) = CStr(Math.Round(maxN22, MyI.RoundF + 1))
                tbl(7, col) = CStr(Math.Round(maxDx, MyI.RoundDX))
                tbl(8, col) = CStr(Math.Round(maxDy, MyI.RoundDX))
                tbl(9, col) = CStr(Math.Round(maxDz, MyI.RoundDX))
            Else
                ' Uncalculated stages still receive a status and a dash in every row, so no cell
                ' of the table is left Nothing.
                tbl(0, col) = "Not converged"
                tbl(1, col) = "-"
                tbl(2, col) = "-"
                tbl(3, col) = "-"
                tbl(4, col) = "-"
                tbl(5, col) = "-"
                tbl(6, col) = "-"
                tbl(7, col) = "-"
                tbl(8, col) = "-"
                tbl(9, col) = "-"
            End If
        Next

        ' This reloads the displayed stage for the same reason as in the envelope table, since the
        ' scan leaves the last calculated stage in the walls.
        Dim currentStage As Integer = MOD_3D_Project.Project3D.StageNumber
        If IsCalculated(currentStage) Then
            importDisplacement(currentStage)
            For Each wall As FEslab3D In walls
                wall.Import(currentStage)
            Next
        End If
        Return tbl
    End Function

    ''' <summary>
    ''' Runs the point lookup over testx, testy and testz for result codes 0, 2, 3, 5, 10 and 12,
    ''' and the returned arrays are not kept.
    ''' </summary>
    Public Sub GetTunnelResults(ByRef stg As Integer)
        GetTunnelResults(testx, testy, testz, 0)
        GetTunnelResults(testx, testy, testz, 2)
        GetTunnelResults(testx, testy, testz, 3)
        GetTunnelResults(testx, testy, testz, 5)
        GetTunnelResults(testx, testy, testz, 10)
        GetTunnelResults(testx, testy, testz, 12)
    End Sub

    ''' <summary>
    ''' For each point, the first lining in TunnelLinings whose withinperimeter is true supplies the
    ''' value, so with overlapping linings the earlier one wins. Points outside every lining stay 0.
    ''' yp and zp are indexed by xp's count, so they must be at least as long. An empty xp gives an
    ''' empty array.
    ''' </summary>
    Public Function GetTunnelResults(ByRef xp As List(Of Double), ByRef yp As List(Of Double), ByRef zp As List(Of Double), ByRef ResultType As Integer) As Double()
        Dim res(xp.Count - 1) As Double
        For i = 0 To xp.Count - 1
            For j = 0 To TunnelLinings.Count - 1
                If TunnelLinings(j).withinperimeter(xp(i), yp(i), zp(i)) Then
                    res(i) = TunnelLinings(j).getslabValue(ResultType, xp(i), yp(i), zp(i))
                    Exit For
                End If
            Next
        Next
        Return res
    End Function

    Friend Sub LoadDisplacementsForDamageAssesments()
        Dim nSt As Integer = IsCalculated.GetUpperBound(0)
        ' The results list is replaced before anything is read, so results from an earlier call do
        ' not accumulate.
        project.LineDisplacementResults = New List(Of MOD_LineResults3d.LineResults3d)
        SetDamageAssementResults(project, nSt)

        ' One set of copies is made with copyme, cast to FEquadTetrahedral3D, and shared by every
        ' stage and every reader below in place of soilElements. The cast throws if copyme returns
        ' another type.
        Dim soilCopy As New List(Of FEquadTetrahedral3D)
        For i = 0 To soilElements.Count - 1
            soilCopy.Add(CType(soilElements(i).copyme(), FEquadTetrahedral3D))
        Next

        For istage = 0 To nSt
            If IsCalculated(istage) Then
                ' The utility-line displacements are read before the line results for the same
                ' stage, and both receive the same copies.
                ReadSoilDisplacementsToUtilityLinesExternal(istage, soilCopy)
                ReadLineResults3D(istage, soilCopy)
                For Each bld As MOD_Buildings.Building In project.Buildings
                    ' Only buildings with DamageAnalysisMode of 3 or more are processed.
                    If bld.DamageAnalysisMode >= 3 Then
                        ' A building's IsActive array may be shorter than the stage count, and the
                        ' clamp makes later stages reuse the last flag. For example, with
                        ' IsActive(0..2) and istage = 5, iAct is 2.
                        Dim iAct As Integer = Math.Min(bld.IsActive.GetUpperBound(0), istage)
                        If bld.IsActive(iAct) Then
                            GetDdisplacement_BuildingWallResults(bld, istage, soilCopy)
                        End If
                    End If
                Next
                For Each es As MOD_ExtrudedStructure.ExtrudedStructure In project.ExtrudedStructures
                    ' Extruded structures index IsActive directly without a clamp. AndAlso means
                    ' IsActive is read only when the mode is 3 or more.
                    If es.DamageAnalysisMode >= 3 AndAlso es.IsActive(istage) Then
                        ' An exception for one structure is written to the trace output, and the
                        ' loop goes on with the next structure and the next stage.
                        Try
                            GetDdisplacement_ExtrudedStructureWallResults(es, istage, soilCopy)
                        Catch ex As Exception
                            System.Diagnostics.Trace.TraceError("Extruded structure wall results failed at stage " & CStr(istage) & ": " & ex.ToString())
                        End Try
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' An exception from one building is caught and dropped without any trace output, and the loop
    ''' continues with the next building.
    ''' </summary>
    Public Sub SetStrainsFEM3DallBuildings(ByRef L As List(Of MOD_Buildings.Building), ByRef IsCalc As Boolean())
        For Each b As MOD_Buildings.Building In L
            If b.DamageAnalysisMode >= 3 Then
                Try
                    SetupStrainsFEM3DfromBaseStage(b, IsCalc)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    Public Sub SetupStrainsFEM3DfromBaseStage(ByRef b As MOD_Buildings.Building, ByRef IsCalc As Boolean())
    End Sub

    ''' <summary>
    ''' Every other stage has the base stage's values subtracted element by element, and the base is
    ''' zeroed last. If the base were zeroed first, the other stages would subtract zero. For
    ''' example, MyDH with base (2,5) and a stage at (7,4) becomes (5,-1), and the base becomes
    ''' (0,0).
    ''' </summary>
    Public Sub ResetBuildingWallDisplacementsForBasestage(ByRef L As List(Of MOD_BuildingDamage.BuildingWallStageSettlement), ByRef iBase As Integer)
        For i = 0 To L.Count - 1
            If i <> iBase Then
                ' The bound comes from each stage's MyDH, and the same index is used for MyDX,
                ' MyDY, MyDZ and all the base arrays, so those arrays must be at least as long.
                For j = 0 To L(i).MyDH.GetUpperBound(0)
                    L(i).MyDH(j) += -L(iBase).MyDH(j)
                    L(i).MyDX(j) += -L(iBase).MyDX(j)
                    L(i).MyDY(j) += -L(iBase).MyDY(j)
                    L(i).MyDZ(j) += -L(iBase).MyDZ(j)
                Next
            End If
        Next
        For j = 0 To L(iBase).MyDH.GetUpperBound(0)
            ' Adding the negative of each value to itself sets the base stage's entries to 0.
            L(iBase).MyDH(j) += -L(iBase).MyDH(j)
            L(iBase).MyDX(j) += -L(iBase).MyDX(j)
            L(iBase).MyDY(j) += -L(iBase).MyDY(j)
            L(iBase).MyDZ(j) += -L(iBase).MyDZ(j)
        Next
    End Sub

    Public Sub SetDamageAssementResults(ByRef p3 As MOD_3D_Project.Project3D_Deep, ByRef nST As Integer)
    End Sub

    Public Sub ResetUtilityDisplacemenstForInitialStage(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef IsCalc As Boolean())
        Dim nSt As Integer = P3.MaxNumberOfStages()
        ' Each line result is matched to its utility line through TAG_OWNER, and results with no
        ' matching line are left unchanged.
        For Each lr As MOD_LineResults3d.LineResults3d In P3.LineDisplacementResults
            Dim line As MOD_SubwayAlignment.SubwayAlignment = MOD_SubwayAlignment.SubwayAlignment.ReturnFromTag(P3.UtilityLines, lr.TAG_OWNER)
            If line IsNot Nothing Then
                Dim iFirst As Integer = line.StageManager.GetFirstActiveStage(nSt)
                ' If there is no first active stage (negative index) or that stage has no
                ' calculation, the line's results are not rebased at all.
                If iFirst >= 0 AndAlso IsCalc(iFirst) Then
                    For istage = 0 To nSt
                        ' Only active, calculated stages other than the first are shifted, so
                        ' inactive or uncalculated stages keep their raw values.
                        If line.StageManager.IsActive(istage) AndAlso istage <> iFirst AndAlso IsCalc(istage) Then
                            For i = 0 To lr.RES(istage).RES.Count - 1
                                ' The first active stage's values are subtracted point by point.
                                ' For example, Z = -0.010 with a first stage of -0.004 becomes
                                ' -0.006. Dxy and Dxyz are shifted by subtraction, not recomputed
                                ' from the components. The first stage must hold at least as many
                                ' points as the stage being shifted.
                                lr.RES(istage).RES(i).Displacement.X += -lr.RES(iFirst).RES(i).Displacement.X
                                lr.RES(istage).RES(i).Displacement.Y += -lr.RES(iFirst).RES(i).Displacement.Y
                                lr.RES(istage).RES(i).Displacement.Z += -lr.RES(iFirst).RES(i).Displacement.Z
                                lr.RES(istage).RES(i).Dxy += -lr.RES(iFirst).RES(i).Dxy
                                lr.RES(istage).RES(i).Dxyz += -lr.RES(iFirst).RES(i).Dxyz
                            Next
                        End If
                    Next
                    ' The first stage is zeroed only after all other stages have used its values,
                    ' for the same ordering reason as in the building wall rebase.
                    lr.RES(iFirst).ResetDisplacementsToZero()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one line: the keyword, the index, the parameters and either "undrained" with Kw or
    ''' "drained" with no Kw. UnDrainedType 1 passes useSu = True and 0 passes False. Any other
    ''' undrained type writes nothing.
    ''' </summary>
    Public Shared Sub HandleBoundingSurfaceModel(i As Integer, id As Integer, outputfile As System.IO.StreamWriter, Kw As Double, ByRef mysoil As MODsoils.Soil)
        If mysoil.IsUndrained Then
            If mysoil.UnDrainedType = 1 Then
                outputfile.WriteLine("BoundingSurfaceOpt " & CStr(i) & " " & FormatBSParameters(mysoil, True, True) & " undrained " & CStr(Kw))
            ElseIf mysoil.UnDrainedType = 0 Then
                outputfile.WriteLine("BoundingSurfaceOpt " & CStr(i) & " " & FormatBSParameters(mysoil, True, False) & " undrained " & CStr(Kw))
            End If
        Else
            outputfile.WriteLine("BoundingSurfaceOpt " & CStr(i) & " " & FormatBSParameters(mysoil, False, False) & " drained ")
        End If
    End Sub

    ''' <summary>
    ''' Follows the same branching as the bounding-surface writer, with the NorSandOpt keyword and
    ''' FormatNSParameters.
    ''' </summary>
    Public Shared Sub HandleNorSandModel(i As Integer, id As Integer, outputfile As System.IO.StreamWriter, Kw As Double, ByRef mysoil As MODsoils.Soil)
        If mysoil.IsUndrained Then
            If mysoil.UnDrainedType = 1 Then
                outputfile.WriteLine("NorSandOpt " & CStr(i) & " " & FormatNSParameters(mysoil, True, True) & " undrained " & CStr(Kw))
            ElseIf mysoil.UnDrainedType = 0 Then
                outputfile.WriteLine("NorSandOpt " & CStr(i) & " " & FormatNSParameters(mysoil, True, False) & " undrained " & CStr(Kw))
            End If
        Else
            outputfile.WriteLine("NorSandOpt " & CStr(i) & " " & FormatNSParameters(mysoil, False, False) & " drained ")
        End If
    End Sub

    ''' <summary>
    ''' Follows the same branching again, with the CombinedBSNSOpt keyword and
    ''' FormatCombinedParameters.
    ''' </summary>
    Public Shared Sub HandleCombinedModel(i As Integer, id As Integer, outputfile As System.IO.StreamWriter, Kw As Double, ByRef mysoil As MODsoils.Soil)
        If mysoil.IsUndrained Then
            If mysoil.UnDrainedType = 1 Then
                outputfile.WriteLine("CombinedBSNSOpt " & CStr(i) & " " & FormatCombinedParameters(mysoil, True, True) & " undrained " & CStr(Kw))
            ElseIf mysoil.UnDrainedType = 0 Then
                outputfile.WriteLine("CombinedBSNSOpt " & CStr(i) & " " & FormatCombinedParameters(mysoil, True, False) & " undrained " & CStr(Kw))
            End If
        Else
            outputfile.WriteLine("CombinedBSNSOpt " & CStr(i) & " " & FormatCombinedParameters(mysoil, False, False) & " drained ")
        End If
    End Sub

    Public Shared Function FormatBSParameters(soil As MODsoils.Soil, isUndrained As Boolean, useSu As Boolean) As String
    End Function

    Public Shared Function FormatNSParameters(soil As MODsoils.Soil, isUndrained As Boolean, useSu As Boolean) As String
    End Function

    Public Shared Function FormatCombinedParameters(soil As MODsoils.Soil, isUndrained As Boolean, useSu As Boolean) As String
    End Function

    ''' <summary>
    ''' Holds an ordered list of FEslab3D items and links them to each other through their tags with
    ''' addSlabToSlabConnection.
    ''' </summary>
    Class FESlabCollection
        Public Items As List(Of FEslab3D)
        Public Sub New()
            Items = New List(Of FEslab3D)
        End Sub


        'SETS THE TAG OF EACH ITEM TO LINK TO THE NEXT ITEM IN THE LIST
        'if connect is true then connects the final element to the first element

        Public Sub AddConnectionsFromStartToClose(Optional ConnectEndToStart As Boolean = True, Optional StartItem As Integer = 0, Optional ExamineConnectionsToExisting As Boolean = False)

            ' The same type code 2 and the same values are used for every connection this method
            ' adds.
            Dim infdisp As Double = 90000000.0
            Dim iend As Integer = Items.Count - 1

            ' Chains each item to the next, starting at StartItem. With 4 items and StartItem 0
            ' this gives 0→1, 1→2 and 2→3, and closing then adds 3→0.
            For i = StartItem To Items.Count - 2
                Items(i).addSlabToSlabConnection(Items(i + 1).tag, 2, 90000000.0, 90000000.0, 90000000.0, infdisp, infdisp, infdisp)
            Next
            ' Closing always links to Items(0), even when StartItem is greater than 0. With an
            ' empty list, iend is -1 and this call throws.
            If ConnectEndToStart Then
                Items(iend).addSlabToSlabConnection(Items(0).tag, 2, 90000000.0, 90000000.0, 90000000.0, infdisp, infdisp, infdisp)
            End If

            'ADD EXTRA CONNECTIONS -> THE FIRST ITEM TO THOSE FOUND TO SHARE TWO POINT
            'AND THE LAST ITEM TO THOSE FOUND TO SHARE TWO NODES
            'THIS IS IN CASE WE WANT TO UPDATE A PROFILE (FOR EXAMPLE IF WE HAVE INITIAL OUT OF PLANE
            'DISPLACEMENTS PRESCRIBED FOR SOME SEGMENTS, WE CAN UPDATE THE REST OF THE PROFILE FROM THAT)
            If ConnectEndToStart = False And ExamineConnectionsToExisting = False And StartItem > 0 Then
                ' When an open run is appended after existing items, its first and last items are
                ' also linked to any earlier item (0 to StartItem-1) that shares two nodes with
                ' them.
                Dim iFirst As Integer = StartItem
                Dim iLast As Integer = Items.Count - 1
                ' A run of one item is handled on its own so that the same item is not linked to
                ' the same neighbours twice.
                If iFirst = iLast Then
                    Dim ix As List(Of Integer) = FEslabConnectedIndexes(iFirst, 0, StartItem - 1)
                    For Each k As Integer In ix
                        Items(iFirst).addSlabToSlabConnection(Items(k).tag, 2, 90000000.0, 90000000.0, 90000000.0, infdisp, infdisp, infdisp)
                    Next
                Else
                    Dim ixFirst As List(Of Integer) = FEslabConnectedIndexes(iFirst, 0, StartItem - 1)
                    For Each k As Integer In ixFirst
                        Items(iFirst).addSlabToSlabConnection(Items(k).tag, 2, 90000000.0, 90000000.0, 90000000.0, infdisp, infdisp, infdisp)
                    Next
                    Dim ixLast As List(Of Integer) = FEslabConnectedIndexes(iLast, 0, StartItem - 1)
                    For Each k As Integer In ixLast
                        Items(iLast).addSlabToSlabConnection(Items(k).tag, 2, 90000000.0, 90000000.0, 90000000.0, infdisp, infdisp, infdisp)
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Counts the point pairs whose x and y agree after rounding to 6 decimals; z is ignored.
        ''' The result is true only for exactly 2 matches, so 3 or more shared points give False,
        ''' and repeated coordinates are counted once per pair.
        ''' </summary>
        Public Function FEslabsShareTwoNodes(ByRef o1 As FEslab3D, ByRef o2 As FEslab3D) As Boolean


            Dim Count As Integer = 0
            Dim RoundVal As Integer = 6
            For i = 0 To o1.xp.GetUpperBound(0)
                For j = 0 To o2.xp.GetUpperBound(0)
                    If Math.Round(o1.xp(i), RoundVal) = Math.Round(o2.xp(j), RoundVal) Then
                        If Math.Round(o1.yp(i), RoundVal) = Math.Round(o2.yp(j), RoundVal) Then
                            Count = Count + 1
                        End If
                    End If
                Next
            Next
            If Count = 2 Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Scans indexes i1 to i2 inclusive, skips iSL1 itself, and returns the matches in index
        ''' order. When i2 is less than i1 the list is empty.
        ''' </summary>
        Public Function FEslabConnectedIndexes(ByRef iSL1 As Integer, ByRef i1 As Integer, ByRef i2 As Integer) As List(Of Integer)

            Dim ix As New List(Of Integer)
            For i = i1 To i2
                If iSL1 <> i Then
                    If FEslabsShareTwoNodes(Items(iSL1), Items(i)) Then
                        ix.Add(i)
                    End If
                End If

            Next
            Return ix
        End Function
        ''' <summary>
        ''' Links item i to the item at the same index in r, so r must have at least as many items.
        ''' This method uses 1000 for the last three values instead of 90000000.0.
        ''' </summary>
        Public Sub AddConnectionsToNextRing(ByRef r As FESlabCollection)

            Dim infdisp As Double = 1000
            For i = 0 To Items.Count - 1
                Items(i).addSlabToSlabConnection(r.Items(i).tag, 2, 90000000.0, 90000000.0, 90000000.0, infdisp, infdisp, infdisp)
            Next
        End Sub

    End Class

End Class
