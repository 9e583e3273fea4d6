' Loads the lateral pile analysis results that an external solver writes as text files into
' tclSaveDir, filling a StressPoint or a pushover result array. Every read uses the same steps:
' two wait calls on the file name, then a reader that takes the directory and writes into stress
' or PY. The static and dynamic paths then call updateGlobalStresses, delete the files unless
' debugLateralAnalysis is set, interpolate the profile and finish with SetMaxMinStressPointVals.
' The lateralinfo field selects the branch, and file names carry a pile index, a dynamic step or
' an eigenmode number, which tells apart files in the same directory.
Imports HelixPile.MOD_ScratchWriter
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Partial Module MOD_PyPile
Partial Public Class PyPile
    ''' <summary>
    ''' Analysis settings read by the dispatching methods: AnalysisType chooses the branch and DYN_N
    ''' sets the number of dynamic steps. They must be assigned before analysisResults or
    ''' analysisResultsSingle3D runs.
    ''' </summary>
    Public lateralinfo As LateralPileAnalysisAssumptions
    ''' <summary>
    ''' Reads the 2D results. Only SIMPLIFIED and PUSHOVER are handled, so any other AnalysisType,
    ''' DYNAMIC included, reads and deletes nothing. tclSaveDir is joined to file names by plain
    ''' concatenation, so it must end with a separator: "out\" gives "out\disp.txt".
    ''' </summary>
    Public Sub analysisResults(ByRef stress As MOD_HelicalPileResults.StressPoint _
                               , tclSaveDir As String, ByRef PY() As LateralPilePushOverResult)
        ' When debugLateralAnalysis is True, the solver files stay on disk after reading so they
        ' can be inspected.
        Dim debugMode As Boolean = debugLateralAnalysis
        '####PUSHOVER OLD####
        If lateralinfo.AnalysisType = eLateralPileAnalysisType.SIMPLIFIED Then
            'FULL PEDESTAL MODEL
            '#####STATIC ANALYSIS######
            'READ DISPLACEMENTS////////////////////////////////////////////////////
            MyScratch.WriteMSG("j.1 Read displacements: " & tclSaveDir & "disp.txt")
            ' Both wait calls come before the reader, so getDisplacements runs only after they
            ' return. The same pair guards every read in this file.
            WaitFileToOpen(tclSaveDir & "disp.txt", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "disp.txt"), 0.1, 1.5)
            ' The three readers are called in this order: displacements with the shared theta,
            ' then P-Y spring stresses with PileNodes, then pile stresses. Each one writes into
            ' the same stress object.
            getDisplacements(tclSaveDir, stress, theta)

            'READ STRESS PILE NODES CONSIDERING SPRING YIELDING////////////////////

            MyScratch.WriteMSG("j.1 Read stresses: " & tclSaveDir & "stressPY.txt")
            WaitFileToOpen(tclSaveDir & "stressPY.txt", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "stressPY.txt"), 0.1, 1.5)
            getPYstress(tclSaveDir, stress, PileNodes)

            'READ STRESS PILE NODES //////////////////////////////////////////////
            MyScratch.WriteMSG("j.1 Read pile stresses: " & tclSaveDir & "stressPile.txt")
            WaitFileToOpen(tclSaveDir & "stressPile.txt", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "stressPile.txt"), 0.1, 1.5)

            getPileStress(tclSaveDir, stress)


            ' Files are deleted only after all three readers have run. These calls are not guarded
            ' by FileExists, unlike the 3D version below.
            If debugMode = False Then
                My.Computer.FileSystem.DeleteFile((tclSaveDir & "disp.txt"))
                My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPY.txt"))
                My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile.txt"))
            End If

            '####PUSHOVER NEW ####
        ElseIf lateralinfo.AnalysisType = eLateralPileAnalysisType.PUSHOVER Then
            'READ DISPLACEMENTS////////////////////////////////////////////////////
            MyScratch.WriteMSG("j.1 Read Pushover results: " & tclSaveDir & "PushOver.out")
            ' The pushover reader waits on two files: the pushover output and the stress file
            ' numbered PY.Length. It does not wait on stressPile1 to stressPile(Length-1).
            WaitFileToOpen(tclSaveDir & "PushOverOut.out", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "PushOverOut.out"), 0.1, 1.5)
            MyScratch.WriteMSG("j.1 Read pile stresses: " & tclSaveDir & "stressPile.txt")
            ' PY.Length is the number of pushover steps. With 5 entries the wait targets
            ' stressPile5.txt, which is the highest number deleted by the cleanup loop.
            WaitFileToOpen(tclSaveDir & "stressPile" & PY.Length & ".txt", 0.1, 2.5)
            WaitIfFileExists((tclSaveDir & "stressPile" & PY.Length & ".txt"), 0.1, 2.5)
            ' This 2D path always passes push direction 0. The 3D path forwards its pushdir
            ' argument instead.
            getPushoverFY(tclSaveDir, PY, 0)
            If debugMode = False Then
                ' Pushover stress files are numbered from 1 to PY.Length, not from 0.
                For i = 1 To PY.Length
                    My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile" & i & ".txt"))
                Next
                My.Computer.FileSystem.DeleteFile((tclSaveDir & "PushoverOut.out"))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads the results of a single pile in 3D. Compared with analysisResults it adds
    ''' updateGlobalStresses, interpolation and extrema, and it also handles a DYNAMIC analysis.
    ''' pushdir is used only by the pushover branch.
    ''' </summary>
    Public Function analysisResultsSingle3D(ByRef stress As MOD_HelicalPileResults.StressPoint _
                                            , tclSaveDir As String,
                                            ByRef PY() As LateralPilePushOverResult, Optional pushdir As Integer = 0) As Integer

        Dim debugMode As Boolean = debugLateralAnalysis
        '####PUSHOVER OLD####
        If lateralinfo.AnalysisType = eLateralPileAnalysisType.SIMPLIFIED Then
            'FULL PEDESTAL MODEL
            '#####STATIC ANALYSIS######
            'READ DISPLACEMENTS////////////////////////////////////////////////////
            WaitFileToOpen(tclSaveDir & "disp.txt", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "disp.txt"), 0.1, 1.5)
            getDisplacements3dsingle(tclSaveDir, stress, theta)
            'READ STRESS PILE NODES CONSIDERING SPRING YIELDING////////////////////
            WaitFileToOpen(tclSaveDir & "stressPY.txt", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "stressPY.txt"), 0.1, 1.5)

            getPYstress3dsingle(tclSaveDir, stress, PileNodes)
            WaitFileToOpen(tclSaveDir & "stressPile.txt", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "stressPile.txt"), 0.1, 1.5)
            getPileStress3dsingle(tclSaveDir, stress)

            ' Runs after all three readers, so it sees the complete displacement and stress data
            ' for the pile.
            updateGlobalStresses(stress)


            If debugMode = False Then
                ' The FileExists guards let cleanup continue when a file has already been removed,
                ' because DeleteFile raises an exception for a missing file.
                If My.Computer.FileSystem.FileExists((tclSaveDir & "disp.txt")) Then _
                    My.Computer.FileSystem.DeleteFile((tclSaveDir & "disp.txt"))
                If My.Computer.FileSystem.FileExists((tclSaveDir & "stressPY.txt")) Then _
                    My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPY.txt"))
                If My.Computer.FileSystem.FileExists((tclSaveDir & "stressPile.txt")) Then _
                    My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile.txt"))

            End If

            ' Called with 40 and an origin of 0,0,0. The Pilegroup variant with x, y and z passes
            ' real coordinates here instead.
            InterpolateStresspointfor3D(40, stress, 0, 0, 0)


            ' Called last, so it scans whatever the interpolation left in PYpileRES.
            SetMaxMinStressPointVals(stress)

            '####PUSHOVER NEW ####
        ElseIf lateralinfo.AnalysisType = eLateralPileAnalysisType.PUSHOVER Then
            'READ DISPLACEMENTS////////////////////////////////////////////////////
            MyScratch.WriteMSG("j.1 Read Pushover results: " & tclSaveDir & "PushOver.out")
            WaitFileToOpen(tclSaveDir & "PushOverOut.out", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "PushOverOut.out"), 0.1, 1.5)
            MyScratch.WriteMSG("j.1 Read pile stresses: " & tclSaveDir & "stressPile.txt")
            WaitFileToOpen(tclSaveDir & "stressPile" & PY.Length & ".txt", 0.1, 2.5)
            WaitIfFileExists((tclSaveDir & "stressPile" & PY.Length & ".txt"), 0.1, 2.5)
            ' pushdir is forwarded to the reader. It defaults to 0 when the caller omits it.
            getPushoverFY(tclSaveDir, PY, pushdir)
            If Not debugMode Then
                For i = 1 To PY.Length
                    My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile" & i & ".txt"))
                Next
                My.Computer.FileSystem.DeleteFile((tclSaveDir & "PushoverOut.out"))
            End If

        ElseIf lateralinfo.AnalysisType = eLateralPileAnalysisType.DYNAMIC Then
            WaitFileToOpen(tclSaveDir & "disp.txt", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "disp.txt"), 0.1, 1.5)
            getDisplacements3dsingle(tclSaveDir, stress, theta)
            'READ STRESS PILE NODES CONSIDERING SPRING YIELDING////////////////////
            WaitFileToOpen(tclSaveDir & "stressPY.txt", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "stressPY.txt"), 0.1, 1.5)

            getPYstress3dsingle(tclSaveDir, stress, PileNodes)
            WaitFileToOpen(tclSaveDir & "stressPile.txt", 0.1, 1.5)
            WaitIfFileExists((tclSaveDir & "stressPile.txt"), 0.1, 1.5)
            getPileStress3dsingle(tclSaveDir, stress)

            updateGlobalStresses(stress)


            If debugMode = False Then
                My.Computer.FileSystem.DeleteFile((tclSaveDir & "disp.txt"))
                My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPY.txt"))
                My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile.txt"))
            End If
            InterpolateStresspointfor3D(40, stress, 0, 0, 0)
            SetMaxMinStressPointVals(stress)
            ' A new list replaces any earlier dynamic results, so repeated calls do not keep
            ' adding steps. With DYN_N equal to 0 the list stays empty and the step loop below
            ' does not run.
            stress.PYpileRESDyn = New List(Of PYpileResult())
            For i As Integer = 0 To lateralinfo.DYN_N - 1
                ' Each step array has the same upper bound as the static PYpileRES. An upper bound
                ' of 20 gives 21 default-valued entries per step, which the step readers then
                ' fill.
                Dim PYpileRES(stress.PYpileRES.GetUpperBound(0)) As PYpileResult
                stress.PYpileRESDyn.Add(PYpileRES)
            Next
            ' Dynamic step files are numbered from 0: disp0.txt to disp(DYN_N-1).txt. For each
            ' step the files are read, updateGlobalStressesDyna is called for that step, and then
            ' the files are deleted.
            For i As Integer = 0 To lateralinfo.DYN_N - 1
                WaitFileToOpen(tclSaveDir & "disp" & i & ".txt", 0.1, 1.5)
                WaitIfFileExists((tclSaveDir & "disp" & i & ".txt"), 0.1, 1.5)
                getDisplacements3dsingleDyna(tclSaveDir, i, stress, theta)
                WaitFileToOpen(tclSaveDir & "stressPY" & i & ".txt", 0.1, 1.5)
                WaitIfFileExists((tclSaveDir & "stressPY" & i & ".txt"), 0.1, 1.5)
                getPYstress3dsingleDyna(tclSaveDir, i, stress, PileNodes)
                WaitFileToOpen(tclSaveDir & "stressPile" & i & ".txt", 0.1, 1.5)
                WaitIfFileExists((tclSaveDir & "stressPile" & i & ".txt"), 0.1, 1.5)
                getPileStress3dsingledyna(tclSaveDir, i, stress)
                updateGlobalStressesDyna(i, stress)
                If debugMode = False Then
                    My.Computer.FileSystem.DeleteFile((tclSaveDir & "disp" & i & ".txt"))
                    My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPY" & i & ".txt"))
                    My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile" & i & ".txt"))
                End If
            Next
        End If
        ' Always returns 0, whatever the branch. Failures surface only as exceptions from the
        ' waits, readers or deletes.
        Return 0
    End Function

    ''' <summary>
    ''' Reads the static results of one pile in a group. The index string is inserted into every
    ''' file name, so index "3" reads disp3.txt, stressPY3.txt and stressPile3.txt. Displacements
    ''' also receive the shared planAngle besides theta.
    ''' </summary>
    Public Sub analysisResultsPilegroup(ByRef index As String, ByRef stress As MOD_HelicalPileResults.StressPoint,
                                        tclSaveDir As String, ByRef PY() As LateralPilePushOverResult)
        Dim debugMode As Boolean = debugLateralAnalysis
        '#####STATIC ANALYSIS######
        'READ DISPLACEMENTS////////////////////////////////////////////////////
        WaitFileToOpen(tclSaveDir & "disp" & index & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "disp" & index & ".txt"), 0.1, 1.5)
        getDisplacementsPilegroup(index, tclSaveDir, stress, theta, planAngle)
        'READ STRESS PILE NODES CONSIDERING SPRING YIELDING////////////////////
        WaitFileToOpen(tclSaveDir & "stressPY" & index & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "stressPY" & index & ".txt"), 0.1, 1.5)

        getPYstressPilegroup(index, tclSaveDir, stress, PileNodes)
        WaitFileToOpen(tclSaveDir & "stressPile" & index & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "stressPile" & index & ".txt"), 0.1, 1.5)
        getPileStressPilegroup(index, tclSaveDir, stress)

        updateGlobalStresses(stress)


        If debugMode = False Then
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "disp" & index & ".txt"))
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPY" & index & ".txt"))
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile" & index & ".txt"))
        End If

        InterpolateStresspointfor3D(40, stress, 0, 0, 0)


        SetMaxMinStressPointVals(stress)


    End Sub

    ''' <summary>
    ''' Reads only the mode shape displacements of one pile for a given eigenmode, from a file named
    ''' like eigen2pile3.txt. No stress files are read, no global update or interpolation takes
    ''' place, and the file is kept.
    ''' </summary>
    Public Sub analysisResultsPilegroupEigen(ByRef index As String, ByRef eigenmode As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint,
                                             tclSaveDir As String, ByRef PY() As LateralPilePushOverResult)
        Dim debugMode As Boolean = debugLateralAnalysis
        '#####STATIC ANALYSIS######
        'READ DISPLACEMENTS////////////////////////////////////////////////////
        WaitFileToOpen(tclSaveDir & "eigen" & eigenmode & "pile" & index & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "eigen" & eigenmode & "pile" & index & ".txt"), 0.1, 1.5)
        getDisplacementsPilegroupEigen(index, eigenmode, tclSaveDir, stress, theta, planAngle)

    End Sub

    ''' <summary>
    ''' Reads one time step t of a dynamic pile group run. Files follow the pattern
    ''' disp{index}dyn{t}.txt, so index "2" at step 5 gives disp2dyn5.txt. Unlike the single-pile
    ''' dynamic path, no interpolation or extrema step follows.
    ''' </summary>
    Public Sub analysisResultsPilegroupdyna(ByRef index As String, ByRef t As Integer,
                                            ByRef stress As MOD_HelicalPileResults.StressPoint,
                                            tclSaveDir As String, ByRef PY() As LateralPilePushOverResult)
        Dim debugMode As Boolean = debugLateralAnalysis
        '#####STATIC ANALYSIS######
        'READ DISPLACEMENTS////////////////////////////////////////////////////

        WaitFileToOpen(tclSaveDir & "disp" & index & "dyn" & t & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "disp" & index & "dyn" & t & ".txt"), 0.1, 1.5)
        getDisplacementsgroupDyna(tclSaveDir, index, t, stress, theta)
        'READ STRESS PILE NODES CONSIDERING SPRING YIELDING////////////////////
        WaitFileToOpen(tclSaveDir & "stressPY" & index & "dyn" & t & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "stressPY" & index & "dyn" & t & ".txt"), 0.1, 1.5)

        getPYstressGroupDyna(tclSaveDir, index, t, stress, PileNodes)
        WaitFileToOpen(tclSaveDir & "stressPile" & index & "dyn" & t & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "stressPile" & index & "dyn" & t & ".txt"), 0.1, 1.5)
        getPileStressGroupdyna(tclSaveDir, index, t, stress)

        ' The results are written into the slot for step t. For single piles,
        ' analysisResultsSingle3D creates the PYpileRESDyn arrays; nothing here allocates them.
        updateGlobalStressesDyna(t, stress)


        If debugMode = False Then
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "disp" & index & "dyn" & t & ".txt"))
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPY" & index & "dyn" & t & ".txt"))
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile" & index & "dyn" & t & ".txt"))
        End If

    End Sub
    ''' <summary>
    ''' Same sequence as analysisResultsPilegroup, except that x, y and z are passed to the 3D
    ''' interpolation instead of the origin.
    ''' </summary>
    Public Sub analysisResultsPilegroupLORNETIA(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef index As String, ByRef stress As MOD_HelicalPileResults.StressPoint,
                                             tclSaveDir As String, ByRef PY() As LateralPilePushOverResult)
        Dim debugMode As Boolean = debugLateralAnalysis
        '#####STATIC ANALYSIS######
        'READ DISPLACEMENTS////////////////////////////////////////////////////
        WaitFileToOpen(tclSaveDir & "disp" & index & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "disp" & index & ".txt"), 0.1, 1.5)
        getDisplacementsPilegroup(index, tclSaveDir, stress, theta, planAngle)
        'READ STRESS PILE NODES CONSIDERING SPRING YIELDING////////////////////
        WaitFileToOpen(tclSaveDir & "stressPY" & index & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "stressPY" & index & ".txt"), 0.1, 1.5)

        getPYstressPilegroup(index, tclSaveDir, stress, PileNodes)
        WaitFileToOpen(tclSaveDir & "stressPile" & index & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "stressPile" & index & ".txt"), 0.1, 1.5)
        getPileStressPilegroup(index, tclSaveDir, stress)

        updateGlobalStresses(stress)


        If debugMode = False Then
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "disp" & index & ".txt"))
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPY" & index & ".txt"))
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile" & index & ".txt"))
        End If
        InterpolateStresspointfor3D(40, stress, x, y, z)
        SetMaxMinStressPointVals(stress)


    End Sub

    ''' <summary>
    ''' Reads a pile group FEM run into stressFEM and moves its displacements and rotations onto the
    ''' nodes of stress by linear interpolation over depth. No P-Y spring file is read or deleted on
    ''' this path.
    ''' </summary>
    Public Sub analysisResultsPilegroupFEM(ByRef index As String, ByRef stressFEM As MOD_HelicalPileResults.StressPoint,
                                           ByRef stress As MOD_HelicalPileResults.StressPoint,
                                           tclSaveDir As String, ByRef PY() As LateralPilePushOverResult)
        Dim debugMode As Boolean = debugLateralAnalysis

        'READ DISPLACEMENTS////////////////////////////////////////////////////
        WaitFileToOpen(tclSaveDir & "disp" & index & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "disp" & index & ".txt"), 0.1, 1.5)
        getDisplacementsPilegroup(index, tclSaveDir, stressFEM, theta, planAngle)


        WaitFileToOpen(tclSaveDir & "stressPile" & index & ".txt", 0.1, 1.5)
        WaitIfFileExists((tclSaveDir & "stressPile" & index & ".txt"), 0.1, 1.5)
        getPileStressPilegroup(index, tclSaveDir, stressFEM)
        ' Same value as the literal 40 used by the other interpolation calls.
        Const MAXwith As Integer = 40
        'Interpolation Displacements
        For i = 0 To stress.PYpileRES.GetUpperBound(0)
            For j = 0 To stressFEM.PYpileRES.GetUpperBound(0) - 1
                ' Depths are compared after rounding to 4 decimals, and Z(j) must be at or above
                ' Z(i) and Z(j+1) at or below it, so FEM depths are expected to decrease with j. A
                ' target at a shared node matches two segments, and the later one wins. A target
                ' outside every segment keeps its earlier values.
                If Math.Round(stressFEM.Z(j + 1), 4) <= Math.Round(stress.Z(i), 4) And
                                            Math.Round(stressFEM.Z(j), 4) >= Math.Round(stress.Z(i), 4) Then
                    ' Linear interpolation, for example Z(j)=0, Z(j+1)=-1, Z(i)=-0.25, DX(j)=4,
                    ' DX(j+1)=2: 4 + (-0.25/-1)*(2-4) = 3.5. DY, DZ and the rotations use the same
                    ' factor.
                    stress.PYpileRES(i).DX = stressFEM.PYpileRES(j).DX + (stress.Z(i) - stressFEM.Z(j)) /
                        (stressFEM.Z(j + 1) - stressFEM.Z(j)) * (stressFEM.PYpileRES(j + 1).DX - stressFEM.PYpileRES(j).DX)
                    stress.PYpileRES(i).DY = stressFEM.PYpileRES(j).DY + (stress.Z(i) - stressFEM.Z(j)) /
                        (stressFEM.Z(j + 1) - stressFEM.Z(j)) * (stressFEM.PYpileRES(j + 1).DY - stressFEM.PYpileRES(j).DY)
                    stress.PYpileRES(i).DZ = stressFEM.PYpileRES(j).DZ + (stress.Z(i) - stressFEM.Z(j)) /
                        (stressFEM.Z(j + 1) - stressFEM.Z(j)) * (stressFEM.PYpileRES(j + 1).DZ - stressFEM.PYpileRES(j).DZ)
                    stress.PYpileRES(i).RX = stressFEM.PYpileRES(j).RX + (stress.Z(i) - stressFEM.Z(j)) /
                        (stressFEM.Z(j + 1) - stressFEM.Z(j)) * (stressFEM.PYpileRES(j + 1).RX - stressFEM.PYpileRES(j).RX)
                    stress.PYpileRES(i).RY = stressFEM.PYpileRES(j).RY + (stress.Z(i) - stressFEM.Z(j)) /
                        (stressFEM.Z(j + 1) - stressFEM.Z(j)) * (stressFEM.PYpileRES(j + 1).RY - stressFEM.PYpileRES(j).RY)
                    stress.PYpileRES(i).RZ = stressFEM.PYpileRES(j).RZ + (stress.Z(i) - stressFEM.Z(j)) /
                        (stressFEM.Z(j + 1) - stressFEM.Z(j)) * (stressFEM.PYpileRES(j + 1).RZ - stressFEM.PYpileRES(j).RZ)

                End If
            Next
        Next
        ' Runs after the displacement interpolation and before updateGlobalStresses, so the global
        ' update sees the interpolated values.
        InterpolateStresspointforFEM(stress, stressFEM, 0, 0, 0)

        updateGlobalStresses(stress)

        ' Only the two files this method read are deleted.
        If debugMode = False Then
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "disp" & index & ".txt"))
            My.Computer.FileSystem.DeleteFile((tclSaveDir & "stressPile" & index & ".txt"))

        End If
        InterpolateStresspointfor3D(MAXwith, stress, 0, 0, 0)
        SetMaxMinStressPointVals(stress)


    End Sub
    Public Sub loadStressFromFEM(ByRef stressFEM As MOD_HelicalPileResults.StressPoint,
                                ByRef stress As MOD_HelicalPileResults.StressPoint)

    End Sub

    ''' <summary>
    ''' Updates the running extrema of forces and displacements over all nodes. Nothing is reset
    ''' first, so results from earlier calls on the same StressPoint are kept when they are larger.
    ''' Moments, shears and horizontal displacements are compared by absolute value.
    ''' </summary>
    Public Sub SetMaxMinStressPointVals(ByRef stress As MOD_HelicalPileResults.StressPoint)
        For i = 0 To stress.PYpileRES.GetUpperBound(0)
            'force
            stress.Mxmax = Math.Max(stress.Mxmax, Math.Abs(stress.PYpileRES(i).MTOP_XX))
            stress.Mymax = Math.Max(stress.Mymax, Math.Abs(stress.PYpileRES(i).MTOP_YY))
            stress.Vxmax = Math.Max(stress.Vxmax, Math.Abs(stress.PYpileRES(i).VTOP_XX))
            stress.Vymax = Math.Max(stress.Vymax, Math.Abs(stress.PYpileRES(i).VTOP_YY))
            'displacement
            stress.Dxmax = Math.Max(stress.Dxmax, Math.Abs(stress.PYpileRES(i).DX))
            stress.Dymax = Math.Max(stress.Dymax, Math.Abs(stress.PYpileRES(i).DY))
            ' DZ keeps its sign and is tracked as both a maximum and a minimum. With starting
            ' values of 0 and DZ values -0.02 and 0.01, DzMax becomes 0.01 and DzMin becomes
            ' -0.02.
            stress.DzMax = Math.Max(stress.DzMax, stress.PYpileRES(i).DZ)
            stress.DzMin = Math.Min(stress.DzMin, stress.PYpileRES(i).DZ)


        Next
    End Sub

End Class
End Module
