' Turns the 3D finite-element results of a calculated stage into values that the project objects
' and result sets can use. Soil displacements are read from per-stage text files, added up stage
' by stage and written onto element nodes. Interpolation at arbitrary points is done by a linear
' search for the first soil element that contains each point. Stress and displacement imports run
' for each structural component, and building and extruded-structure wall settlements are filled
' at their base elevation. A separate pair of routines sizes per-stage result arrays and then
' parses one stage into the support, wall and pile result classes.
Imports MathNet.Numerics
Imports DeepEx
Imports DeepEx.FEM3D
Imports DeepEx.Solver2D
Imports MOD_3D_Project
Imports MOD_BuildingDamage
Imports MOD_WallPerimeters
Imports MOD_Buildings
Imports MOD_ExtrudedStructure

Imports System.Numerics.Complex
Imports System.Windows.Forms.PropertyGridInternal
Imports csxFEM.ModLoad2D
Imports DeepEx.ModGlobal
Imports DeepEx.Mod_Reinforcement
Imports DeepEx.Geometry
Imports DeepEx.SoilSoftware
Imports DeepEx.Mod_SoilauFEM
Imports DeepEx.FEM3D.FEgenericBeam3D
Imports DeepEx.ModBeam
Imports MOD_RC_Slab
Imports MOD_LineResults3d

Imports HelixPile.ModGlobal_HelixPile
Imports MOD_FE_Load3D
Imports MOD_Loads
Imports MOD_polygons
Imports DeepEx.MOD_StringOps
Imports MOD_ConcentratedLoads


Partial Friend Class systematicFEMmodel3D



#Region "Results"
    ''' <summary>
    ''' Adds up soil displacements over stages 0 to stageId and copies the running totals onto all
    ''' ten nodes of each element in sl. The nodes end up holding the totals of the last stage
    ''' processed. The loop stops at the first stage that is not calculated. A missing result file
    ''' leaves the sub at once, so the nodes keep the previous stage's values.
    ''' </summary>
    Friend Sub ReadSoilDisplacementsToUtilityLinesExternal(ByRef stageId As Integer, ByRef sl As List(Of FEquadTetrahedral3D))

        Dim dx(soilNodes.Count - 1) As Double
        Dim dy(soilNodes.Count - 1) As Double
        Dim dz(soilNodes.Count - 1) As Double

        ' Worked example with no resets: if a node reads 0.01 in stage 0 and 0.02 in stage 1, its
        ' ux becomes 0.03·ConvLD after stage 1. If stage 0 resets, it becomes 0.02·ConvLD.
        For i = 0 To stageId
            If Not IsCalculated(i) Then Exit For
            ' Result files are numbered from 1, so stage i reads OUTdisp(i+1).txt.
            Dim dispResout As String = FEMsolutionsDirectory & "FEM3D\" & DSindex & "/results/OUTdisp" & (i + 1) & ".txt"

            If Not My.Computer.FileSystem.FileExists(dispResout) Then Exit Sub
            Dim myStream As New IO.StreamReader(dispResout)
            Dim st() As String
            For inode = 0 To soilNodes.Count - 1
                Try
                    ' One line per soil node, in node order, with the x, y and z values separated
                    ' by spaces or tabs. A short or missing line throws, and the Catch skips that
                    ' node for this stage.
                    st = myStream.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)


                    ' Only nodes with three degrees of freedom add to the totals. The test indexes
                    ' Nodes with the soil-node position.
                    If Nodes(inode).Ndof = 3 Then
                        ' The string fields are converted implicitly to Double and scaled by
                        ' ConvLD.
                        dx(inode) += st(0) * project.GeneralInfo.ConvLD
                        dy(inode) += st(1) * project.GeneralInfo.ConvLD
                        dz(inode) += st(2) * project.GeneralInfo.ConvLD
                    End If
                Catch ex As Exception

                End Try
            Next


            myStream.Close()

            For j = 0 To sl.Count - 1
                ' Node ids are 1-based while the accumulator arrays are 0-based, hence id - 1.
                sl(j).N1.ux = dx(sl(j).N1.id - 1) : sl(j).N1.uy = dy(sl(j).N1.id - 1) : sl(j).N1.uz = dz(sl(j).N1.id - 1)
                sl(j).N2.ux = dx(sl(j).N2.id - 1) : sl(j).N2.uy = dy(sl(j).N2.id - 1) : sl(j).N2.uz = dz(sl(j).N2.id - 1)
                sl(j).N3.ux = dx(sl(j).N3.id - 1) : sl(j).N3.uy = dy(sl(j).N3.id - 1) : sl(j).N3.uz = dz(sl(j).N3.id - 1)
                sl(j).N4.ux = dx(sl(j).N4.id - 1) : sl(j).N4.uy = dy(sl(j).N4.id - 1) : sl(j).N4.uz = dz(sl(j).N4.id - 1)
                sl(j).N5.ux = dx(sl(j).N5.id - 1) : sl(j).N5.uy = dy(sl(j).N5.id - 1) : sl(j).N5.uz = dz(sl(j).N5.id - 1)
                sl(j).N6.ux = dx(sl(j).N6.id - 1) : sl(j).N6.uy = dy(sl(j).N6.id - 1) : sl(j).N6.uz = dz(sl(j).N6.id - 1)
                sl(j).N7.ux = dx(sl(j).N7.id - 1) : sl(j).N7.uy = dy(sl(j).N7.id - 1) : sl(j).N7.uz = dz(sl(j).N7.id - 1)
                sl(j).N8.ux = dx(sl(j).N8.id - 1) : sl(j).N8.uy = dy(sl(j).N8.id - 1) : sl(j).N8.uz = dz(sl(j).N8.id - 1)
                sl(j).N9.ux = dx(sl(j).N9.id - 1) : sl(j).N9.uy = dy(sl(j).N9.id - 1) : sl(j).N9.uz = dz(sl(j).N9.id - 1)
                sl(j).N10.ux = dx(sl(j).N10.id - 1) : sl(j).N10.uy = dy(sl(j).N10.id - 1) : sl(j).N10.uz = dz(sl(j).N10.id - 1)

            Next

            ' Zeroing happens after the copy, so a resetting stage still shows its own totals, and
            ' the following stage starts again from zero.
            If project.FEM3d_stageproperties(i).FE_resetdisps Then
                For id = 0 To soilNodes.Count - 1
                    dx(id) = 0 : dy(id) = 0 : dz(id) = 0
                Next
            End If

        Next
    End Sub


    ''' <summary>
    ''' Imports all results for one stage: displacements, soil yield and stresses first, then each
    ''' structural component, line results and damage-assessment displacements. Beam and shell
    ''' aggregation runs even when the stage is not calculated.
    ''' </summary>
    Friend Sub readResultsDyna(ByRef stgID As String, ByRef tid As Integer)
        Dim dshift As Integer = 0
        ' With IgnoreGF_localProperties set, every file-based import reads the stage one below
        ' stgID. IsCalculated and the damage-assessment steps still use the unshifted stgID.
        If IgnoreGF_localProperties Then dshift = 1

        importDisplacement(stgID - dshift)
        importsoilDisplacement(stgID - dshift)
        importSoilYielded(stgID - dshift)


        ' The array is sized 0..NumberofElements by 0..33. readStress fills it once, and every
        ' Import below reads from the same array.
        Dim STRESSES_NODE(NumberofElements, 33) As Double
        readStress(STRESSES_NODE, stgID - dshift)

        importsoilStress(STRESSES_NODE, stgID - dshift)

        If IsCalculated(stgID) Then
            For ie = 0 To walls.Count - 1
                walls(ie).Import(STRESSES_NODE, stgID - dshift)
            Next

            For ie = 0 To walers.Count - 1
                walers(ie).Import(STRESSES_NODE, stgID - dshift)
            Next
            For ie = 0 To struts.Count - 1
                struts(ie).Import(STRESSES_NODE, stgID - dshift)
            Next
            For ie = 0 To slabs.Count - 1
                slabs(ie).Import(STRESSES_NODE, stgID - dshift)
            Next
            For ie = 0 To Anchors.Count - 1
                Anchors(ie).Import(STRESSES_NODE, stgID - dshift)
            Next
            For ie = 0 To Tiebacks.Count - 1
                Tiebacks(ie).Import(STRESSES_NODE, stgID - dshift)
            Next

            '' Import Wallpiles
            For ie = 0 To Wallpiles.Count - 1
                Wallpiles(ie).Import(STRESSES_NODE, stgID - dshift)
            Next

            For ie = 0 To foundations.Count - 1
                foundations(ie).Import(STRESSES_NODE, stgID - dshift)
            Next

            For ie = 0 To piles.Count - 1
                piles(ie).Import(STRESSES_NODE, stgID - dshift)
            Next

            For ie = 0 To TunnelLinings.Count - 1
                TunnelLinings(ie).Import(STRESSES_NODE, stgID - dshift)
            Next

            '' Import Bolts
            For ie = 0 To Bolts.Count - 1
                Bolts(ie).Import(STRESSES_NODE, stgID - dshift)
            Next


            '' Import Buildings
            For ie = 0 To buildings.Count - 1
                buildings(ie).Import(STRESSES_NODE, stgID - dshift)
            Next


            ReadLineResults3D(stgID, soilElements)

            '====GETANALYSIS================
            For Each b As Building In project.Buildings
                If b.DamageAnalysisMode >= 3 Then
                    ' The stage index is clamped to the upper bound of IsActive, so stages past
                    ' the array use the building's last entry.
                    If b.IsActive(Math.Min(b.IsActive.GetUpperBound(0), CInt(stgID))) Then
                        GetDdisplacement_BuildingWallResults(b, stgID, soilElements)
                    End If
                End If
            Next

            '====GETANALYSIS EXTRUDED  ================
            For Each b As ExtrudedStructure In project.ExtrudedStructures
                If b.DamageAnalysisMode >= 3 Then
                    ' Unlike buildings, the stage index here is not clamped.
                    If b.IsActive(stgID) Then
                        ' A failure on one extruded structure is written to the trace output so
                        ' the rest are still processed.
                        Try
                            GetDdisplacement_ExtrudedStructureWallResults(b, stgID, soilElements)
                        Catch ex As Exception
                            System.Diagnostics.Trace.TraceError("Extruded structure wall results failed at stage " & CStr(stgID) & ": " & ex.ToString())
                        End Try
                    End If
                End If
            Next

        End If

        AggragateBeamResults()
        AggragateShellResults()

    End Sub


    ''' <summary>
    ''' Returns the value interpolated in the first soil element that contains the point. The
    ''' function returns 0 when no element contains it, which cannot be told apart from a true zero
    ''' result.
    ''' </summary>
    Public Function GetResultAtSoil(ByRef ResIndex As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double
        For i = 0 To soilElements.Count - 1
            If soilElements(i).IsWithin(x, y, z) Then
                GetResultAtSoil = soilElements(i).InterpolateValue(ResIndex, x, y, z)
                Exit Function
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Points outside every soil element are skipped, so the list can be shorter than ListofPoint
    ''' and its positions may not match the input.
    ''' </summary>
    Public Function GetResultAtSoil_ListofPoints(ByRef ResIndex As Integer, ByRef ListofPoint As List(Of FEnode3D)) As List(Of Double)
        Dim OUT As New List(Of Double)
        For Each p As FEnode3D In ListofPoint
            For i = 0 To soilElements.Count - 1
                If soilElements(i).IsWithin(p.x, p.y, p.z) Then
                    OUT.Add(soilElements(i).InterpolateValue(ResIndex, p.x, p.y, p.z))
                    Exit For

                End If
            Next
        Next
        Return OUT
    End Function

    ''' <summary>
    ''' Same search as above, but for displacements. The vertical component is negated when copied
    ''' into the result, and points outside every element are dropped.
    ''' </summary>
    Public Function GetDisplacementAtSoil_ListofPoints(ByRef ListofPoint As List(Of FEnode3D)) As List(Of Node3D)
        Dim OUT As New List(Of Node3D)

        For Each p As FEnode3D In ListofPoint
            For i = 0 To soilElements.Count - 1
                If soilElements(i).IsWithin(p.x, p.y, p.z) Then
                    Dim ds = soilElements(i).InterpolateDisplacement3D(p.x, p.y, p.z)
                    ' Z holds -ds(2): a solver value of -0.005 is stored as 0.005.
                    Dim d As New Node3D With {.X = ds(0), .Y = ds(1), .Z = -ds(2)}
                    OUT.Add(d)

                    Exit For
                End If
            Next
        Next
        Return OUT
    End Function

    ''' <summary>
    ''' Overload for Node3D input, with the same search, Z sign flip and dropping of points not
    ''' found.
    ''' </summary>
    Public Function GetDisplacementAtSoil_ListofPoints(ByRef ListofPoint As List(Of Node3D)) As List(Of Node3D)
        Dim OUT As New List(Of Node3D)
        For Each p As Node3D In ListofPoint
            For i = 0 To soilElements.Count - 1
                If soilElements(i).IsWithin(p.X, p.Y, p.Z) Then
                    Dim ds = soilElements(i).InterpolateDisplacement3D(p.X, p.Y, p.Z)

                    Dim d As New Node3D With {.X = ds(0), .Y = ds(1), .Z = -ds(2)}
                    OUT.Add(d)

                    Exit For
                End If
            Next
        Next
        Return OUT
    End Function

    ''' <summary>
    ''' Fills each result in place. Points outside every soil element keep whatever values they
    ''' already had.
    ''' </summary>
    Public Sub GetDisplacementAtSoil_NodeResult3Dset(ByRef ListofPoint As NodeResult3DSET)
        For Each p As NodeResult3d In ListofPoint.RES
            For i = 0 To soilElements.Count - 1
                If soilElements(i).IsWithin(p.POS.X, p.POS.Y, p.POS.Z) Then
                    Dim ds = soilElements(i).InterpolateDisplacement3D(p.POS.X, p.POS.Y, p.POS.Z)
                    p.Displacement = New Node3D With {.X = ds(0), .Y = ds(1), .Z = -ds(2)}
                    ' Dxy is the horizontal magnitude and Dxyz the total. For example, X=3, Y=4,
                    ' Z=-12 gives Dxy=5 and Dxyz=13.
                    p.Dxy = Math.Sqrt(Math.Pow(p.Displacement.X, 2) + Math.Pow(p.Displacement.Y, 2))
                    p.Dxyz = Math.Sqrt(Math.Pow(p.Dxy, 2) + Math.Pow(p.Displacement.Z, 2))
                    ' With no horizontal movement there is no direction to compute, so DIR keeps
                    ' its previous value.
                    If p.Dxy = 0 Then Exit For

                    p.DIR = Mod_Math.FindAnglefromX(p.Displacement.X, p.Displacement.Y, 0, 0)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same as the overload above, but searches the element list passed in instead of soilElements.
    ''' </summary>
    Public Sub GetDisplacementAtSoil_NodeResult3Dset(ByRef ListofPoint As NodeResult3DSET, ByRef SL As List(Of FEquadTetrahedral3D))
        For Each p As NodeResult3d In ListofPoint.RES
            For i = 0 To SL.Count - 1
                If SL(i).IsWithin(p.POS.X, p.POS.Y, p.POS.Z) Then
                    Dim ds = SL(i).InterpolateDisplacement3D(p.POS.X, p.POS.Y, p.POS.Z)
                    p.Displacement = New Node3D With {.X = ds(0), .Y = ds(1), .Z = -ds(2)}
                    p.Dxy = Math.Sqrt(Math.Pow(p.Displacement.X, 2) + Math.Pow(p.Displacement.Y, 2))
                    p.Dxyz = Math.Sqrt(Math.Pow(p.Dxy, 2) + Math.Pow(p.Displacement.Z, 2))
                    If p.Dxy = 0 Then Exit For

                    p.DIR = Mod_Math.FindAnglefromX(p.Displacement.X, p.Displacement.Y, 0, 0)
                    Exit For
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Samples soil displacement under every wall of the building at its base elevation for one
    ''' stage. The last element hit is shared across all walls, so each search can start from the
    ''' previous point's element. Walls whose results have no entry for stgID are skipped.
    ''' </summary>
    Public Sub GetDdisplacement_BuildingWallResults(ByRef b As Building, ByRef stgID As Integer, ByRef SL As List(Of FEquadTetrahedral3D))
        Dim baseZ = b.GetBaseElevation()
        Dim lastFoundElementIndex As Integer = -1
        Dim lastFoundElement As FEquadTetrahedral3D = Nothing
        For Each wres As BuildingWallSettlementResults In b.WallDamageResults
            If stgID <= wres.RES.Count - 1 Then GetDisplacementAtSoil_WallDamageStageResults(wres.RES(stgID), baseZ, lastFoundElement, lastFoundElementIndex, wres, SL)
        Next
    End Sub
    ''' <summary>
    ''' Needs at least two wall points (nper &gt; 0). Each point is first tested against the cached
    ''' element, and the full list is searched only when that misses. A point outside every element
    ''' leaves its MyDX, MyDY, MyDZ and MyDH entries unchanged.
    ''' </summary>
    Public Sub GetDisplacementAtSoil_WallDamageStageResults(ByRef res As BuildingWallStageSettlement, ByRef z As Double, ByRef lastFoundElement As FEquadTetrahedral3D,
                                                            ByRef lastFoundElementIndex As Integer, ByRef rbase As BuildingWallSettlementResults,
                                                            ByRef SL As List(Of FEquadTetrahedral3D))
        If rbase.MyPT IsNot Nothing Then
            Dim nper As Integer = rbase.MyPT.GetUpperBound(0)

            If nper > 0 Then
                ' The wall direction runs from the first to the last point, and intermediate
                ' points do not affect it.
                Dim angle As Double = FindAnglefromX(rbase.MyPT(0), rbase.MyPT(nper))
                Dim convDX As Double = project.GeneralInfo.ConvDX


                For i = 0 To rbase.MyPT.GetUpperBound(0)
                    If Not lastFoundElement Is Nothing AndAlso lastFoundElement.IsWithin(rbase.MyPT(i).X, rbase.MyPT(i).Y, z) Then
                        Dim ds() = lastFoundElement.InterpolateDisplacement3D(rbase.MyPT(i).X, rbase.MyPT(i).Y, z)
                        ' Values are scaled by ConvDX, and Z is negated as in the other
                        ' displacement lookups.
                        res.MyDX(i) = ds(0) * convDX
                        res.MyDY(i) = ds(1) * convDX
                        res.MyDZ(i) = -ds(2) * convDX
                        ' MyDH is the horizontal displacement projected on the wall direction. At
                        ' angle 0 it equals MyDX, and at 90° it equals MyDY.
                        res.MyDH(i) = res.MyDX(i) * Math.Cos(angle) + res.MyDY(i) * Math.Sin(angle)
                    Else
                        For j = 0 To SL.Count - 1
                            If SL(j).IsWithin(rbase.MyPT(i).X, rbase.MyPT(i).Y, z) Then
                                lastFoundElementIndex = j
                                lastFoundElement = SL(j)
                                Dim ds() = SL(j).InterpolateDisplacement3D(rbase.MyPT(i).X, rbase.MyPT(i).Y, z)
                                res.MyDX(i) = ds(0) * convDX
                                res.MyDY(i) = ds(1) * convDX
                                res.MyDZ(i) = -ds(2) * convDX
                                res.MyDH(i) = res.MyDX(i) * Math.Cos(angle) + res.MyDY(i) * Math.Sin(angle)

                                Exit For
                            End If
                        Next
                    End If

                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same sampling as for buildings, with the base elevation taken from ReturnBaseNodeZ.
    ''' </summary>
    Public Sub GetDdisplacement_ExtrudedStructureWallResults(ByRef b As ExtrudedStructure, ByRef stgID As Integer, ByRef SL As List(Of FEquadTetrahedral3D))
        Dim baseZ = b.ReturnBaseNodeZ()
        Dim lastFoundElementIndex As Integer = -1
        Dim lastFoundElement As FEquadTetrahedral3D = Nothing
        For Each wres As BuildingWallSettlementResults In b.WallDamageResults
            If stgID <= wres.RES.Count - 1 Then GetDisplacementAtSoil_WallDamageStageResults(wres.RES(stgID), baseZ, lastFoundElement, lastFoundElementIndex, wres, SL)
        Next
    End Sub

#End Region


    ''' <summary>
    ''' Resets wale segments and sizes every per-stage result store for walls, struts, support
    ''' elements, footing piles, building piles and damage assessment, using Nstages.
    ''' </summary>
    Public Sub prepareFor_Parse_DKClasses()
        For i = 0 To project.WaleSegments.Count - 1
            project.WaleSegments(i).ResetForFEM(project, i)
        Next

        For ws = 0 To project.WallResultsFEM3D_STR.Count - 1
            For sg = 0 To project.WallResultsFEM3D_STR(ws).RES.Count - 1

                For pr = 0 To project.WallResultsFEM3D_STR(ws).RES(sg).RES.Count - 1
                    ' Walls not using the continuous model take one slot per node of their FEM
                    ' beam (the count passed is the last node index). Continuous walls get a fixed
                    ' size of 30.
                    If Not UseContinuousWallModelForWallSegment(project.WallPerimeters(project.WallResultsFEM3D_STR(ws).WallPerimeterIndex).SEGS(sg), project.WallPerimeters(project.WallResultsFEM3D_STR(ws).WallPerimeterIndex)) Then
                        Dim beamT As String = project.WallResultsFEM3D_STR(ws).RES(sg).GetFEMtag(project.WallResultsFEM3D_STR(ws).WallPerimeterIndex, pr)
                        Dim beamC As FEgenericBeam3D = getComponent(beamT)
                        project.WallResultsFEM3D_STR(ws).RES(sg).RES(pr).RedimResults(Nstages, beamC.beamNodes.Count - 1)
                    Else
                        project.WallResultsFEM3D_STR(ws).RES(sg).RES(pr).RedimResults(Nstages, 30)
                    End If
                Next

            Next
        Next
        For i = 0 To project.Struts3D.Count - 1
            ' FEMres spans stages 0..Nstages, so it holds Nstages+1 entries.
            ReDim project.Struts3D(i).MySupport.FEMres(Nstages)
            Dim strut As FEgenericBeam3D = getComponent(project.Struts3D(i).Tag)
            For st = 0 To Nstages
                project.Struts3D(i).MySupport.FEMres(st) = New supportElement_FEMresults(project.GeneralInfo)

                ' Eleven result values are reserved per beam element of the strut.
                project.Struts3D(i).MySupport.FEMres(st).redimResults(strut.beamElements.Count * 11.0)
            Next
        Next

        Dim nres As Integer
        nres = Nstages
        ParseResizeDKsupportElementResults(nres)
        ParseResizeDKfootingPileResults(nres)
        ParseResizeDKBuildingFooringPileResults(nres)
        SetDamageAssementResults(project, nres)
    End Sub

    ''' <summary>
    ''' Parses one stage into the result classes in a fixed order: walls, walers, struts and anchors
    ''' first, then piles, footing piles and building piles.
    ''' </summary>
    Public Sub Parse_DkClasses(ByRef stg As Integer)
        ParseToBeamsnonContinuousWalls_DKclasses(stg)
        ParseToWalers_DKclasses(stg)
        ParseToStruts_DKclasses(stg)
        ParseToAnchors3D_DKclasses(stg)

        ' The maximum support reaction is computed from Struts3D and Anchors3D after their stage
        ' results have been parsed above.
        project.FmaxSupports = MOD_3D_ProjectDraw.ProjectPlanDraw.DrawPlan_MaxSupportReaction(project.Struts3D, project.Anchors3D)
        ParsePilesTo_DKsupportElementGroups(stg)
        ParseDKfootingPiles(project.Footings, stg)
        ParseBuildingPiles(project.Buildings, stg)
    End Sub
End Class
