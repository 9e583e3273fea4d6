' Builds and runs a structural model of a pile group joined by a meshed cap slab, then loads the
' results back into result objects. DefineSlabandPiles must run first: it configures and meshes
' the slab and stores the piles and their centre coordinates, which every later method indexes by
' position. CreateTclModel writes the model, loads, recorders and analysis commands to VB file
' number 1. Helpers such as recordEigenAnalysis and recordDynamicANalysis print to that same open
' handle, so they only work between its FileOpen and FileClose. After the script runs, the
' analysisResults readers parse whitespace-separated text files from the save directory into slab,
' spring and pile results. The LORNETIA pair writes a model file and a recorder file without
' running them and later reads results by foundation id, while RunPilegroupPY_DeepFEM builds the
' same group as an in-memory FE model instead.
Imports System.IO

Module MOD_PyPileGroup
    ''' <summary>
    ''' Entry n of Pypiles, xc and yc describes the same pile. Every method also treats entry n of
    ''' the ppiles list it receives as that pile, so those lists must be in the same order and have
    ''' at least as many entries as Pypiles.
    ''' </summary>
    Public Class Pilegroup
        Public Pypiles As New List(Of PyPile)
        Public slab As New PilegroupSlab
        ''' <summary>
        ''' Pile centre coordinates copied in by DefineSlabandPiles. CreateTclModel and
        ''' CreateTclModelLORNETIA pass them to slab.getNode to pick the slab node that each pile
        ''' head is tied to.
        ''' </summary>
        Public xc As New List(Of Single)
        Public yc As New List(Of Single)
        Public slabangle As Double

        ''' <summary>
        ''' Copies the centre coordinates, gives the slab its weight and mass, positions and meshes
        ''' it, and only then appends the piles, so slab.modify receives the pile list before
        ''' Pypiles holds it. Both copies append rather than replace, so a second call on the same
        ''' object adds the coordinates and piles again after the first set.
        ''' </summary>
        Sub DefineSlabandPiles(meshdir As String, perimeter As List(Of MeshNode), h As Double, xslab As Double, yslab As Double, zslab As Double, E As Double, v As Double, g As Double, piles As List(Of PyPile), xc As List(Of Single), yc As List(Of Single), IgnorePileCapWeight As Boolean, RigidPerimeterConnection As Boolean, Optional slabAngle As Double = 0)
            Dim n As Integer
            ' The loop runs over xc.Count but also reads yc(n), so yc needs at least as many
            ' entries as xc.
            For n = 0 To xc.Count - 1
                Me.xc.Add(xc(n))
                Me.yc.Add(yc(n))
            Next
            ' Gravity used to turn the unit weight into a mass density: 9.81 by default, and
            ' 32.1768 when UnitSystem is 1.
            Dim facg As Double = 9.81
            If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = 1 Then
                facg = 32.1768
            End If
            ' The slab gets ConvG * g as its weight and ConvG * g / facg as its mass. For example,
            ' with ConvG = 1, g = 24 and UnitSystem not 1, the second value is 24 / 9.81, about
            ' 2.45. Me.xc and Me.yc are passed here, which on a new object hold the same values as
            ' the arguments right after the copy above.
            slab.modify(h, E, v, MOD_3D_Project.Project3D.GeneralInfo.ConvG * g, MOD_3D_Project.Project3D.GeneralInfo.ConvG * g / facg, perimeter, Me.xc, Me.yc, piles, IgnorePileCapWeight, RigidPerimeterConnection)
            slab.x = xslab
            slab.y = yslab
            slab.z = zslab
            ' Called after x, y and z are assigned, so anything it reads from the slab position
            ' already has the values given to this method.
            slab.createSlabArbitraryShape(meshdir, True)
            For n = 0 To piles.Count - 1
                Pypiles.Add(piles(n))
            Next
        End Sub
        ''' <summary>
        ''' Writes the full group script, runs it and reads every result back. The script order is:
        ''' slab and pile model, one static load pattern, optional eigen commands, static analysis
        ''' and recorders, then pushover or dynamic commands according to latoptions.AnalysisType.
        ''' Pile n is paired with ppiles(n), and results for design stage ist go into each pile's
        ''' StressPoints(ist). meshresults must already hold the slab quads built by
        ''' AddSlabPostProcessing, and for dynamic runs meshresultsDYN needs at least
        ''' latoptions.DYN_N entries.
        ''' </summary>
        Sub CreateTclModel(tclSaveDir As String, tclfileName As String, ByRef ppiles As List(Of FootingPile), ByRef ist As Integer, ByRef meshresults As PileCapMeshResults, ByRef meshresultsDYN As List(Of PileCapMeshResults), ByRef slabsprings As List(Of slabSpring), ByRef OptTreatAsRaft As Boolean, ByRef FS_RES As Double, ByRef latoptions As LateralPileAnalysisAssumptions)

            Dim dellfile As String
            dellfile = tclSaveDir & tclfileName & ".tcl"
            Try
                ' Releases file number 1 in case an earlier run left it open. Any error from
                ' closing is ignored, so the FileOpen below can claim the number either way.
                FileClose(1)
            Catch ex As Exception

            End Try

            ' Output mode creates or overwrites the script. Paths here are plain string
            ' concatenation, so tclSaveDir must already end with a directory separator.
            FileOpen(1, dellfile, OpenMode.Output)
            ' Three dimensions with six degrees of freedom per node: translations 1 to 3 and
            ' rotations 4 to 6, which the equalDOF lists below refer to by number.
            PrintLine(1, "model " & "BasicBuilder" & " -ndm 3 -ndf 6")

            ' A fixed elastic material with tag 10000001 and stiffness 0.0001, written before any
            ' slab or pile definitions.
            PrintLine(1, "uniaxialMaterial Elastic 10000001 0.0001")
            Dim MaterialIndex As Integer, nodeIndex As Integer, elementindex As Integer, sectionindex As Integer
            ' All four counters start at 0, and the same variables go first to the slab and then
            ' to each pile call below, in that order.
            slab.ModelTCL(MaterialIndex, elementindex, nodeIndex, sectionindex)

            Dim n As Integer
            For n = 0 To Pypiles.Count - 1
                ' Per-pile index starting at 1, so pile 0 gets 1. It is passed to
                ' ModelTclPilegroup and reused as the last argument of every rigid link element
                ' written for that pile.
                Dim tendindex As Integer = n + 1
                Dim reduceKcalc As Boolean = False
                ' reduceKcalc becomes True only for a helical pile whose FXcylinderMethod_ULT for
                ' stage ist is below its FXindividualPlateTension_ULT; non-helical piles keep
                ' False.
                If ppiles(n).MyPile.IsHelical Then
                    If ppiles(n).MyPile.MyRes.FXcylinderMethod_ULT(ist) < ppiles(n).MyPile.MyRes.FXindividualPlateTension_ULT(ist) Then reduceKcalc = True
                End If
                ' Builds the pile mesh from its stress point, tip plate and plates for stage ist.
                ' This must precede ModelTclPilegroup, whose return value pp is written as the
                ' pile head node in the connections below.
                Pypiles(n).ParseMeshPilegroup(nodeIndex, MaterialIndex, elementindex, sectionindex, ppiles(n).MyPile.MyRes.StressPoints(ist), ist, ppiles(n).MyPile.MyRes.MyTipPlate, ppiles(n).MyPile.MyRes.MyPlates, reduceKcalc)

                ' With a rigid perimeter connection, the pile head is joined by a stiff beam to
                ' every slab node inside the pile's top perimeter. Otherwise it is tied to one
                ' slab node by equalDOF.
                If slab.RigidPerimeterConnection Then
                    Dim pp As Object = Pypiles(n).ModelTclPilegroup(ppiles(n).MyPile.MyPile, MaterialIndex, sectionindex, tendindex, FS_RES)

                    For i = 0 To slab.slabnodes.Count - 1
                        ' Node coordinates are shifted by the pile centre slab.xpile(n),
                        ' slab.ypile(n) before the perimeter test, so WithinPerimeterTop receives
                        ' pile-local offsets.
                        If Pypiles(n).WithinPerimeterTop(slab.slabnodes(i).x - slab.xpile(n), slab.slabnodes(i).y - slab.ypile(n)) Then
                            ' A slab node lying exactly at the pile centre gets no link. The
                            ' comparison is exact equality on both coordinates.
                            If slab.slabnodes(i).x = slab.xpile(n) And slab.slabnodes(i).y = slab.ypile(n) Then Continue For

                            ' After the tag, elasticBeamColumn takes the two nodes, then A, E, G,
                            ' J, Iy, Iz and the transformation tag. Here A, J, Iy and Iz are
                            ' 100000000 and E and G are 1, so the axial stiffness E*A is 1e8. The
                            ' transformation tag is tendindex.
                            PrintLine(1, " element elasticBeamColumn " & elementindex + 1 & " " & pp & " " & slab.slabnodes(i).id & " " & 100000000 & " " & 1 & " " & 1 & " " & 100000000 & " " & 100000000 & " " & 100000000 & " " &
tendindex)
                            ' Advances the element counter so each link gets a new tag and the
                            ' next pile continues from it.
                            elementindex += 1
                        End If
                    Next
                Else
                    Dim pp As Object = Pypiles(n).ModelTclPilegroup(ppiles(n).MyPile.MyPile, MaterialIndex, sectionindex, tendindex, FS_RES)
                    ' A head fixed against rotation shares DOFs 1 to 5 with the slab node at the
                    ' pile centre: three translations plus the rotations about x and y. A free
                    ' head shares only translations 1 to 3. Rotation 6 is tied in neither case.
                    If Pypiles(n).lateralinfo.HeadIsFixedForRotation Then
                        PrintLine(1, "equalDOF " & slab.getNode(xc(n), yc(n)) & "  " & pp & " 1 2 3 4 5")
                    Else
                        PrintLine(1, "equalDOF " & slab.getNode(xc(n), yc(n)) & "  " & pp & " 1 2 3")
                    End If
                End If

            Next

            PrintLine(1, "model " & "BasicBuilder" & " -ndm 3 -ndf 6")
            ' Opens load pattern 1 with a Linear time series. Everything the slab and piles print
            ' until the closing brace below belongs to this pattern.
            PrintLine(1, "pattern" & vbTab & "Plain 1 Linear {")
            slab.LoadTCL()

            For n = 0 To Pypiles.Count - 1
                Pypiles(n).TCLloads()
            Next

            PrintLine(1, "}")

            Dim Nstages As Integer = 0

            ' Tolerance and pushover displacement settings come from the first stage of the first
            ' design section. The eigen, analysis-type and dynamic settings below come from
            ' latoptions instead.
            Dim Ds As DesignSection = MOD_3D_Project.DesignSections(0)
            Nstages = 0
            Dim lateralAssume As LateralPileAnalysisAssumptions = Ds.Stages(0).HelicalSettings.LateralAssume
            If latoptions.RunEigenAnalysis Then
                meshresults.allocateEigenResults(latoptions.NumModes)
                ' VB evaluates a For loop's upper bound only once, so reassigning Nstages inside
                ' the loop does not change how many piles the outer loop visits. The outer loop
                ' covers every pile, and Nstages then holds that pile's PYpileRES upper bound for
                ' the inner loop.
                Nstages = Pypiles.Count - 1
                Dim np As Integer
                For n = 0 To Nstages
                    Nstages = ppiles(n).MyPile.MyRes.StressPoints(ist).PYpileRES.GetUpperBound(0)
                    For np = 0 To Nstages
                        ' Each p-y result point gets one slot per mode; with NumModes = 3 the
                        ' arrays hold indices 0 to 2.
                        ppiles(n).MyPile.MyRes.StressPoints(ist).PYpileRES(np).DxEigen = New Double(latoptions.NumModes - 1) {}
                        ppiles(n).MyPile.MyRes.StressPoints(ist).PYpileRES(np).DyEigen = New Double(latoptions.NumModes - 1) {}
                        ppiles(n).MyPile.MyRes.StressPoints(ist).PYpileRES(np).DzEigen = New Double(latoptions.NumModes - 1) {}
                    Next


                Next

                ' The eigen commands are printed ahead of the static analysis, so the script
                ' computes the modes before the static loads are analysed.
                recordEigenAnalysis(latoptions.NumModes)

            End If
            recordStaticANalysis(lateralAssume.UseCustomTolerance, lateralAssume.CustomTolerancePercent)
            ' Recorders use an empty id suffix for the slab and index n for pile n. The readers
            ' after the run use the same empty suffix and pile index to find the files.
            slab.RecordTCL("")
            For n = 0 To Pypiles.Count - 1
                Pypiles(n).RecordersTclPileroup(n)
            Next

            ' AnalysisType 0 stops after the static analysis; 1 adds a pushover, and 2 adds a
            ' dynamic analysis.
            If Not latoptions.AnalysisType = 0 Then
                'then we have pushover
                If latoptions.AnalysisType = 1 Then
                    Dim x As meshNodePY
                    ' The pushover is driven at the slab node found at local point (0, 0), and a
                    ' displacement recorder is written for that node.
                    x = slab.getNodeActual(0, 0)
                    x.recordDispRecorder(1)
                    ' disphist.out gets one target displacement per line, each DX value multiplied
                    ' by ConvDX. The step count passed on below is DX.GetUpperBound(0) + 1, the
                    ' number of values, for example 5 for DX(0 To 4).
                    FileOpen(2, tclSaveDir & "disphist.out", OpenMode.Output)
                    For i = 1 To lateralAssume.DX.GetUpperBound(0) + 1

                        PrintLine(2, lateralAssume.DX(i - 1) * GeneralInfo.ConvDX)

                    Next
                    FileClose(2)

                    ' PushoverDOF is 0-based in latoptions but the script's DOF numbers are
                    ' 1-based, so PushoverDOF 0 drives DOF 1. The 0-based value is also stored on
                    ' meshresults.
                    recordPushoverANalysisPilegroup(x.id, latoptions.PushoverDOF + 1, lateralAssume.DX.GetUpperBound(0) + 1, latoptions.PushoverDOF, lateralAssume.UseCustomTolerance, lateralAssume.CustomTolerancePercent)
                    meshresults.PushoverDOF = latoptions.PushoverDOF
                ElseIf latoptions.AnalysisType = 2 Then
                    'then we have a dynamic analysis
                    Dim i As Integer
                    ' Each time history multiplier is recorded with the 1-based id i + 1 into the
                    ' save directory.
                    For i = 0 To DynamicExcitation.TimeHistoryMultipliers.Count - 1
                        DynamicExcitation.TimeHistoryMultipliers(i).record(i + 1, tclSaveDir)
                    Next
                    Dim tsid As Integer = 2
                    slab.LoadTCLdyn(tsid)
                    ' The dynamic run takes its tolerance switch and percentage from latoptions,
                    ' not from lateralAssume as the static and pushover analyses do.
                    recordDynamicANalysis(latoptions.UseCustomTolerance, latoptions.CustomTolerancePercent, latoptions.DYN_dt, latoptions.DYN_N)
                End If
            End If

            ' The script is closed before it runs, so everything printed to file 1 is complete on
            ' disk.
            FileClose(1)

            ' Runs the script and then reads its exit status, each with 0 as the last argument.
            ' Each reader below waits for its own output file before opening it.
            RunTcl(tclSaveDir, tclfileName, 0)
            getExitCode(tclSaveDir, 0)
            ' The last argument is True only for a pushover, which makes the slab reader also load
            ' the pushover output.
            analysisResultsPilegroupSLab(meshresults, tclSaveDir, OptTreatAsRaft, latoptions.AnalysisType = 1)

            For i As Integer = 0 To Pypiles.Count - 1
                ' Pile i's results go into ppiles(i)'s stress point and p-y data for stage ist,
                ' matching the recorder index i written before the run.
                Pypiles(i).analysisResultsPilegroup(i, ppiles(i).MyPile.MyRes.StressPoints(ist), tclSaveDir, ppiles(i).MyPile.MyRes.LateralPY(ist).PY)
            Next
            ' Cap spring results are stored at index ist of each spring's arrays.
            analysisResultsSprings(tclSaveDir, ist, slabsprings)
            If latoptions.RunEigenAnalysis Then
                ' Periods are read before the mode shapes. Modes are numbered 1 to NumModes, as
                ' recordEigenAnalysis numbered them.
                ImportPeriods(latoptions, tclSaveDir)
                For i = 1 To latoptions.NumModes
                    analysisResultsPilegroupSLabEigen(meshresults, i, tclSaveDir, OptTreatAsRaft, latoptions.AnalysisType = 1)
                    For j As Integer = 0 To Pypiles.Count - 1
                        Pypiles(j).analysisResultsPilegroupEigen(j, i, ppiles(j).MyPile.MyRes.StressPoints(ist), tclSaveDir, ppiles(j).MyPile.MyRes.LateralPY(ist).PY)
                    Next
                Next

            End If

            If latoptions.AnalysisType = 2 Then
                'then we have a dynamic analysis

                For i = 0 To latoptions.DYN_N - 1
                    ' Step files are numbered 0 to DYN_N - 1, and step i is read into
                    ' meshresultsDYN(i).
                    analysisResultsPilegroupSLabDyn(meshresultsDYN(i), tclSaveDir, OptTreatAsRaft, False, i)
                Next
                'do the bubble for the others
                For i = 0 To meshresultsDYN.Count - 1
                    ' Each entry is compared against the whole list by DynamicMaxValues, only
                    ' after every step has been read.
                    meshresultsDYN(i).DynamicMaxValues(meshresultsDYN)
                Next

                'lets parse the pyresults
                For i = 0 To Pypiles.Count - 1
                    ' The dynamic p-y list for stage ist is rebuilt with one array per time step,
                    ' sized like the static PYpileRES. Each array is added before the reader for
                    ' that step runs.
                    ppiles(i).MyPile.MyRes.StressPoints(ist).PYpileRESDyn = New List(Of PYpileResult())
                    For j As Integer = 0 To latoptions.DYN_N - 1
                        Dim pyresarray As PYpileResult() = New PYpileResult(ppiles(i).MyPile.MyRes.StressPoints(ist).PYpileRES.GetUpperBound(0)) {}
                        ppiles(i).MyPile.MyRes.StressPoints(ist).PYpileRESDyn.Add(pyresarray)
                        Pypiles(i).analysisResultsPilegroupdyna(i, j, ppiles(i).MyPile.MyRes.StressPoints(ist), tclSaveDir, ppiles(i).MyPile.MyRes.LateralPY(ist).PY)
                    Next

                Next
            End If

        End Sub

        ''' <summary>
        ''' Replaces latoptions.Periods with one period per line of periods.txt, the eigenvalue file
        ''' written by recordEigenAnalysis. Each line's first value lambda becomes 1 / (sqrt(lambda)
        ''' / 2π) = 2π / sqrt(lambda). For lambda = 39.48, sqrt gives 6.283, the frequency is 1 and
        ''' the period is 1. A lambda of 0 gives an infinite period because Double division by zero
        ''' does not throw, and a negative lambda gives NaN.
        ''' </summary>
        Sub ImportPeriods(ByRef latoptions As LateralPileAnalysisAssumptions, ByRef url As String)
            latoptions.Periods.Clear()
            Dim patht As String = url & "periods.txt"

            Dim sr As New IO.StreamReader(patht)
            Dim temp() As String
            Dim icount As Integer = 0
            Do While Not sr.EndOfStream

                ' Splitting on spaces with RemoveEmptyEntries treats any run of spaces as one
                ' separator and drops leading ones, so temp(0) is the first number on the line.
                ' Every reader in this module splits lines this way.
                temp = sr.ReadLine().Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)

                ' temp(0) is a string, converted implicitly to Double for Math.Sqrt.
                latoptions.Periods.Add(1 / (Math.Sqrt(temp(0)) / 2 / Math.PI))
                icount += 1
            Loop
            sr.Dispose()
            sr = Nothing
        End Sub

        'create TCL model foundation response for LORNETIA initially rigid piles but needs initial stiffness (only for the pilegroup with rigid pile cap - no slab)
        Sub CreateTclModelLORNETIA(ByRef F As Footing, ByRef foundationID As Integer, tclSaveDir As String, tclfileName As String, ByRef ppiles As List(Of FootingPile), ByRef ist As Integer, ByRef bentid As NodeLORNETIA, ByRef meshresults As PileCapMeshResults, ByRef OptTreatAsRaft As Boolean, ByRef FS_RES As Double, ByRef NodeIndex As Integer, ByRef ElementIndex As Integer, ByRef sectionIndex As Integer, ByRef materialIndex As Integer)

            Dim dellfile As String
            dellfile = tclSaveDir & tclfileName & ".tcl"
            Try
                FileClose(1)
            Catch ex As Exception

            End Try


            FileOpen(1, dellfile, OpenMode.Output)
            PrintLine(1, "uniaxialMaterial Elastic " & 10000000 + foundationID & " 0.0001")

            Dim n As Integer
            slab.ModelTCL(materialIndex, ElementIndex, NodeIndex, sectionIndex)
            For n = 0 To Pypiles.Count - 1
                ' The per-pile index here is the element counter plus 1 at this point, taken
                ' before ParseMeshPilegroup receives that counter.
                Dim tendindex As Integer = ElementIndex + 1
                Dim reduceKcalc As Boolean = False
                If ppiles(n).MyPile.IsHelical Then
                    If ppiles(n).MyPile.MyRes.FXcylinderMethod_ULT(ist) < ppiles(n).MyPile.MyRes.FXindividualPlateTension_ULT(ist) Then reduceKcalc = True
                End If
                Pypiles(n).ParseMeshPilegroup(NodeIndex, materialIndex, ElementIndex, sectionIndex, ppiles(n).MyPile.MyRes.StressPoints(ist), ist, ppiles(n).MyPile.MyRes.MyTipPlate, ppiles(n).MyPile.MyRes.MyPlates, reduceKcalc)
                Dim pp As Object = Pypiles(n).ModelTclPilegroup(ppiles(n).MyPile.MyPile, materialIndex, sectionIndex, tendindex, FS_RES)
                ' Every pile in this variant is tied by equalDOF; there is no rigid perimeter
                ' branch.
                If Pypiles(n).lateralinfo.HeadIsFixedForRotation Then
                    PrintLine(1, "equalDOF " & slab.getNode(xc(n), yc(n)) & "  " & pp & " 1 2 3 4 5")
                Else
                    PrintLine(1, "equalDOF " & slab.getNode(xc(n), yc(n)) & "  " & pp & " 1 2 3")
                End If
            Next

            'finally define rigid link between plate and bridge
            PrintLine(1, "##connection with bridge##")
            ' The bridge node's coordinates are made relative to the footing origin to find the
            ' slab node, which then shares all six DOFs with node bentid.id. For example, bentid.x
            ' = 12.0 with F.xg = 10.0 is looked up at local x = 2.0.
            PrintLine(1, "equalDOF " & slab.getNode(bentid.x - F.xg, bentid.y - F.yg) & "  " & bentid.id & " 1 2 3 4 5 6")

            PrintLine(1, "pattern" & vbTab & "Plain " & 2 + foundationID & " Linear {")

            slab.LoadTCL()


            PrintLine(1, "}")
            ' The model file is closed before file number 1 is reused for the recorder file.
            FileClose(1)


            dellfile = tclSaveDir & tclfileName & "recorder.tcl"

            FileOpen(1, dellfile, OpenMode.Output)
            ' foundationID is the slab recorder suffix here. getresultsLORNETIA passes
            ' foundation.id to the slab reader, which appends it to the dispSlab, raftstressSlab
            ' and stressSlab file names, so the two ids must be equal.
            slab.RecordTCL(foundationID)

            For n = 0 To Pypiles.Count - 1
                ' The suffix foundationID & "p" & n must match the id rebuilt in getresultsLORNETIA.
                Pypiles(n).RecordersTclPileroup(foundationID & "p" & n)
            Next

            FileClose(1)

        End Sub

        ''' <summary>
        ''' Reads the output of a run built from CreateTclModelLORNETIA's files, using foundation.id
        ''' as the id suffix and skipping the pushover read. Pile results also receive the footing's
        ''' global origin xg, yg, zg.
        ''' </summary>
        Sub getresultsLORNETIA(ByRef foundation As Footing, tclSaveDir As String, ByRef ppiles As List(Of FootingPile), ByRef ist As Integer, ByRef meshresults As PileCapMeshResults, ByRef OptTreatAsRaft As Boolean)
            analysisResultsPilegroupSLab(meshresults, tclSaveDir, OptTreatAsRaft, False, foundation.id)
            For n As Integer = 0 To Pypiles.Count - 1
                ' This is the same suffix the recorders were written with in CreateTclModelLORNETIA.
                Dim id As String = foundation.id & "p" & n
                Pypiles(n).analysisResultsPilegroupLORNETIA(foundation.xg, foundation.yg, foundation.zg, id, ppiles(n).MyPile.MyRes.StressPoints(ist), tclSaveDir, ppiles(n).MyPile.MyRes.LateralPY(ist).PY)
            Next
        End Sub


        ''' <summary>
        ''' Reads static slab results into meshresults in three passes: nodal displacements,
        ''' optional raft contact pressures and element stresses, followed by the pushover output
        ''' when requested. Values are appended to meshresults' lists, so it expects a results
        ''' object not filled before. Its SlabQuads must already be built by AddSlabPostProcessing
        ''' in slab.slabElements order. Each file name is a base name plus foundationid plus .txt,
        ''' with foundationid empty for the single-group run.
        ''' </summary>
        Sub analysisResultsPilegroupSLab(ByRef meshresults As PileCapMeshResults, tclSaveDir As String, ByRef OptTreatAsRaft As Boolean, ByRef ispushover As Boolean, Optional ByRef foundationid As String = "")
            Dim debuglateralANalysis As Boolean
            ' The module-level debugLateralAnalysis flag decides whether the text files are
            ' deleted after reading.
            debuglateralANalysis = debugLateralAnalysis

            Dim pathfile As String

            pathfile = tclSaveDir & "dispSlab" & foundationid & ".txt"
            WaitFileToOpen(pathfile, 0.1, 1.5)
            WaitIfFileExists(tclSaveDir & "dispSlab" & foundationid & ".txt", 0.1, 1.5)
            'get displacements
            pathfile = tclSaveDir & "dispSlab" & foundationid & ".txt"
            Dim sr As New IO.StreamReader(pathfile)
            Dim temp() As String
            Dim icount As Integer = 0
            ' One line per slab node: three translations scaled by ConvLD and three rotations left
            ' unscaled. Line k becomes entry k of Dx through Rz, so node order is the order of
            ' lines in the file.
            Do While Not sr.EndOfStream

                temp = sr.ReadLine().Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)

                'convert the displacements to in if imperial is used
                meshresults.Dx.Add(CDbl(temp(0)) * GeneralInfo.ConvLD)
                meshresults.Dy.Add(CDbl(temp(1)) * GeneralInfo.ConvLD)
                meshresults.Dz.Add(CDbl(temp(2)) * GeneralInfo.ConvLD)
                meshresults.Rx.Add(CDbl(temp(3)))
                meshresults.Ry.Add(CDbl(temp(4)))
                meshresults.Rz.Add(CDbl(temp(5)))

                icount += 1
            Loop
            sr.Dispose()
            sr = Nothing

            ' Element values and displacement extremes are derived only after every node has been
            ' read.
            meshresults.DuInElements()
            meshresults.getDuMinMax()

            If OptTreatAsRaft Then
                'get stresses for the shallow foundation
                Dim area As List(Of Double) = slab.calculateAreas
                meshresults.areas = slab.calculateAreas
                pathfile = tclSaveDir & "raftstressSlab" & foundationid & ".txt"
                WaitFileToOpen(pathfile, 0.1, 1.5)
                WaitIfFileExists(tclSaveDir & "raftstressSlab" & foundationid & ".txt", 0.1, 1.5)
                pathfile = tclSaveDir & "raftstressSlab" & foundationid & ".txt"
                sr = New IO.StreamReader(pathfile)
                icount = 0
                Do While Not sr.EndOfStream

                    temp = sr.ReadLine().Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
                    ' Line k of raftstressSlab is a force divided by area k of the slab, giving a
                    ' pressure; a force of 12 over an area of 0.5 gives 24. The file must not have
                    ' more lines than calculateAreas returns entries.
                    meshresults.Reaction.Add(CDbl(temp(0)) / area(icount))

                    icount += 1
                Loop
                sr.Dispose()
                sr = Nothing

                meshresults.reactionInElements()
                meshresults.getReactionMinMax()

            Else
                ' Without raft treatment each node still gets a zero reaction, which keeps
                ' Reaction the same length as Dx.
                For icount = 0 To meshresults.Dx.Count - 1
                    meshresults.Reaction.Add(0)

                Next
            End If

            'get stresses in elements
            pathfile = tclSaveDir & "stressSlab" & foundationid & ".txt"
            WaitFileToOpen(pathfile, 0.1, 1.5)
            WaitIfFileExists(tclSaveDir & "stressSlab" & foundationid & ".txt", 0.1, 1.5)
            pathfile = tclSaveDir & "stressSlab" & foundationid & ".txt"
            sr = New IO.StreamReader(pathfile)
            icount = 0
            Do While Not sr.EndOfStream

                ' Each line has 32 values: for points 0 to 3 in turn, eight values S11, S22, S12,
                ' M11, M22, M12, Q1 and Q2. Point p's S11 therefore sits at column 8p, so point 2
                ' starts at column 16. Line k fills SlabQuads(k), which must exist for every line.
                temp = sr.ReadLine().Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
                meshresults.SlabQuads(icount).S11g(0) = CDbl(temp(0))
                meshresults.SlabQuads(icount).S22g(0) = CDbl(temp(1))
                meshresults.SlabQuads(icount).S12g(0) = CDbl(temp(2))
                meshresults.SlabQuads(icount).M11g(0) = CDbl(temp(3))
                meshresults.SlabQuads(icount).M22g(0) = CDbl(temp(4))
                meshresults.SlabQuads(icount).M12g(0) = CDbl(temp(5))
                meshresults.SlabQuads(icount).Q1g(0) = CDbl(temp(6))
                meshresults.SlabQuads(icount).Q2g(0) = CDbl(temp(7))

                meshresults.SlabQuads(icount).S11g(1) = CDbl(temp(8))
                meshresults.SlabQuads(icount).S22g(1) = CDbl(temp(9))
                meshresults.SlabQuads(icount).S12g(1) = CDbl(temp(10))
                meshresults.SlabQuads(icount).M11g(1) = CDbl(temp(11))
                meshresults.SlabQuads(icount).M22g(1) = CDbl(temp(12))
                meshresults.SlabQuads(icount).M12g(1) = CDbl(temp(13))
                meshresults.SlabQuads(icount).Q1g(1) = CDbl(temp(14))
                meshresults.SlabQuads(icount).Q2g(1) = CDbl(temp(15))

                meshresults.SlabQuads(icount).S11g(2) = CDbl(temp(16))
                meshresults.SlabQuads(icount).S22g(2) = CDbl(temp(17))
                meshresults.SlabQuads(icount).S12g(2) = CDbl(temp(18))
                meshresults.SlabQuads(icount).M11g(2) = CDbl(temp(19))
                meshresults.SlabQuads(icount).M22g(2) = CDbl(temp(20))
                meshresults.SlabQuads(icount).M12g(2) = CDbl(temp(21))
                meshresults.SlabQuads(icount).Q1g(2) = CDbl(temp(22))
                meshresults.SlabQuads(icount).Q2g(2) = CDbl(temp(23))

                meshresults.SlabQuads(icount).S11g(3) = CDbl(temp(24))
                meshresults.SlabQuads(icount).S22g(3) = CDbl(temp(25))
                meshresults.SlabQuads(icount).S12g(3) = CDbl(temp(26))
                meshresults.SlabQuads(icount).M11g(3) = CDbl(temp(27))
                meshresults.SlabQuads(icount).M22g(3) = CDbl(temp(28))
                meshresults.SlabQuads(icount).M12g(3) = CDbl(temp(29))
                meshresults.SlabQuads(icount).Q1g(3) = CDbl(temp(30))
                meshresults.SlabQuads(icount).Q2g(3) = CDbl(temp(31))

                ' A quad's stresses are processed as soon as all four of its points are filled.
                meshresults.SlabQuads(icount).allocateStressesandRotate()

                icount += 1
            Loop

            sr.Dispose()
            sr = Nothing


            ' Smoothing and the stress extremes are computed once, after every quad has been
            ' filled.
            meshresults.SmoothingStresses()

            meshresults.getStressMinMax()
            ' Only the displacement and stress files are deleted; the raft pressure file stays in
            ' place.
            If debuglateralANalysis = False Then My.Computer.FileSystem.DeleteFile(tclSaveDir & "dispSlab" & foundationid & ".txt")
            If debuglateralANalysis = False Then My.Computer.FileSystem.DeleteFile(tclSaveDir & "stressSlab" & foundationid & ".txt")


            ' PushOverOut.out is waited for, parsed by getPushoverFYpilegroup and deleted unless
            ' debugging. The delete call spells the name with different capitals, which refers to
            ' the same file on a case-insensitive file system such as Windows'.
            If ispushover Then
                MyScratch.WriteMSG("j.1 Read Pushover results: " & tclSaveDir & "PushOver.out")
                WaitFileToOpen(tclSaveDir & "PushOverOut.out", 0.1, 1.5)
                WaitIfFileExists(tclSaveDir & "PushOverOut.out", 0.1, 1.5)
                getPushoverFYpilegroup(tclSaveDir, meshresults, 0)
                If debuglateralANalysis = False Then My.Computer.FileSystem.DeleteFile(tclSaveDir & "PushoverOut.out")
            End If

        End Sub
        ''' <summary>
        ''' Reads the shape of mode eigenmode, counted from 1, from
        ''' eigen&lt;mode&gt;Slab&lt;id&gt;.txt into the lists at index eigenmode - 1, which
        ''' allocateEigenResults must have created. Only the three translations per node are kept,
        ''' and unlike the static displacements they are not multiplied by ConvLD.
        ''' </summary>
        Sub analysisResultsPilegroupSLabEigen(ByRef meshresults As PileCapMeshResults, ByRef eigenmode As Integer, tclSaveDir As String, ByRef OptTreatAsRaft As Boolean, ByRef ispushover As Boolean, Optional ByRef foundationid As String = "")
            Dim debuglateralANalysis As Boolean
            debuglateralANalysis = debugLateralAnalysis

            Dim pathfile As String

            pathfile = tclSaveDir & "eigen" & eigenmode & "Slab" & foundationid & ".txt"
            WaitFileToOpen(pathfile, 0.1, 1.5)
            WaitIfFileExists(tclSaveDir & "eigen" & eigenmode & "Slab" & foundationid & ".txt", 0.1, 1.5)
            'get displacements
            pathfile = tclSaveDir & "eigen" & eigenmode & "Slab" & foundationid & ".txt"
            Dim sr As New IO.StreamReader(pathfile)
            Dim temp() As String
            Dim icount As Integer = 0
            Do While Not sr.EndOfStream

                temp = sr.ReadLine().Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)

                meshresults.eigenDx(eigenmode - 1).Add(CDbl(temp(0)))
                meshresults.eigenDy(eigenmode - 1).Add(CDbl(temp(1)))
                meshresults.eigenDz(eigenmode - 1).Add(CDbl(temp(2)))

                icount += 1
            Loop
            sr.Dispose()
            sr = Nothing
        End Sub

        ''' <summary>
        ''' Reads three values per line from stressCapsprings.txt into springs(k).Rx, Ry and Rz at
        ''' stage index stg, line k going to spring k. The file therefore may not have more lines
        ''' than springs has entries. This file is not deleted after reading.
        ''' </summary>
        Sub analysisResultsSprings(ByRef tclSaveDir As String, ByRef stg As Integer, ByRef springs As List(Of slabSpring))
            'get stresses in elements
            Dim pathfile As String
            pathfile = tclSaveDir & "stressCapsprings.txt"
            WaitFileToOpen(pathfile, 0.1, 1.5)
            WaitIfFileExists(tclSaveDir & "stressCapsprings.txt", 0.1, 1.5)
            pathfile = tclSaveDir & "stressCapsprings.txt"
            Dim sr As New IO.StreamReader(pathfile)
            Dim temp() As String
            Dim icount As Integer = 0
            Do While Not sr.EndOfStream

                temp = sr.ReadLine().Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
                springs(icount).Rx(stg) = CDbl(temp(0))
                springs(icount).Ry(stg) = CDbl(temp(1))
                springs(icount).Rz(stg) = CDbl(temp(2))
                icount += 1
            Loop
            sr.Dispose()
            sr = Nothing

        End Sub
        ''' <summary>
        ''' Same parsing as analysisResultsPilegroupSLab for dynamic step dynId, whose files carry
        ''' dyn&lt;dynId&gt; after the foundation id; for example dispSlabdyn4.txt holds step 4 when
        ''' there is no id. Raft areas are used for the division here but are not stored on
        ''' meshresults.
        ''' </summary>
        Sub analysisResultsPilegroupSLabDyn(ByRef meshresults As PileCapMeshResults, tclSaveDir As String, ByRef OptTreatAsRaft As Boolean, ByRef ispushover As Boolean, ByRef dynId As Integer, Optional ByRef foundationid As String = "")
            Dim debuglateralANalysis As Boolean
            ' Forced to True, so the delete lines further down never run and every step's files
            ' stay on disk.
            debuglateralANalysis = True

            Dim pathfile As String

            pathfile = tclSaveDir & "dispSlab" & foundationid & "dyn" & dynId & ".txt"
            WaitFileToOpen(pathfile, 0.1, 1.5)
            WaitIfFileExists(tclSaveDir & "dispSlab" & foundationid & "dyn" & dynId & ".txt", 0.1, 1.5)
            'get displacements
            pathfile = tclSaveDir & "dispSlab" & foundationid & "dyn" & dynId & ".txt"
            Dim sr As New IO.StreamReader(pathfile)
            Dim temp() As String
            Dim icount As Integer = 0
            Do While Not sr.EndOfStream

                temp = sr.ReadLine().Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)

                'convert the displacements to in if imperial is used
                meshresults.Dx.Add(CDbl(temp(0)) * GeneralInfo.ConvLD)
                meshresults.Dy.Add(CDbl(temp(1)) * GeneralInfo.ConvLD)
                meshresults.Dz.Add(CDbl(temp(2)) * GeneralInfo.ConvLD)
                meshresults.Rx.Add(CDbl(temp(3)))
                meshresults.Ry.Add(CDbl(temp(4)))
                meshresults.Rz.Add(CDbl(temp(5)))

                icount += 1
            Loop
            sr.Dispose()
            sr = Nothing

            meshresults.DuInElements()
            meshresults.getDuMinMax()

            If OptTreatAsRaft Then
                'get stresses for the shallow foundation
                Dim area As List(Of Double) = slab.calculateAreas
                pathfile = tclSaveDir & "raftstressSlab" & foundationid & "dyn" & dynId & ".txt"
                WaitFileToOpen(pathfile, 0.1, 1.5)
                WaitIfFileExists(tclSaveDir & "raftstressSlab" & foundationid & "dyn" & dynId & ".txt", 0.1, 1.5)
                pathfile = tclSaveDir & "raftstressSlab" & foundationid & "dyn" & dynId & ".txt"
                sr = New IO.StreamReader(pathfile)
                icount = 0
                Do While Not sr.EndOfStream

                    temp = sr.ReadLine().Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
                    meshresults.Reaction.Add(CDbl(temp(0)) / area(icount))

                    icount += 1
                Loop
                sr.Dispose()
                sr = Nothing

                meshresults.reactionInElements()
                meshresults.getReactionMinMax()

            Else
                For icount = 0 To meshresults.Dx.Count - 1
                    meshresults.Reaction.Add(0)
                Next
            End If

            'get stresses in elements
            pathfile = tclSaveDir & "stressSlab" & foundationid & "dyn" & dynId & ".txt"
            WaitFileToOpen(pathfile, 0.1, 1.5)
            WaitIfFileExists(tclSaveDir & "stressSlab" & foundationid & "dyn" & dynId & ".txt", 0.1, 1.5)
            pathfile = tclSaveDir & "stressSlab" & foundationid & "dyn" & dynId & ".txt"
            sr = New IO.StreamReader(pathfile)
            icount = 0
            Do While Not sr.EndOfStream

                temp = sr.ReadLine().Split({" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
                meshresults.SlabQuads(icount).S11g(0) = CDbl(temp(0))
                meshresults.SlabQuads(icount).S22g(0) = CDbl(temp(1))
                meshresults.SlabQuads(icount).S12g(0) = CDbl(temp(2))
                meshresults.SlabQuads(icount).M11g(0) = CDbl(temp(3))
                meshresults.SlabQuads(icount).M22g(0) = CDbl(temp(4))
                meshresults.SlabQuads(icount).M12g(0) = CDbl(temp(5))
                meshresults.SlabQuads(icount).Q1g(0) = CDbl(temp(6))
                meshresults.SlabQuads(icount).Q2g(0) = CDbl(temp(7))

                meshresults.SlabQuads(icount).S11g(1) = CDbl(temp(8))
                meshresults.SlabQuads(icount).S22g(1) = CDbl(temp(9))
                meshresults.SlabQuads(icount).S12g(1) = CDbl(temp(10))
                meshresults.SlabQuads(icount).M11g(1) = CDbl(temp(11))
                meshresults.SlabQuads(icount).M22g(1) = CDbl(temp(12))
                meshresults.SlabQuads(icount).M12g(1) = CDbl(temp(13))
                meshresults.SlabQuads(icount).Q1g(1) = CDbl(temp(14))
                meshresults.SlabQuads(icount).Q2g(1) = CDbl(temp(15))

                meshresults.SlabQuads(icount).S11g(2) = CDbl(temp(16))
                meshresults.SlabQuads(icount).S22g(2) = CDbl(temp(17))
                meshresults.SlabQuads(icount).S12g(2) = CDbl(temp(18))
                meshresults.SlabQuads(icount).M11g(2) = CDbl(temp(19))
                meshresults.SlabQuads(icount).M22g(2) = CDbl(temp(20))
                meshresults.SlabQuads(icount).M12g(2) = CDbl(temp(21))
                meshresults.SlabQuads(icount).Q1g(2) = CDbl(temp(22))
                meshresults.SlabQuads(icount).Q2g(2) = CDbl(temp(23))

                meshresults.SlabQuads(icount).S11g(3) = CDbl(temp(24))
                meshresults.SlabQuads(icount).S22g(3) = CDbl(temp(25))
                meshresults.SlabQuads(icount).S12g(3) = CDbl(temp(26))
                meshresults.SlabQuads(icount).M11g(3) = CDbl(temp(27))
                meshresults.SlabQuads(icount).M22g(3) = CDbl(temp(28))
                meshresults.SlabQuads(icount).M12g(3) = CDbl(temp(29))
                meshresults.SlabQuads(icount).Q1g(3) = CDbl(temp(30))
                meshresults.SlabQuads(icount).Q2g(3) = CDbl(temp(31))

                meshresults.SlabQuads(icount).allocateStressesandRotate()

                icount += 1
            Loop

            sr.Dispose()
            sr = Nothing


            meshresults.SmoothingStresses()

            meshresults.getStressMinMax()
            If debuglateralANalysis = False Then My.Computer.FileSystem.DeleteFile(tclSaveDir & "dispSlab" & foundationid & ".txt")
            If debuglateralANalysis = False Then My.Computer.FileSystem.DeleteFile(tclSaveDir & "stressSlab" & foundationid & ".txt")

            If ispushover Then
                MyScratch.WriteMSG("j.1 Read Pushover results: " & tclSaveDir & "PushOver.out")
                WaitFileToOpen(tclSaveDir & "PushOverOut.out", 0.1, 1.5)
                WaitIfFileExists(tclSaveDir & "PushOverOut.out", 0.1, 1.5)
                getPushoverFYpilegroup(tclSaveDir, meshresults, 0)
                If debuglateralANalysis = False Then My.Computer.FileSystem.DeleteFile(tclSaveDir & "PushoverOut.out")
            End If

        End Sub



        ''' <summary>
        ''' Rebuilds the plotting geometry of CapMeshResults(iST) from the current slab mesh: nodes
        ''' numbered i + 1 at z = 0, cloned perimeter nodes and one PlotterQuad per slab element. It
        ''' has to run before analysisResultsPilegroupSLab, which writes stresses into these quads
        ''' by element order.
        ''' </summary>
        Sub AddSlabPostProcessing(F As Footing, Perimeter As List(Of MeshNode), iST As Integer)

            F.CapMeshResults(iST).SlabNodes.Clear()
            For i As Integer = 0 To slab.slabnodes.Count - 1
                F.CapMeshResults(iST).SlabNodes.Add(New MeshNode(i + 1, slab.slabnodes(i).x, slab.slabnodes(i).y, 0))
            Next
            F.CapMeshResults(iST).perimeterNodes.Clear()
            For i As Integer = 0 To Perimeter.Count - 1
                F.CapMeshResults(iST).perimeterNodes.Add(Perimeter(i).clone)
            Next

            'populate the plotter quads
            F.CapMeshResults(iST).SlabQuads.Clear()
            ' Element node numbers are 1-based positions in slab.slabnodes, so node number k is
            ' read from SlabNodes(k - 1). An element with nodes 1, 2, 5, 4 uses entries 0, 1, 4
            ' and 3.
            For n As Integer = 0 To slab.slabElements.Count - 1
                Dim x1 As Double = F.CapMeshResults(iST).SlabNodes(slab.slabElements(n).Node1 - 1).x
                Dim y1 As Double = F.CapMeshResults(iST).SlabNodes(slab.slabElements(n).Node1 - 1).y
                Dim x2 As Double = F.CapMeshResults(iST).SlabNodes(slab.slabElements(n).node2 - 1).x
                Dim y2 As Double = F.CapMeshResults(iST).SlabNodes(slab.slabElements(n).node2 - 1).y
                Dim x3 As Double = F.CapMeshResults(iST).SlabNodes(slab.slabElements(n).node3 - 1).x
                Dim y3 As Double = F.CapMeshResults(iST).SlabNodes(slab.slabElements(n).node3 - 1).y
                Dim x4 As Double = F.CapMeshResults(iST).SlabNodes(slab.slabElements(n).node4 - 1).x
                Dim y4 As Double = F.CapMeshResults(iST).SlabNodes(slab.slabElements(n).node4 - 1).y

                F.CapMeshResults(iST).SlabQuads.Add(New PlotterQuad(slab.slabElements(n).Node1, x1, y1, slab.slabElements(n).node2, x2, y2, slab.slabElements(n).node3, x3, y3, slab.slabElements(n).node4, x4, y4))
            Next

        End Sub

        ''' <summary>
        ''' Replaces the dynamic results list for stage iST with N + 1 new result objects, because j
        ''' runs from 0 to N inclusive; N = 10 gives 11 entries. Each entry gets its own copy of the
        ''' slab nodes, perimeter and quads. CreateTclModel fills entries 0 to DYN_N - 1, so N must
        ''' be at least DYN_N - 1.
        ''' </summary>
        Sub AddSlabPostProcessingdyn(F As Footing, Perimeter As List(Of MeshNode), iST As Integer, N As Integer)
            F.CapMeshResultsDyn(iST) = New List(Of PileCapMeshResults)
            For j As Integer = 0 To N
                F.CapMeshResultsDyn(iST).Add(New PileCapMeshResults)
                F.CapMeshResultsDyn(iST).Last.SlabNodes.Clear()
                For i As Integer = 0 To slab.slabnodes.Count - 1
                    F.CapMeshResultsDyn(iST).Last.SlabNodes.Add(New MeshNode(i + 1, slab.slabnodes(i).x, slab.slabnodes(i).y, 0))
                Next
                For i As Integer = 0 To Perimeter.Count - 1
                    F.CapMeshResultsDyn(iST).Last.perimeterNodes.Add(Perimeter(i).clone)
                Next

                'populate the plotter quads
                F.CapMeshResultsDyn(iST).Last.SlabQuads.Clear()
                For k As Integer = 0 To slab.slabElements.Count - 1
                    Dim x1 As Double = F.CapMeshResultsDyn(iST).Last.SlabNodes(slab.slabElements(k).Node1 - 1).x
                    Dim y1 As Double = F.CapMeshResultsDyn(iST).Last.SlabNodes(slab.slabElements(k).Node1 - 1).y
                    Dim x2 As Double = F.CapMeshResultsDyn(iST).Last.SlabNodes(slab.slabElements(k).node2 - 1).x
                    Dim y2 As Double = F.CapMeshResultsDyn(iST).Last.SlabNodes(slab.slabElements(k).node2 - 1).y
                    Dim x3 As Double = F.CapMeshResultsDyn(iST).Last.SlabNodes(slab.slabElements(k).node3 - 1).x
                    Dim y3 As Double = F.CapMeshResultsDyn(iST).Last.SlabNodes(slab.slabElements(k).node3 - 1).y
                    Dim x4 As Double = F.CapMeshResultsDyn(iST).Last.SlabNodes(slab.slabElements(k).node4 - 1).x
                    Dim y4 As Double = F.CapMeshResultsDyn(iST).Last.SlabNodes(slab.slabElements(k).node4 - 1).y

                    F.CapMeshResultsDyn(iST).Last.SlabQuads.Add(New PlotterQuad(slab.slabElements(k).Node1, x1, y1, slab.slabElements(k).node2, x2, y2, slab.slabElements(k).node3, x3, y3, slab.slabElements(k).node4, x4, y4))
                Next
            Next


        End Sub
        ''' <summary>
        ''' checks the y of the contact faces. note that we use secant values between pushover steps
        ''' </summary>
        ''' <param name="pyraftC"></param>
        ''' <remarks></remarks>
        Sub addraftproperties(pyraftC As PYresponse, F As Footing, ByRef Klat As Double)
            slab.addraftproperties(pyraftC, F, Klat)
        End Sub

        Sub addraftpropertiesAtEachPT(ByRef tempFTC As FootingSettlementCalculator, ByRef F As Footing, ByRef MySoils As List(Of Soil), ByRef Qfinal As Double, ByRef DQ As Double, ByRef DS As DesignSection, ByRef OptUseBearingLimit As Boolean, ByRef LoadMethod As Integer, qExpCorrectionMethod As Integer, ByRef MyN As Integer)
            slab.addraftpropertiesFullPYanalysis(tempFTC, F, MySoils, Qfinal, DQ, DS, OptUseBearingLimit, LoadMethod, qExpCorrectionMethod, MyN)
        End Sub

        ''' <summary>
        ''' Prints a transient analysis into the open script: dtnumber steps of size dt, Newmark
        ''' with gamma 0.5 and beta 0.25 (the constant average acceleration scheme), and a step loop
        ''' with fallbacks. A custom tolerance is given in percent and divided by 100, so 0.5
        ''' becomes 0.005, used with 500 iterations. Without a custom tolerance, a
        ''' RelativeNormUnbalance test at 1e-3 is printed and then replaced by NormUnbalance at 1e-3
        ''' with 100 iterations.
        ''' </summary>
        Sub recordDynamicANalysis(ByRef UseCustomTol As Boolean, ByRef CustomTol As Double, dt As Double, dtnumber As Integer)
            Dim Tolerance As String
            Tolerance = "1.e-3"
            If UseCustomTol Then
                Tolerance = CustomTol / 100
                PrintLine(1, "test RelativeNormUnbalance " & Tolerance & " 500 0;")
            Else
                PrintLine(1, "test RelativeNormUnbalance 1.e-3 500 0;")
            End If

            PrintLine(1, "set DtAnalysis" & vbTab & " " & dt & ";")

            ' The total time is computed in VB as dtnumber * dt, and the script divides it by dt
            ' again. For dt = 0.01 and dtnumber = 1000 it prints 10 and runs int(10 / 0.01) steps.
            PrintLine(1, "set TmaxAnalysis [expr " & dtnumber * dt & " ]")
            PrintLine(1, " ")
            PrintLine(1, " ")

            PrintLine(1, "set Tol 1.e-3; ")
            PrintLine(1, "set maxNumIter 100;  ")
            If Not UseCustomTol Then PrintLine(1, "test NormUnbalance $Tol $maxNumIter")

            PrintLine(1, "constraints Transformation")

            PrintLine(1, "numberer RCM")
            PrintLine(1, "system SparseSYM")

            PrintLine(1, "algorithm KrylovNewton")
            PrintLine(1, "integrator Newmark 0.5 0.25 ")
            PrintLine(1, "analysis Transient")

            PrintLine(1, " set Nsteps [expr int($TmaxAnalysis/$DtAnalysis)];")
            PrintLine(1, "for {set tid 0} {$tid < $Nsteps} {incr tid} {")

            PrintLine(1, "set ok [analyze 1 $DtAnalysis];")
            PrintLine(1, "puts $tid")
            ' When a step fails, the test is loosened to 5e-3 with 400 iterations and the step is
            ' retried. If that also fails, the algorithm switches to NewtonLineSearch with 0.8.
            ' These settings are not reset afterwards, so later steps keep them, and a step that
            ' fails every try ends the loop with ok non-zero.
            PrintLine(1, "if {$ok != 0} {      ;")
            PrintLine(1, "set Tol 5.e-3; ")
            PrintLine(1, "set maxNumIter 400;")
            PrintLine(1, "test  NormUnbalance $Tol $maxNumIter  0")
            PrintLine(1, "set ok [analyze 1 $DtAnalysis]")

            PrintLine(1, "if {$ok != 0}  {")
            PrintLine(1, "algorithm NewtonLineSearch .8")
            PrintLine(1, "set ok [analyze 1 $DtAnalysis]")
            PrintLine(1, "}")

            PrintLine(1, "#if {$ok != 0} {")
            PrintLine(1, "#algorithm Newton -initial")
            PrintLine(1, "#Set ok [analyze 1 $DtAnalysis]")
            PrintLine(1, "#}")

            PrintLine(1, "if {$ok != 0} {")

            PrintLine(1, " break")

            PrintLine(1, "}")

            PrintLine(1, "}; ")
            slab.RecordTCLdyn("")
            For n As Integer = 0 To Pypiles.Count - 1
                Pypiles(n).RecordersTclPileroupdyn(n)
            Next

            PrintLine(1, "}")
            ' ExitCode.txt receives the last value of ok, which is 0 when the final step
            ' converged.
            PrintLine(1, "set ExitCode  [ open " & ChrW(34) & "ExitCode.txt" & ChrW(34) & " w+]")
            PrintLine(1, "puts $ExitCode  $ok")
            PrintLine(1, "close $ExitCode")
            ' loadConst -time 0.0 keeps the applied loads constant and resets the domain time to
            ' zero.
            PrintLine(1, "loadConst -time 0.0")
        End Sub
        ''' <summary>
        ''' Prints an eigen solve for nummodes modes and writes the eigenvalues one per line to
        ''' periods.txt for ImportPeriods. It then prints one slab recorder and one recorder per
        ''' pile for each mode, numbering modes from 1.
        ''' </summary>
        Sub recordEigenAnalysis(ByRef nummodes As Integer)

            PrintLine(1, "  set lambda [eigen  " & nummodes & "];")
            PrintLine(1, "set Periods  [ open " & ChrW(34) & "periods.txt" & ChrW(34) & " w+]")
            PrintLine(1, "foreach lam $lambda {", TAB(1))

            PrintLine(1, "puts $Periods $lam")
            PrintLine(1, "}")
            PrintLine(1, "close $Periods")
            For n As Integer = 1 To nummodes
                slab.RecordTCLeigenmode(n, "")
            Next

            For n As Integer = 0 To Pypiles.Count - 1
                For i As Integer = 1 To nummodes
                    Pypiles(n).RecordersTclPileroupEigen(i, n)
                Next
            Next
        End Sub


        ''' <summary>
        ''' Builds and runs the group as an in-memory FE model: the slab from the design section,
        ''' optional vertical raft and lateral friction springs, and each pile as connected beam
        ''' segments tied to the slab. On success it copies pile and p-y results into
        ''' StressPoints(ist), appends the slab results to F and returns 0. It returns -3 when stage
        ''' 0 was not calculated, without adding anything to F.
        ''' </summary>
        Function RunPilegroupPY_DeepFEM(ByRef F As Footing, ByRef DS As DesignSection, ByRef ppiles As List(Of FootingPile), ByRef slabsprings As List(Of slabSpring), ByRef OptTreatAsRaft As Boolean, ByRef ist As Integer, ByRef MyI As ProjectInformation, ByRef FS_RES As Double, ByRef latoptions As LateralPileAnalysisAssumptions, ByRef PYraftC As PYresponse, ByRef Ks As Double)

            Dim MaterialIndex As Integer, ElementIndex As Integer, NodeIndex As Integer, sectionIndex As Integer
            Dim nn As Integer
            ' These counters start at 0 and are used only by the mesh calls in this loop.
            ' reducekcalc is chosen the same way as in CreateTclModel.
            For nn = 0 To ppiles.Count - 1
                Dim reducekcalc As Boolean = False
                If ppiles(nn).MyPile.IsHelical Then
                    If ppiles(nn).MyPile.MyRes.FXcylinderMethod_ULT(ist) < ppiles(nn).MyPile.MyRes.FXindividualPlateTension_ULT(ist) Then reducekcalc = True
                End If
                Pypiles(nn).ParseMeshPilegroup(NodeIndex, MaterialIndex, ElementIndex, sectionIndex, ppiles(nn).MyPile.MyRes.StressPoints(ist), ist, ppiles(nn).MyPile.MyRes.MyTipPlate, ppiles(nn).MyPile.MyRes.MyPlates, reducekcalc)
            Next


            ' ND is the number of decimals that pile node coordinates are rounded to, so 1.23456
            ' becomes 1.23.
            Dim ND As Integer = 2
            'number of stages to calculate
            Dim nStages As Integer = 0
            'bool to set the stages to calculate
            Dim StagesToCalc(nStages) As Boolean
            ' With nStages = 0 this is a one-element array holding True, so every part defined
            ' below is active in the single stage.
            StagesToCalc = Enumerable.Repeat(Of Boolean)(element:=True, count:=nStages + 1).ToArray
            'define the FEmodel
            Dim femodel As New systematicFEMmodel3D(MOD_3D_Project.Project3D.DesignSections(0).Staging(0).Water.g * MOD_3D_Project.Project3D.GeneralInfo.ConvG, nStages)
            femodel.DSindex = "PilegroupP-Y"
            femodel.IgnoreSoil = True
            femodel.project = Project3D
            femodel.DryAnalysis = True
            femodel.IgnoreGF_localProperties = True

            'modify stage settings
            For n As Integer = 0 To femodel.Stage_Properties.Count - 1
                femodel.Stage_Properties(n).Algorithm = femodel.Stage_Properties(n).algorithm_linesearch
                femodel.Stage_Properties(n).FE_SubStepRelativeTolerance = 0.01
            Next

            ' The slab level is set to the footing z only when there is at least one pile.
            If ppiles.Count > 0 Then slab.zc = F.z


            'add the slab to the FEmodel
            Dim FES As FEslab3D = femodel.getPilegroupFESlabforPY(DS, F, ist)
            'add the slab to the FEmodel
            Dim femodelfoundation As New FEfoundation3D("foundation", FES, True)
            ' Material tag 1 is the entry that the connection arrays below place on every DOF they
            ' do not give a spring to.
            femodel.UniaxialMaterials.Add(New FEUniaxialMultiLinearElastic(1, New Double() {-10, 0, 10}, New Double() {-1, 0, 1}))

            'define springs under the raft and edge
            If F.TreatAsPileRaft Then
                Dim ddvv As Double()
                Dim nnn As Double()
                ' createSpringWithNoTension fills the two arrays from PYraftC, and they are then
                ' passed to the new material in the order nnn, ddvv.
                slab.createSpringWithNoTension(ddvv, nnn, PYraftC)
                ' Each new material's tag is Count + 1 when it is created, so right after Add the
                ' tag equals UniaxialMaterials.Count. With only material 1 present, the raft
                ' spring becomes tag 2 and a following friction spring tag 3.
                femodel.UniaxialMaterials.Add(New FEUniaxialMultiLinearElastic(femodel.UniaxialMaterials.Count + 1, nnn, ddvv))
                ' The raft spring acts only on the slab shell's third DOF, and the other five DOFs
                ' use material 1.
                femodelfoundation.slab.shellToSpringConnections.Add(New connectionShellToUniformSpring(femodelfoundation.slab.tag, StagesToCalc, {1, 1, femodel.UniaxialMaterials.Count, 1, 1, 1}))
            End If
            'define spring for lateral fricyion
            If F.PileRaftLateralResMethod = EnumPilegoupLateralResistanceMethod.linearElastic Then


                Dim ddv As Double()
                Dim nnf As Double()
                femodel.GetFrictionSpringPilegroupPY(femodelfoundation.slab, Ks, ddv, nnf)
                femodel.UniaxialMaterials.Add(New FEUniaxialMultiLinearElastic(femodel.UniaxialMaterials.Count + 1, nnf, ddv))
                ' The friction spring acts on the first two DOFs, and the remaining four use
                ' material 1.
                femodelfoundation.slab.shellToSpringConnections.Add(New connectionShellToUniformSpring(femodelfoundation.slab.tag, StagesToCalc, {femodel.UniaxialMaterials.Count, femodel.UniaxialMaterials.Count, 1, 1, 1, 1}))
            End If


            For ppj As Integer = 0 To Pypiles.Count - 1
                Dim beams As New List(Of FEgenericBeam3D)
                Dim fses As New List(Of FEfibersection)
                Dim secnonhelic As New List(Of Graphics3DbeamSection)
                Dim rawpileelements As List(Of FEbeamEuler3D)
                Dim li As List(Of Lsection)
                ' Helical piles get their element list, sections and segment lengths li from their
                ' helical anchor entry. Other piles take li from the pile and one section per
                ' element from NonHelicalSections, so Li needs at least as many entries as the
                ' element list.
                If ppiles(ppj).MyPile.MyPile.IsHelical Then
                    rawpileelements = femodel.ListOfPileElementsHelical(HelicalAnchors(ppiles(ppj).MyPile.MyPile.Index), secnonhelic, ppiles(ppj).MyPile.MyPile, li)
                Else


                    'get the raw elements FEbeams
                    rawpileelements = femodel.ListOfPileElements(ppiles(ppj).MyPile.MyPile)
                    li = ppiles(ppj).MyPile.MyPile.Li
                    For i As Integer = 0 To rawpileelements.Count - 1
                        secnonhelic.Add(femodel.getPileGraphicOjbject(MOD_3D_Project.Project3D.NonHelicalSections(ppiles(ppj).MyPile.MyPile.Li(i).NonHelicalIndex), Color.IndianRed))
                    Next

                End If
                For i As Integer = 0 To rawpileelements.Count - 1

                    ' Segment i runs between the pile nodes found at lengths li(i).Li and
                    ' li(i).Lf.
                    Dim FES2 As FEnode3D = ppiles(ppj).MyPile.MyPile.getNodeAtL(li(i).Li)
                    Dim FEf2 As FEnode3D = ppiles(ppj).MyPile.MyPile.getNodeAtL(li(i).Lf)
                    'Hard fix
                    FES2.z = FES2.z + (Pypiles(0).PileNodes(0).z - ppiles(0).MyPile.MyPile.Z)
                    ' Like the start node above, the end node is shifted by the difference between
                    ' pile 0's first mesh node z and pile 0's Z, and that pile-0 offset is applied
                    ' to every pile. For PileNodes(0).z = -0.5 and Z = 0, every node moves down by
                    ' 0.5.
                    FEf2.z = FEf2.z + (Pypiles(0).PileNodes(0).z - ppiles(0).MyPile.MyPile.Z)
                    Dim BV As Graphics3DbeamSection = secnonhelic(i)

                    Dim x1 As Double = Math.Round(FES2.x, ND)
                    Dim y1 As Double = Math.Round(FES2.y, ND)
                    Dim z1 As Double = Math.Round(FES2.z, ND)

                    Dim x2 As Double = Math.Round(FEf2.x, ND)
                    Dim y2 As Double = Math.Round(FEf2.y, ND)
                    Dim z2 As Double = Math.Round(FEf2.z, ND)

                    ' Segments are named MyPile<ppj>sec<i>, and their properties are copied from
                    ' the raw element, with 0 for the last two values.
                    Dim FEsec As New FEgenericBeam3D("MyPile" & ppj & "sec" & i, 0, x1, y1, z1, x2, y2, z2, StagesToCalc, BV, False)
                    FEsec.ModifyProperties(rawpileelements(i).E, rawpileelements(i).G, rawpileelements(i).A, rawpileelements(i).Iy, rawpileelements(i).Iz, rawpileelements(i).J, 0, 0)

                    beams.Add(FEsec)
                Next
                'merge all the segments and create the pile
                Dim FEpile As New FEpile3D("MyPile" & ppj, StagesToCalc, beams)
                ' The segments are joined into one pile before the head connection is added to the
                ' first segment.
                FEpile.ConnectSegment()

                ' The head of segment 0 is tied to the slab with 9e7 on all six DOFs when fixed
                ' against rotation. Otherwise it gets 9e7 on the three translations and 10 on the
                ' three rotations. The 2 before the stiffnesses is the same in both cases.
                If Pypiles(ppj).lateralinfo.HeadIsFixedForRotation Then
                    FEpile.pileSegments(0).addBeamToSlabConnection(femodelfoundation.slab.tag, 2, 9 * 10 ^ 7, 9 * 10 ^ 7, 9 * 10 ^ 7, 9 * 10 ^ 7, 9 * 10 ^ 7, 9 * 10 ^ 7)
                Else
                    FEpile.pileSegments(0).addBeamToSlabConnection(femodelfoundation.slab.tag, 2, 9 * 10 ^ 7, 9 * 10 ^ 7, 9 * 10 ^ 7, 10, 10, 10)
                End If

                Pypiles(ppj).recordUniaxialMatsDeepFEM(femodel, FEpile, ppiles(ppj).MyPile.MyPile, ND, 0)
                femodelfoundation.AddPile(FEpile)
            Next

            femodel.foundations.Add(femodelfoundation)
            femodel.GenerateMesh()
            femodel.ConstructModel()
            femodel.RecordModel()
            femodel.RunAnalysis(False, False, False)

            ' Only stage 0 is checked, the single stage set up above.
            If femodel.IsCalculated(0) = True Then

                femodel.readResults(nStages)

                'Parse load displacement to pysoil
                For j As Integer = 0 To ppiles.Count - 1
                    ' Pile j's FE results come from foundations(0).piles(j), the order in which
                    ' AddPile received them, so ppiles must list the piles in Pypiles order.
                    Pypiles(j).ParsePilePropertiesToStressPoint(ppiles(j).MyPile.MyRes.StressPoints(ist), femodel.foundations(0).piles(j), MyI)
                    Pypiles(j).ParsePYspringPropertiesToStressPoint(ppiles(j).MyPile.MyRes.StressPoints(ist), ppiles(j).MyPile.MyRes.StressPoints(ist).PYpileRES, femodel.foundations(0).piles(j), MyI)
                Next

                'move resultst
                F.SlabResults.Add(femodel.foundations(0).slab)

                ' Results are appended, so each successful call adds one slab entry and one
                ' coordinator to F.
                F.ShellCoords.Add(femodel.ShellResultsCoordinator)
                Return 0
            Else
                Return -3
            End If


        End Function

    End Class

End Module
