' Reads per-stage result text files written by the 3D finite element solver from the FEM3D results
' folder of the current design section, and copies them onto the model's nodes and soil elements.
' Displacements are summed over the stage files that follow the last stage flagged to reset
' displacements. Stress, yield state, failure ratio, Lode angle and head are read from the
' requested stage's file only. Every file is read line by line in list order, so node and element
' lists must match the solver's output order, and a line that fails to parse is skipped. Stress
' import then loads water pressures, failure ratios and Lode angles, smooths stresses to nodes,
' updates the extremes and, for wet analyses, computes specific discharge from the heads just
' read.
Imports HelixPile.ModMain
Imports System.IO
Imports System.Math
Imports HelixPile.usefulTools


Partial Friend Class systematicFEMmodel3D



  Friend Sub importsoilDisplacement(ByRef stg As Integer)
    ' Leaving early keeps SoilResults and the element node displacements from the previous call.
    If IgnoreSoil Then Exit Sub 'dbg
    SoilResults.Dx.Clear()
    SoilResults.Dy.Clear()
    SoilResults.Dz.Clear()
    ' The lists are zeroed to soilNodes size so the += sums below start from zero, and so node-id
    ' lookups stay in range even when the stage is not calculated.
    For i = 0 To soilNodes.Count - 1
      SoilResults.Dx.Add(0.0)
      SoilResults.Dy.Add(0.0)
      SoilResults.Dz.Add(0.0)
    Next
    If IsCalculated(stg) Then
      Dim resetStage As Integer = 0
      ' resetStage ends one past the last flagged stage up to stg. With stg=4 and reset flags on
      ' stages 1 and 3, resetStage=4, so only OUTdisp5.txt is summed. If stage stg itself is
      ' flagged, the loop below is empty and all displacements stay zero.
      For istage1 = 0 To stg
        If project.FEM3d_stageproperties(istage1).FE_resetdisps Then resetStage = istage1 + 1
      Next
      For istage1 = resetStage To stg
        ' File numbers are one-based, so stage index istage1 reads OUTdisp(istage1+1).txt.
        Dim filePath As String = FEMsolutionsDirectory & "FEM3D\" & DSindex & "/results/OUTdisp" & istage1 + 1 & ".txt"
        ' A missing file ends the whole import, leaving partial sums from earlier stages and
        ' skipping the element copy and min/max update below.
        If Not My.Computer.FileSystem.FileExists(filePath) Then Exit Sub
        Dim sr As StreamReader = New StreamReader(filePath)
        For inode = 0 To soilNodes.Count - 1
          Try
            ' Each line gives at least three whitespace-separated values for the node at the same
            ' list position; the strings are converted implicitly when multiplied by ConvLD. A bad
            ' number, a short line or end of file throws, is swallowed, and adds nothing for that
            ' node.
            Dim ss() As String = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            SoilResults.Dx(inode) += ss(0) * project.GeneralInfo.ConvLD
            SoilResults.Dy(inode) += ss(1) * project.GeneralInfo.ConvLD
            SoilResults.Dz(inode) += ss(2) * project.GeneralInfo.ConvLD
          Catch ex As Exception
          End Try
        Next
        sr.Close()
      Next
      ' Copies the summed values onto all ten nodes of each element; node ids are one-based, so id
      ' k reads list index k-1.
      For iel = 0 To soilElements.Count - 1
        soilElements(iel).N1.ux = SoilResults.Dx(soilElements(iel).N1.id - 1)
        soilElements(iel).N1.uy = SoilResults.Dy(soilElements(iel).N1.id - 1)
        soilElements(iel).N1.uz = SoilResults.Dz(soilElements(iel).N1.id - 1)
        '
        soilElements(iel).N2.ux = SoilResults.Dx(soilElements(iel).N2.id - 1)
        soilElements(iel).N2.uy = SoilResults.Dy(soilElements(iel).N2.id - 1)
        soilElements(iel).N2.uz = SoilResults.Dz(soilElements(iel).N2.id - 1)
        '
        soilElements(iel).N3.ux = SoilResults.Dx(soilElements(iel).N3.id - 1)
        soilElements(iel).N3.uy = SoilResults.Dy(soilElements(iel).N3.id - 1)
        soilElements(iel).N3.uz = SoilResults.Dz(soilElements(iel).N3.id - 1)
        '
        soilElements(iel).N4.ux = SoilResults.Dx(soilElements(iel).N4.id - 1)
        soilElements(iel).N4.uy = SoilResults.Dy(soilElements(iel).N4.id - 1)
        soilElements(iel).N4.uz = SoilResults.Dz(soilElements(iel).N4.id - 1)
        '
        soilElements(iel).N5.ux = SoilResults.Dx(soilElements(iel).N5.id - 1)
        soilElements(iel).N5.uy = SoilResults.Dy(soilElements(iel).N5.id - 1)
        soilElements(iel).N5.uz = SoilResults.Dz(soilElements(iel).N5.id - 1)
        '
        soilElements(iel).N6.ux = SoilResults.Dx(soilElements(iel).N6.id - 1)
        soilElements(iel).N6.uy = SoilResults.Dy(soilElements(iel).N6.id - 1)
        soilElements(iel).N6.uz = SoilResults.Dz(soilElements(iel).N6.id - 1)
        '
        soilElements(iel).N7.ux = SoilResults.Dx(soilElements(iel).N7.id - 1)
        soilElements(iel).N7.uy = SoilResults.Dy(soilElements(iel).N7.id - 1)
        soilElements(iel).N7.uz = SoilResults.Dz(soilElements(iel).N7.id - 1)
        '
        soilElements(iel).N8.ux = SoilResults.Dx(soilElements(iel).N8.id - 1)
        soilElements(iel).N8.uy = SoilResults.Dy(soilElements(iel).N8.id - 1)
        soilElements(iel).N8.uz = SoilResults.Dz(soilElements(iel).N8.id - 1)
        '
        soilElements(iel).N9.ux = SoilResults.Dx(soilElements(iel).N9.id - 1)
        soilElements(iel).N9.uy = SoilResults.Dy(soilElements(iel).N9.id - 1)
        soilElements(iel).N9.uz = SoilResults.Dz(soilElements(iel).N9.id - 1)
        '
        soilElements(iel).N10.ux = SoilResults.Dx(soilElements(iel).N10.id - 1)
        soilElements(iel).N10.uy = SoilResults.Dy(soilElements(iel).N10.id - 1)
        soilElements(iel).N10.uz = SoilResults.Dz(soilElements(iel).N10.id - 1)
        '
      Next
      SoilResults.getDuMinMax()
    End If
  End Sub


  ' Note that dimensionless step reference (stg) may change if a reset stage is encountered,
  '  i.e. if an intermediate stage has only 'consolidate excess porepressure' activated
  Friend Sub importDisplacement(ByRef stg As Integer)
    ' With IgnoreGF_localProperties set, the calculated check looks one stage further and
    ' resetStage becomes -1. Summation then starts at OUTdisp0.txt and reset flags are ignored.
    Dim ResetStepIncrement As Integer = 0
    If IgnoreGF_localProperties Then ResetStepIncrement = 1
    ' Each node's clearDisp runs before the summation below, which only adds to the node's values.
    For i = 0 To Nodes.Count - 1            '' reset results. 
      Nodes(i).clearDisp()
    Next
    If IsCalculated(stg + ResetStepIncrement) Then
      Dim resetStage As Integer = 0 - ResetStepIncrement
      For istage1 = 0 To stg
        If IgnoreGF_localProperties Then Continue For
        If project.FEM3d_stageproperties(istage1).FE_resetdisps Then resetStage = istage1 + 1
      Next
      For istage = resetStage To stg
        Dim filePath As String = FEMsolutionsDirectory & "FEM3D\" & DSindex & "/results/OUTdisp" & istage + 1 & ".txt"
        If Not My.Computer.FileSystem.FileExists(filePath) Then Exit Sub
        Dim sr As StreamReader = New StreamReader(filePath)
        For inode = 0 To Nodes.Count - 1
          Try
            Dim ss() As String = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            ' The line layout follows Ndof: three translations, or three translations plus three
            ' rotations. Rotations are not scaled by ConvLD, and a node with any other Ndof
            ' consumes its line but takes nothing.
            If Nodes(inode).Ndof = 3 Then
              Nodes(inode).ux += ss(0) * project.GeneralInfo.ConvLD
              Nodes(inode).uy += ss(1) * project.GeneralInfo.ConvLD
              Nodes(inode).uz += ss(2) * project.GeneralInfo.ConvLD
            ElseIf Nodes(inode).Ndof = 6 Then
              Nodes(inode).ux += ss(0) * project.GeneralInfo.ConvLD
              Nodes(inode).uy += ss(1) * project.GeneralInfo.ConvLD
              Nodes(inode).uz += ss(2) * project.GeneralInfo.ConvLD
              Nodes(inode).rx += ss(3)
              Nodes(inode).ry += ss(4)
              Nodes(inode).rz += ss(5)
            End If
          Catch ex As Exception '  number format error when elements are failed
          End Try
        Next
        sr.Close()
      Next
      SoilResults.getDuMinMax()
    End If
  End Sub

  ''' <summary>
  ''' Unlike displacement import, there is no existence check here, so a missing OUTstate file
  ''' throws out of this method.
  ''' </summary>
  Friend Sub importSoilYielded(ByRef stg As String)
    If IgnoreSoil Then Exit Sub 'dbg
    If IsCalculated(stg) Then
      Dim filepath As String = FEMsolutionsDirectory & "FEM3D\" & DSindex & "/results/OUTstate" & stg + 1 & ".txt"
      Dim sr As New StreamReader(filepath)
      For iel = 0 To soilElements.Count - 1
        Try
          ' Field 0 is not used; fields 1 to 4 fill the four state slots. A line that fails keeps
          ' that element's previous state.
          Dim ss() As String = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
          soilElements(iel).state(0) = ss(1)
          soilElements(iel).state(1) = ss(2)
          soilElements(iel).state(2) = ss(3)
          soilElements(iel).state(3) = ss(4)
        Catch ex As Exception
        End Try
      Next
      sr.Close()
    End If
  End Sub

  Friend Sub importsoilStress(ByRef stg As String)
    SoilResults.clearStress(soilNodes.Count)
    If IsCalculated(stg) Then
      Dim filePath As String = FEMsolutionsDirectory & "FEM3D\" & DSindex & "/results/OUTstress" & stg + 1 & ".txt"
      Dim sr As StreamReader = New StreamReader(filePath)
      For iel = 0 To soilElements.Count - 1
        Try
          ' Field 0 is unused. Fields 1 to 24 hold six components (xx, yy, zz, xy, zx, yz) for
          ' each of four points, and fields 25 to 28 hold excess pore pressure. For example, igp=2
          ' reads Sxx from field 13 and Syz from field 18.
          Dim ss() As String = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
          For igp = 0 To 3
            soilElements(iel).Sxx(igp) = ss(6 * igp + 1)
            soilElements(iel).Syy(igp) = ss(6 * igp + 2)
            soilElements(iel).Szz(igp) = ss(6 * igp + 3)
            soilElements(iel).Sxy(igp) = ss(6 * igp + 4)
            soilElements(iel).Szx(igp) = ss(6 * igp + 5)
            soilElements(iel).Syz(igp) = ss(6 * igp + 6)
          Next
          For igp = 0 To 3
            soilElements(iel).Pexc(igp) = ss(6 * 4 + igp + 1)
          Next
        Catch ex As Exception
        End Try
      Next
      sr.Close()
      ' Water pressures, failure ratios and Lode angles are loaded before SmoothingStresses is
      ' called. Specific discharge comes last and reads SoilResults.Head, which only the
      ' steady-state confined water import fills.
      If Not DryAnalysis Then Call importWater(stg)
      Call importisoilFailureRatio(stg)
      Call importsoilLodeAngle(stg)
      ' The last argument is True when the stage has no water analysis.
      SoilResults.SmoothingStresses(soilNodes, soilElements, stg, project.FEM3d_stageproperties(stg).WaterAnalysis = FEwaterAnalysisType.NotActive)
      SoilResults.getStressMinMax()
      If Not DryAnalysis Then
        Call calculateSpecificDischarge(stg)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Takes in-memory stresses with the same column layout as a file line, column 0 unused. Unlike
  ''' the file version, it honours IgnoreSoil and does not compute specific discharge.
  ''' </summary>
  Friend Sub importsoilStress(ByRef stresses(,) As Double, ByRef stg As String)
    If IgnoreSoil Then Exit Sub 'dbg
    SoilResults.clearStress(soilNodes.Count)
    If IsCalculated(stg) Then
      For iel = 0 To soilElements.Count - 1
        For igp = 0 To 3
          soilElements(iel).Sxx(igp) = stresses(iel, 6 * igp + 1)
          soilElements(iel).Syy(igp) = stresses(iel, 6 * igp + 2)
          soilElements(iel).Szz(igp) = stresses(iel, 6 * igp + 3)
          soilElements(iel).Sxy(igp) = stresses(iel, 6 * igp + 4)
          soilElements(iel).Szx(igp) = stresses(iel, 6 * igp + 5)
          soilElements(iel).Syz(igp) = stresses(iel, 6 * igp + 6)
        Next
        For igp = 0 To 3
          soilElements(iel).Pexc(igp) = stresses(iel, 6 * 4 + igp + 1)
        Next
      Next
      If Not DryAnalysis Then Call importWater(stg)
      Call importisoilFailureRatio(stg)
      Call importsoilLodeAngle(stg)
      SoilResults.SmoothingStresses(soilNodes, soilElements, stg, project.FEM3d_stageproperties(stg).WaterAnalysis = FEwaterAnalysisType.NotActive)
      SoilResults.getStressMinMax()
    End If
  End Sub


  Friend Sub importisoilFailureRatio(ByRef stg As String)
    If IsCalculated(stg) Then
      Dim filePath As String = FEMsolutionsDirectory & "FEM3D\" & DSindex & "/results/OUTfailureRatio" & stg + 1 & ".txt"
      Dim sr As StreamReader = New StreamReader(filePath)
      For iel = 0 To soilElements.Count - 1
        Try
          Dim ss() As String = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
          ' If field 1 is not numeric, the element keeps its previous ratios; lines still map to
          ' elements by position.
          If IsNumeric(ss(1)) Then
            soilElements(iel).FailureRatio(0) = ss(1)
            soilElements(iel).FailureRatio(1) = ss(2)
            soilElements(iel).FailureRatio(2) = ss(3)
            soilElements(iel).FailureRatio(3) = ss(4)
          End If
        Catch ex As Exception
        End Try
      Next
      sr.Close()
    End If
  End Sub

  Friend Sub importsoilLodeAngle(ByRef stg As String)
    If IsCalculated(stg) Then
      Dim filePath As String = FEMsolutionsDirectory & "FEM3D\" & DSindex & "/results/OUTlodeAngle" & stg + 1 & ".txt"
      Dim sr As StreamReader = New StreamReader(filePath)
      For iel = 0 To soilElements.Count - 1
        Try
          Dim ss() As String = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
          ' Same rule as the failure ratio import: a non-numeric field 1 keeps the element's
          ' previous Lode angles.
          If IsNumeric(ss(1)) Then
            soilElements(iel).lodeAngle(0) = ss(1)
            soilElements(iel).lodeAngle(1) = ss(2)
            soilElements(iel).lodeAngle(2) = ss(3)
            soilElements(iel).lodeAngle(3) = ss(4)
          End If
        Catch ex As Exception
        End Try
      Next
      sr.Close()
    End If
  End Sub


  Friend Sub importWater(ByRef stg As String)
    ' Only two water analysis types are handled; any other type leaves pressures and heads as they
    ' were.
    If project.FEM3d_stageproperties(stg).WaterAnalysis = FEwaterAnalysisType.NotActive Then
      importWater_hydrostatic(stg)
    ElseIf project.FEM3d_stageproperties(stg).WaterAnalysis = FEwaterAnalysisType.SteadyState_confined Then
      importWater_SteadyStateConfined(stg) 'delta W
    End If
  End Sub
  Public Sub importWater_hydrostatic(ByRef stg As Integer)
    For iel = 0 To soilElements.Count - 1
      ' Inactive elements keep their earlier Psteady and Head values.
      If soilElements(iel).Active(stg) Then
        Dim P(3) As Double
        For jGp = 0 To 3
          Dim x As Double, y As Double, z As Double
          soilElements(iel).getXYZgp(jGp, x, y, z)
          Dim zw As Double = WaterSurfaces(stg).SurfaceElevationAtHorPoint(x, y, z)
          ' Pressure is depth below the water surface times the water unit weight, clamped to zero
          ' above the surface. For example, a point 2 m below zw with g·ConvG of 10 gets 20.
          P(jGp) = Max(0.0, (zw - z) * project.DesignSections(0).Staging(0).Water.g * project.GeneralInfo.ConvG)
          soilElements(iel).Psteady(jGp) = P(jGp)
          ' Above the surface P is zero, so the head equals the point's elevation z.
          soilElements(iel).Head(jGp) = P(jGp) / Rho_x_g + z
        Next
      End If
    Next
  End Sub

  ''' <summary>
  ''' Results here are stored per node in SoilResults, not per element. Pressure is not clamped:
  ''' head 5 at a node with z=7 gives -2·Rho_x_g.
  ''' </summary>
  Public Sub importWater_SteadyStateConfined(ByRef stg As Integer)
    ' read Head results and calculate Psteady. Save both Head and P.s.s. in node results (SoilResults.Head and SoilResults.Psteadystate)
    Dim filePath As String = FEMsolutionsDirectory & "FEM3D\" & DSindex & "/results/OUThead" & stg + 1 & ".txt"
    ' Without a head file, SoilResults.Head and Psteadystate keep their previous values.
    If My.Computer.FileSystem.FileExists(filePath) Then
      Dim sr As StreamReader = New StreamReader(filePath)
      For iNode = 0 To soilNodes.Count - 1
        Try
          Dim ss() As String = sr.ReadLine().Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
          SoilResults.Head(iNode) = ss(0)
          SoilResults.Psteadystate(iNode) = (SoilResults.Head(iNode) - soilNodes(iNode).z) * Rho_x_g
        Catch ex As Exception
        End Try
      Next
      sr.Close()
    End If
  End Sub


  Friend Sub calculateSpecificDischarge(ByRef stg As String)
    For Each el In soilElements
      If el.Active(stg) Then
        ' The ten nodal heads are gathered in N1 to N10 order, matching jnode in the
        ' shape-function derivative calls below.
        Dim Hj() As Double = {SoilResults.Head(el.N1.id - 1), SoilResults.Head(el.N2.id - 1), SoilResults.Head(el.N3.id - 1), SoilResults.Head(el.N4.id - 1), SoilResults.Head(el.N5.id - 1), SoilResults.Head(el.N6.id - 1), SoilResults.Head(el.N7.id - 1), SoilResults.Head(el.N8.id - 1), SoilResults.Head(el.N9.id - 1), SoilResults.Head(el.N10.id - 1)}
        For igp = 0 To 3
          Dim x As Double, y As Double, z As Double, Qx As Double, Qy As Double, Qz As Double
          el.getXYZgp(igp, x, y, z)
          ' Points above the water surface are skipped and keep their previous discharge values.
          If Not WaterSurfaces(stg).pointaboveSurface(x, y, z) Then
            Qx = 0.0 : Qy = 0.0 : Qz = 0.0
            For jnode = 0 To 9
              ' Darcy flow, q = -K·grad H: the head gradient comes from the shape-function
              ' derivatives, and each axis uses its own conductivity.
              Qx -= el.Kx * Hj(jnode) * el.getNx(jnode, igp)
              Qy -= el.Ky * Hj(jnode) * el.getNy(jnode, igp)
              Qz -= el.Kz * Hj(jnode) * el.getNz(jnode, igp)
            Next
            ' Qz is stored nowhere and only enters the magnitude Qabs.
            el.Qx(igp) = Qx
            el.Qy(igp) = Qy
            el.Qabs(igp) = Math.Sqrt(Qx ^ 2 + Qy ^ 2 + Qz ^ 2)
          End If
        Next
      End If
    Next
  End Sub



  Friend Sub AggragateBeamResults()
    ' The shared beamResults extremes are reset first; each structural collection then widens
    ' them.
    beamResults.resetMinMax()

    For i = 0 To walers.Count - 1
      walers(i).adjustMinMax(beamResults)
    Next
    For i = 0 To struts.Count - 1
      struts(i).adjustMinMax(beamResults)
    Next
    For i = 0 To Anchors.Count - 1
      Anchors(i).adjustMinMax(beamResults)
    Next
    For i = 0 To Tiebacks.Count - 1
      Tiebacks(i).adjustMinMax(beamResults)
    Next
    For i = 0 To Wallpiles.Count - 1
      Wallpiles(i).adjustMinMax(beamResults)
    Next
    For i = 0 To foundations.Count - 1
      ' Foundations and buildings take part in both beam and shell aggregation through separate
      ' beam and shell methods.
      foundations(i).adjustMinMaxbeams(beamResults)
    Next
    For i = 0 To piles.Count - 1
      piles(i).adjustMinMax(beamResults)
    Next
    For i = 0 To Bolts.Count - 1
      Bolts(i).adjustMinMax(beamResults)
    Next
    For i = 0 To buildings.Count - 1
      buildings(i).adjustMinMaxbeams(beamResults)
    Next
  End Sub

  Friend Sub AggragateShellResults()
    ' Same pattern as beam aggregation: reset the shared shell extremes, then let each
    ' shell-bearing collection widen them.
    ShellResultsCoordinator.resetMinMax()
    For i = 0 To walls.Count - 1
      walls(i).adjustMinMax(ShellResultsCoordinator)
    Next
    For i = 0 To slabs.Count - 1
      slabs(i).adjustMinMax(ShellResultsCoordinator)
    Next
    For i = 0 To foundations.Count - 1
      foundations(i).adjustMinMaxShells(ShellResultsCoordinator)
    Next
    For i = 0 To TunnelLinings.Count - 1
      TunnelLinings(i).adjustMinMax(ShellResultsCoordinator)
    Next
    For i = 0 To buildings.Count - 1
      buildings(i).adjustMinMaxShells(ShellResultsCoordinator)
    Next
  End Sub

  Friend Sub AggragateVolumeResults()
  End Sub

  ''' <summary>
  ''' For each line result set, takes stage stgID's set and fills displacements from the given soil
  ''' elements. A failure on one line is swallowed so the others still run, and the outer Try hides
  ''' a failure of the enumeration itself.
  ''' </summary>
  Friend Sub ReadLineResults3D(ByRef stgID As Integer, ByRef SL As List(Of FEquadTetrahedral3D))
    Try
      For Each L As LineResults3d In Project3D.LineDisplacementResults
        Try
          GetDisplacementAtSoil_NodeResult3Dset(L.RES(stgID), SL)
        Catch ex As Exception
        End Try
      Next
    Catch ex As Exception
    End Try
  End Sub


End Class
