' Writes a 3D OpenSees Tcl script for the soil model, launches the external FEMengine.exe on a
' model in a per-section folder, reads each stage's result files back and folds the per-stage
' extremes into global maxima and minima. RecordModel_OS emits commands in the order the
' interpreter needs: materials, nodes, fixities, elements, a gravity step, then one block per
' unloading stage. RunAnalysis blocks until the engine exits and turns its exit code into
' IsCalculated flags. readResults reads a stage's files and consults those flags, and
' PassGlobalResults is called with MyN = 0 first to reset the running extremes.
Imports System.IO
Partial Friend Class systematicFEMmodel3D

    Public Sub RecordModel_OS()
        Dim appName As String = FEMsolutionsDirectory + "FEM3D"
        CreateDeleteDirectory()
        Dim filePath As String = appName + "\model.tcl"
        Using file As StreamWriter = New StreamWriter(filePath)
            'model basicbuilder -ndm <NDM> -ndf <NDF>
            file.WriteLine("model BasicBuilder -ndm 3 -ndf 3 ")
            'Creating materials for soil (globally)
            For j As Integer = 1 To Me.project.Soils.Count - 1 'NO MATERIAL 0 NEEDED!
                file.WriteLine("nDMaterial ElasticIsotropic " + CStr(j) + " " + Convert.ToString(Me.project.Soils(j).E, System.Globalization.CultureInfo.InvariantCulture) + " " + Convert.ToString(Me.project.Soils(j).v, System.Globalization.CultureInfo.InvariantCulture))
            Next
            For i = 0 To Me.soilNodes.Count - 1
                'node $nodeTag $xCrd $yCrd $zCrd
                file.WriteLine("node " & CStr(Me.soilNodes(i).id) & " " & CStr(Me.soilNodes(i).x) & " " & CStr(Me.soilNodes(i).y) & " " & CStr(Me.soilNodes(i).z))
            Next
            ' Only 3-DOF nodes get fixities, and boundaries are found by exact equality with the
            ' box limits. A face node at x = boxXi with interior y above the base gets "1 0 0" (a
            ' roller in x). A vertical-edge node gets "1 1 0". Any node at z = boxZi is fully
            ' fixed. Interior nodes get no fix line.
            For i = 0 To Me.soilNodes.Count - 1
                ' fix $nodeTag  $dx $dy $dz
                If Me.soilNodes(i).Ndof = 3 Then
                    If Me.soilNodes(i).x = boxXi Or Me.soilNodes(i).x = boxXf Then
                        If Me.soilNodes(i).y = boxYi Or Me.soilNodes(i).y = boxYf Then
                            If Me.soilNodes(i).z = boxZi Then
                                file.WriteLine("fix " & CStr(Me.soilNodes(i).id) & " " & CStr(1) & " " & CStr(1) & " " & CStr(1))
                            Else
                                file.WriteLine("fix " & CStr(Me.soilNodes(i).id) & " " & CStr(1) & " " & CStr(1) & " " & CStr(0))
                            End If
                        Else
                            If Me.soilNodes(i).z = boxZi Then
                                file.WriteLine("fix " & CStr(Me.soilNodes(i).id) & " " & CStr(1) & " " & CStr(1) & " " & CStr(1))
                            Else
                                file.WriteLine("fix " & CStr(Me.soilNodes(i).id) & " " & CStr(1) & " " & CStr(0) & " " & CStr(0))
                            End If
                        End If
                    Else
                        If Me.soilNodes(i).y = boxYi Or Me.soilNodes(i).y = boxYf Then
                            If Me.soilNodes(i).z = boxZi Then
                                file.WriteLine("fix " & CStr(Me.soilNodes(i).id) & " " & CStr(1) & " " & CStr(1) & " " & CStr(1))
                            Else
                                file.WriteLine("fix " & CStr(Me.soilNodes(i).id) & " " & CStr(0) & " " & CStr(1) & " " & CStr(0))
                            End If
                        Else
                            If Me.soilNodes(i).z = boxZi Then
                                file.WriteLine("fix " & CStr(Me.soilNodes(i).id) & " " & CStr(1) & " " & CStr(1) & " " & CStr(1))
                            End If
                        End If

                    End If
                End If
            Next

            'creating soil elements
            For i As Integer = 0 To Me.soilElements.Count - 1
                'element TenNodeTetrahedron $eleTag $node1 $node2 $node3 $node4 $node5 $node6 $node7 $node8 $node9 $node10 $matTag <$pressure $mass $b1 $b2 $b3>
                file.WriteLine("element TenNodeTetrahedron " & CStr(Me.soilElements(i).eleId) & " " & CStr(Me.soilElements(i).N1.id) & " " & CStr(Me.soilElements(i).N2.id) & " " & CStr(Me.soilElements(i).N3.id) & " " & CStr(Me.soilElements(i).N4.id) & " " & CStr(Me.soilElements(i).N5.id) & " " & CStr(Me.soilElements(i).N6.id) & " " & CStr(Me.soilElements(i).N7.id) & " " & CStr(Me.soilElements(i).N8.id) & " " & CStr(Me.soilElements(i).N9.id) & " " & CStr(Me.soilElements(i).N10.id) & " " & CStr(Me.soilElements(i).matId + 1) & " " & CStr(0) & " " & CStr(0) & " " & CStr(Me.soilElements(i).wz))
            Next

            ''4.1 BALLAST  -------
            If Me.TrainTracks.Count > 0 Then
                ' The leading "#" makes this a Tcl comment that marks the ballast section in the
                ' script.
                file.WriteLine("###BALLAST~~~~")
            End If
            For L = 0 To Me.TrainTracks.Count - 1
                For i As Integer = 0 To Me.TrainTracks(L).BallastElements.Count - 1
                    file.WriteLine("element TenNodeTetrahedron " & CStr(Me.TrainTracks(L).BallastElements(i).eleId) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N1.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N2.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N3.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N4.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N5.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N6.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N7.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N8.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N9.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).N10.id) & " " & CStr(Me.TrainTracks(L).BallastElements(i).matId + 1) & " " & CStr(0) & " " & CStr(0) & " " & CStr(Me.TrainTracks(L).BallastElements(i).wz))
                Next
                ' BallastInterface_Ballast holds indexes into BallastNodes, and
                ' BallastInterface_Subsoil holds nodes at the same positions. The two lists are
                ' paired by position Ii, so the subsoil list needs at least as many entries.
                For Ii = 0 To Me.TrainTracks(L).BallastInterface_Ballast.Count - 1
                    'equalDOF $rnode $cnode $dof1 $dof2 
                    file.WriteLine("equalDOF " & CStr(Me.TrainTracks(L).BallastNodes(Me.TrainTracks(L).BallastInterface_Ballast(Ii)).id) & " " & CStr(Me.TrainTracks(L).BallastInterface_Subsoil(Ii).id) & " 1 2 3 ")
                Next
            Next
            '----------

            '-RUN GRAVITY STAGE
            file.WriteLine(" test RelativeNormUnbalance 5.e-3 500 1;")
            ' The gravity stage runs as one static load step with the tolerance set just above.
            file.WriteLine("constraints Transformation")
            file.WriteLine("numberer RCM")
            file.WriteLine("system SparseGeneral")
            file.WriteLine("algorithm KrylovNewton")
            file.WriteLine("integrator LoadControl 1")
            file.WriteLine("analysis Static")
            file.WriteLine("set ok [analyze 1]")

            ' Guarded because soilNodes(0) and Last would fail on an empty list. The Tcl loop
            ' walks every id from the first node's id to the last node's id, so dispSoilFEM0.txt
            ' has one row per id in that range, not per list entry.
            If Me.soilNodes.Count > 0 Then
                file.WriteLine("set Disp  [ open ""dispSoilFEM0.txt"" w+]")
                file.WriteLine("for {set i " & CStr(Me.soilNodes(0).id) & "} {$i < " & CStr(Me.soilNodes.Last.id + 1) & "} {incr i} {")
                file.WriteLine("puts $Disp [nodeDisp $i]")
                file.WriteLine("}")
                file.WriteLine("close $Disp")
            End If

            '-----------------------
            ' MODEL Replacing the number of NDF model 3D 3 by 6
            '-----------------------
            file.WriteLine("model BasicBuilder -ndm 3 -ndf 6 ")

            '-UNLOADING STAGES!
            For istage = 0 To Me.Nstages

                ' Stage 0 uses a much looser tolerance (1) than later stages (1e-3).
                If istage = 0 Then
                    file.WriteLine(" test RelativeNormUnbalance 1 500 1;")

                Else
                    file.WriteLine(" test RelativeNormUnbalance 1.e-3 500 1;")

                End If

                'deactivate elements
                For j = 0 To Me.soilElements.Count - 1
                    ' Active is indexed by stage from 0 to Nstages, so every node and element
                    ' needs that many entries. Every inactive element is written again in each
                    ' stage, including ones removed in earlier stages. Elements are removed before
                    ' nodes within each stage.
                    If Me.soilElements(j).Active(istage) = False Then
                        file.WriteLine("remove element " & CStr(Me.soilElements(j).eleId))
                    End If
                Next
                'deactivate nodes
                For j = 0 To Me.soilNodes.Count - 1
                    If Me.soilNodes(j).Active(istage) = False Then
                        file.WriteLine("remove node " & CStr(Me.soilNodes(j).id))
                    End If
                Next

                ' Walls and foundation slabs are written only in stage 0. Because this follows the
                ' switch to -ndf 6, their nodes are built with 6 DOF.
                For j = 0 To Me.walls.Count - 1
                    If istage = 0 Then
                        Me.walls(j).recordopensees(file, istage)
                    End If
                Next
                For j = 0 To Me.foundations.Count - 1
                    If istage = 0 Then
                        Me.foundations(j).slab.recordopensees(file, istage)
                    End If
                Next


                'adding load pattern for stages.....
                file.WriteLine(" pattern Plain " & CStr(istage + 1) & " Linear { ")
                ' Each stage gets its own pattern tag, istage + 1, but only stage 0 fills it with
                ' slab loads. Later stages write an empty pattern.
                For j = 0 To Me.foundations.Count - 1
                    If istage = 0 Then
                        Me.foundations(j).slab.recordLoadsOpensees(file, istage)
                    End If
                Next
                file.WriteLine("}")

                'let's run the analysis
                file.WriteLine("set ok [analyze 1]")

                ' Gravity output is file 0, so stage istage writes file istage + 1. An inactive
                ' node writes a " 0 0 0 " row, so each file keeps one row per soilNodes entry in
                ' list order.
                file.WriteLine("set Disp  [ open ""dispSoilFEM" & CStr(istage + 1) & ".txt"" w+]")
                For j = 0 To Me.soilNodes.Count - 1
                    If Me.soilNodes(j).Active(istage) = True Then
                        file.WriteLine("puts $Disp [nodeDisp " & CStr(Me.soilNodes(j).id) & "]")
                    Else
                        file.WriteLine("puts $Disp "" 0 0 0 """)
                    End If

                Next
                file.WriteLine("close $Disp")
            Next

        End Using


    End Sub
    ''' <summary>
    ''' All three flags are only read, even though they are passed ByRef.
    ''' </summary>
    Public Sub RunAnalysis(ByRef onlyflow As Boolean, ByRef continueAnalysis As Boolean, ByRef hidePrompt As Boolean)
        ' The model path is passed without an extension, and the results folder sits under the
        ' DSindex subfolder of FEM3D.
        Dim modelfile As String = FEMsolutionsDirectory + "FEM3D\" + Me.DSindex + "\model"
        Dim workingdirectory As String = FEMsolutionsDirectory + "FEM3D\" + Me.DSindex + "\"
        Dim resultsdirectory As String = FEMsolutionsDirectory + "FEM3D\" + Me.DSindex + "\results"


        Dim engineDirectory As String = project.DesignSections(0).FEMgetEngineFolder()
        ' Both displacement arguments are always 0 here, but the engine expects them in fixed
        ' positions after the two paths.
        Dim disp_x As Integer = 0
        Dim disp_y As Integer = 0
        Dim pStart As New ProcessStartInfo()
        pStart.FileName = engineDirectory + "FEMengine.exe"
        ' modelfile, resultsfile, Xcoord


        If onlyflow Then
            ' The paths are wrapped in literal quotes so that folders containing spaces arrive as
            ' single arguments.
            pStart.Arguments = """" + modelfile + """ """ + resultsdirectory + """ " + CStr(disp_x) + " " + CStr(disp_y) + " runOnlyFlow "
        Else
            If continueAnalysis Then
                Dim indxStartContinue As Integer = 0
                ' Finds the first stage not yet calculated and passes the one before it. For
                ' IsCalculated = True, True, False the scan stops at 2 and sends "RunFromStage 1".
                ' If no stage is calculated it sends -1. If every stage up to Nstages is
                ' calculated it sends Nstages.
                While indxStartContinue <= Me.Nstages AndAlso Me.IsCalculated(indxStartContinue)
                    indxStartContinue += 1
                End While
                pStart.Arguments = """" + modelfile + """ """ + resultsdirectory + """ " + CStr(disp_x) + " " + CStr(disp_y) + " RunFromStage " + CStr(indxStartContinue - 1)
            Else
                pStart.Arguments = """" + modelfile + """ """ + resultsdirectory + """ " + CStr(disp_x) + " " + CStr(disp_y)
            End If
        End If
        pStart.WorkingDirectory = workingdirectory
        If hidePrompt Then
            pStart.WindowStyle = ProcessWindowStyle.Hidden
        Else
            pStart.WindowStyle = ProcessWindowStyle.Normal
        End If
        Dim proc As Process
        ' WaitForExit blocks the calling thread until the engine finishes, so the exit code below
        ' is final.
        proc = System.Diagnostics.Process.Start(pStart)
        proc.WaitForExit()
        'check return code
        Dim ReturnCode As Integer
        ReturnCode = proc.ExitCode
        proc.Dispose()

        ' An exit code of -1 marks stages 0 through Nstages as calculated. Otherwise code n marks
        ' stages 0 to n - 2, so a return of 4 marks stages 0, 1 and 2. Codes 0 and 1 mark nothing,
        ' and flags set earlier are never cleared.
        If ReturnCode = -1 Then
            For i = 0 To Me.Nstages
                Me.IsCalculated(i) = True
            Next
        Else
            For i = 0 To ReturnCode - 2
                Me.IsCalculated(i) = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' stgID is a numeric string that is converted implicitly wherever it meets integer arithmetic
    ''' or indexing.
    ''' </summary>
    Friend Sub readResults(ByRef stgID As String)
        Dim unloadingstage As Integer = 0
        ' When IgnoreGF_localProperties is set, every file read is shifted back one stage. For
        ' example, stgID "3" reads stage 2, whose stress file is OUTstress3.txt. IsCalculated is
        ' still checked with the unshifted stgID.
        If Me.IgnoreGF_localProperties Then unloadingstage = 1
        Dim stressResults(,) As Double
        importDisplacement(stgID - unloadingstage)
        importsoilDisplacement(stgID - unloadingstage)
        importSoilYielded(stgID - unloadingstage)
        ' The stress table has rows 0 to NumberofElements and columns 0 to 33. It is filled by
        ' readStress, and rows stay zero if the file is absent.
        ReDim stressResults(Me.NumberofElements, 33)
        readStress(stressResults, stgID - unloadingstage)
        importsoilStress(stressResults, stgID - unloadingstage)


        ' Soil results above are read whether or not the stage ran to completion. Structural
        ' members import only when it did.
        If Me.IsCalculated(stgID) Then
            'only for completed stages!
            For j_wall = 0 To Me.walls.Count - 1
                Me.walls(j_wall).Import(stressResults, stgID - unloadingstage)
            Next
            For j_waler = 0 To walers.Count - 1
                walers(j_waler).Import(stressResults, stgID - unloadingstage)
            Next

            For j_strut = 0 To struts.Count - 1

                struts(j_strut).Import(stressResults, stgID - unloadingstage)
            Next

            For j_slab = 0 To slabs.Count - 1
                slabs(j_slab).Import(stressResults, stgID - unloadingstage)
            Next
            For j_anch = 0 To Anchors.Count - 1
                Anchors(j_anch).Import(stressResults, stgID - unloadingstage)
            Next

            For j_tieback = 0 To Tiebacks.Count - 1
                Tiebacks(j_tieback).Import(stressResults, stgID - unloadingstage)
            Next
            For jwallpile = 0 To Wallpiles.Count - 1
                Me.Wallpiles(jwallpile).Import(stressResults, stgID - unloadingstage)
            Next
            For jfound = 0 To foundations.Count - 1
                foundations(jfound).Import(stressResults, stgID - unloadingstage)
            Next
            For jpile = 0 To piles.Count - 1
                piles(jpile).Import(stressResults, stgID - unloadingstage)
            Next
            For jtunnel = 0 To TunnelLinings.Count - 1
                TunnelLinings(jtunnel).Import(stressResults, stgID - unloadingstage)
            Next
            For jbolt = 0 To Bolts.Count - 1
                Bolts(jbolt).Import(stressResults, stgID - unloadingstage)
            Next
            For jbuilding = 0 To Me.buildings.Count - 1
                buildings(jbuilding).Import(stressResults, stgID - unloadingstage)
            Next
            ReadLineResults3D(stgID, Me.soilElements)
            For Each mybuilding As MOD_Buildings.Building In project.Buildings
                If mybuilding.DamageAnalysisMode >= 3 Then
                    ' Math.Min clamps the stage to the building's IsActive bounds, so a stage past
                    ' the end uses the last entry.
                    If mybuilding.IsActive(Math.Min(mybuilding.IsActive.GetUpperBound(0), CInt(stgID))) Then
                        ' The stage is copied to an Integer for the ByRef call, and whatever the
                        ' call leaves in the copy is written back to stgID.
                        Dim useThisStage As Integer = stgID
                        Me.GetDdisplacement_BuildingWallResults(mybuilding, useThisStage, Me.soilElements)
                        stgID = useThisStage
                    End If
                End If
            Next
            For Each myStructureObj As MOD_ExtrudedStructure.ExtrudedStructure In project.ExtrudedStructures
                If myStructureObj.DamageAnalysisMode >= 3 Then

                    If myStructureObj.IsActive(stgID) Then
                        ' An exception from one structure is caught and ignored, so the remaining
                        ' structures are still processed and the aggregation below still runs.
                        Try
                            Dim useThisStage As Integer = stgID
                            Me.GetDdisplacement_ExtrudedStructureWallResults(myStructureObj, useThisStage, Me.soilElements)
                            stgID = useThisStage
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Next

        End If
        ' Beam and shell results are aggregated for every stage, calculated or not.
        AggragateBeamResults()
        AggragateShellResults()
    End Sub

    ''' <summary>
    ''' Stage stgid reads OUTstress(stgid + 1).txt. The file must hold at least NumberofElements + 1
    ''' lines, with no more than 34 space- or tab-separated values per line, to fit the table's
    ''' columns.
    ''' </summary>
    Friend Sub readStress(ByRef stresses(,) As Double, ByRef stgid As Integer)
        Dim resultsfile As String = FEMsolutionsDirectory + "FEM3D\" + Me.DSindex + "/results/" +
                                    "OUTstress" + CStr(stgid + 1) + ".txt"
        If System.IO.File.Exists(resultsfile) Then
            Dim FILE_NAME As String = resultsfile
            Dim fields2() As String
            Using TextFileReader As New System.IO.StreamReader(FILE_NAME)
            For j As Integer = 1 To Me.NumberofElements + 1

                'RELOAD the lines of text in this new array
                fields2 = TextFileReader.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                For i5String = 0 To fields2.GetUpperBound(0)
                    stresses(j - 1, i5String) = CDbl(fields2(i5String))
                Next
            Next
            End Using
        End If

    End Sub

    ''' <summary>
    ''' When MyN is 0, the global extremes are reset before merging, and ExitOnReset can skip the
    ''' merge for that call. Any later call widens the stored max and min with the current soil and
    ''' shell results, so the values accumulate across stages.
    ''' </summary>
    Friend Sub PassGlobalResults(ByRef MyN As Integer, Optional ByVal ExitOnReset As Boolean = False)
        If MyN = 0 Then
            Me.GlobalMaxMin.Reset()
            If ExitOnReset = True Then Exit Sub
        End If
        With Me.GlobalMaxMin
            .Dxmax = Math.Max(.Dxmax, Me.SoilResults.Dxmax)
            .Dxmin = Math.Min(.Dxmin, Me.SoilResults.Dxmin)
            .Dymax = Math.Max(.Dymax, Me.SoilResults.Dymax)
            .Dymin = Math.Min(.Dymin, Me.SoilResults.Dymin)
            .Dzmax = Math.Max(.Dzmax, Me.SoilResults.Dzmax)
            .Dzmin = Math.Min(.Dzmin, Me.SoilResults.Dzmin)
            .M11max = Math.Max(.M11max, Me.ShellResultsCoordinator.m11max)
            .M11min = Math.Min(.M11min, Me.ShellResultsCoordinator.m11min)
            .M22max = Math.Max(.M22max, Me.ShellResultsCoordinator.m22max)
            .M22min = Math.Min(.M22min, Me.ShellResultsCoordinator.m22min)
            .Dxmax_WALL = Math.Max(.Dxmax_WALL, Me.ShellResultsCoordinator.Dxmax)
            .Dxmin_WALL = Math.Min(.Dxmin_WALL, Me.ShellResultsCoordinator.Dxmin)
            .Dymax_WALL = Math.Max(.Dymax_WALL, Me.ShellResultsCoordinator.Dymax)
            .Dymin_WALL = Math.Min(.Dymin_WALL, Me.ShellResultsCoordinator.Dymin)
        End With


    End Sub

End Class
