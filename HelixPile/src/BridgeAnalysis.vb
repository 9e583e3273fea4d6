' Builds OpenSees Tcl scripts for a bridge model, prepares the ground-motion files those scripts
' read, and runs the OpenSees executable on them, one record or a whole sampled set at a time. An
' earthquake run goes in a fixed order: the model file is created, a record is copied from the
' database folder into Eqs under a numeric sample id, editGM trims it by Arias intensity and
' splits it into x and y files by an angle, an analysis script is written, and OpenSees is
' launched in the analysis folder. Each script is written through file number 1, which stays open
' while Bridgemodel helpers are called, so the order of calls decides where anything they print
' lands in the script. Sample ids (bucket index times SamplingPointsPerIM plus sample index) tie
' together the motion, script and result files that ImportProbabilisticData later matches to PGA
' levels.
Imports System.IO
Imports System.Threading
Imports MathNet.Numerics.Statistics

''' <summary>
''' Holds one bridge model plus the ground-motion settings, and drives static, modal, single
''' time-history and sampled stochastic runs against it.
''' </summary>
Friend Class BridgeAnalysis
    'Properties
    Public Bridgemodel As New BridgeModel
    ''' <summary>
    ''' Used only by runTimeHistory: its FileName picks the record to copy, and its dt and scale set
    ''' the time series in the generated script.
    ''' </summary>
    Public GroundMotionTH As New groundMotion
    ''' <summary>
    ''' Rotation in degrees for runTimeHistory; editGM converts it to radians, so 0 puts the whole
    ''' record on x and 90 puts it on y.
    ''' </summary>
    Public angleTH As Double
    ''' <summary>
    ''' Both Latin hypercube methods overwrite this from NumberofGMsPerPga, and
    ''' ImportProbabilisticData reads it, so it must hold the same value at import time as when the
    ''' samples were made.
    ''' </summary>
    Public SamplingPointsPerIM As Integer = 10
    Public GroundMotionSelection As GMselection = New GMselection

    'Analysis methods
    Public Sub PerformStaticAnalysis(ByRef stg As Integer, ByRef ds As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef tempSoils As List(Of Soil), ByRef analysisPath As String)
        'Static function
        'create the model
        Bridgemodel.TclModelCreationNEW(stg, ds, DSindex, tempSoils, analysisPath, False)

        'Perform Analysis 
        TCLStaticAnalysis(analysisPath, 0)

        'Run OpenSees
        RunOpenSeesAnalysis(analysisPath, 0)

        'Import analysis
        Bridgemodel.import(analysisPath, 0, stg, 0)

    End Sub
    ''' <summary>
    ''' Overwrites Analysis.tcl in the analysis folder; the script sources bridgemodel.tcl, so the
    ''' model file must already be in that folder, which PerformStaticAnalysis ensures by creating
    ''' it first.
    ''' </summary>
    Public Sub TCLStaticAnalysis(ByRef analysispath As String, ByRef analysisId As Integer)
        'Pile analysis static monotoic
        FileOpen(1, analysispath & "/Analysis.tcl", OpenMode.Output)

        PrintLine(1, "source bridgemodel.tcl")

        ''Record displacements
        Bridgemodel.preTCLRecorders(analysisId)

        ' A Constant pattern keeps the gravity load factor at 1 for as long as the model is
        ' analysed.
        PrintLine(1, "######## Gravity analysis #######")
        PrintLine(1, "pattern Plain 1 Constant {")
        'Gravity loads
        Bridgemodel.TclGravityLoads(0)

        PrintLine(1, "}")
        ' Tolerance 1e-3 with up to 500 iterations; LoadControl 1.0 with a single analyze step
        ' applies the full gravity load in one increment.
        PrintLine(1, "test NormUnbalance 1.e-3 500 0;")
        PrintLine(1, "constraints Transformation")
        PrintLine(1, "numberer RCM")
        PrintLine(1, "system SparseSYM")
        PrintLine(1, "algorithm KrylovNewton")
        PrintLine(1, "integrator LoadControl 1.0")
        PrintLine(1, "analysis Static")
        PrintLine(1, "analyze 1")

        ' Called after the analyze line so these recorder lines run once gravity has been applied.
        Bridgemodel.TCLpostRecorders(analysisId)

        FileClose(1)
    End Sub

    'Modal analysis 
    Public Sub PerformModalAnalysis(ByVal analysisPath, ByVal nummodes)
        'create the pile model
        Bridgemodel.TclModelCreation(analysisPath, True)

        'Creation of modalAnalysis.tcl file
        TCLModalAnalysis(analysisPath, nummodes)

        'Run OpenSees
        RunOpenSeesAnalysis(analysisPath, 0)
    End Sub
    ''' <summary>
    ''' Overwrites Analysis.tcl with a script that sources the model and then adds the modal
    ''' commands and eigenvector recorders for numModes modes.
    ''' </summary>
    Public Sub TCLModalAnalysis(ByRef analysispath As String, ByRef numModes As Integer)

        FileOpen(1, analysispath & "/Analysis.tcl", OpenMode.Output)

        PrintLine(1, "source bridgemodel.tcl")

        'Perform Modal Analysis
        OpenSeesAnalysis.modalAnalysis(numModes)

        'Record eigenvectors/ elemental forces
        Bridgemodel.TCLmodalRecorders(numModes)

        FileClose(1)
    End Sub

    'Evolutionary Time History analysis 
    Public Sub runTimeHistory(ByVal analysisPath, ByVal databaseurl)
        'function uses GM selection object with defined parameters

        'create the pile model
        Bridgemodel.TclModelCreation(analysisPath, False)

        'Get time series data to be used in analysis
        GetGMsFilename(databaseurl, GroundMotionTH.FileName, 0, analysisPath)

        'Edit the ground motion based on angle
        Dim Nsteps
        ' ReduceArya False keeps the part of the record between 0.01% and 99.99% of its Arias
        ' intensity, so nearly the whole record is analysed; the returned sample count becomes the
        ' step count.
        Nsteps = editGM(0, analysisPath, angleTH, False)

        'Creation of earthquakeAnalysis.tcl file
        TclEarthquakeAnalysis(analysisPath, GroundMotionTH, Nsteps, 0, True)

        'Run OpenSees
        RunOpenSeesAnalysis(analysisPath, 0)

    End Sub

    'Stochastic selection analyses
    Public Sub PerformStochasticAnalysis(ByVal analysisPath, ByVal databaseUrl)
        'Function used to spin the loop for the analysis of each earthquake in series
        Bridgemodel.TclModelCreation(analysisPath, False)
        ' Runs every motion of every bucket against the single model file, one after another: each
        ' pass overwrites Analysis.tcl and waits for OpenSees to finish before the next motion is
        ' copied, and the motion's own N is used as the step count.
        For i = 0 To GroundMotionSelection.GMbuckets.Count - 1
            For j = 0 To GroundMotionSelection.GMbuckets.Item(i).GMlist.Count - 1
                GetGMs(databaseUrl, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).getName, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).id, analysisPath)
                TclEarthquakeAnalysis(analysisPath, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j), GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).N, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).id)
                RunOpenSeesAnalysis(analysisPath, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).id)

            Next
        Next
    End Sub
    ''' <summary>
    ''' Writes one model file per motion id first, then copies each record, writes its own
    ''' Analysis&lt;id&gt;.tcl and runs it; each run waits for its process to exit, so here the
    ''' motions still run in sequence.
    ''' </summary>
    Public Sub PerformStochasticAnalysisParallel(ByVal analysisPath, ByVal databaseUrl)
        'Function used to spin the loop for the analysis of each earthquake in series
        For i = 0 To GroundMotionSelection.GMbuckets.Count - 1
            For j = 0 To GroundMotionSelection.GMbuckets.Item(i).GMlist.Count - 1
                ' Files are named by the motion id, so ids must differ across all buckets or later
                ' files replace earlier ones.
                Bridgemodel.TclModelCreationParallel(analysisPath, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).id, False)
            Next
        Next
        For i = 0 To GroundMotionSelection.GMbuckets.Count - 1
            For j = 0 To GroundMotionSelection.GMbuckets.Item(i).GMlist.Count - 1
                GetGMs(databaseUrl, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).getName, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).id, analysisPath)
                'multithread earthquake analysis
                TclEarthquakeAnalysisParallel(analysisPath, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j), GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).N, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).id)
                RunOpenSeesAnalysisParallel(analysisPath, GroundMotionSelection.GMbuckets.Item(i).GMlist.Item(j).id)

            Next
        Next
    End Sub
    ''' <summary>
    ''' Works in two phases: first, on this thread, it writes every sample's model, motion files and
    ''' script; then it spreads the OpenSees runs over thread-pool workers and blocks until all have
    ''' finished.
    ''' </summary>
    Public Sub LatinHypercubeSamplingParallel(ByVal analysisPath, ByVal databaseurl)
        'Run Latin Hypercube Method for stochastic analysis

        'User should define intensity buckets and their range. 
        SamplingPointsPerIM = CInt(GroundMotionSelection.NumberofGMsPerPga)

        'for each defined intensity level
        For j = 0 To GroundMotionSelection.GMbuckets.Count - 1
            'generate a list of sorted random angles 
            Dim angleList = StatisticFunctions.LHSUniformDistribution(SamplingPointsPerIM, 0, 360)
            ' Cycles through the bucket's records so a bucket with fewer records than samples
            ' reuses them in order.
            Dim repeatedlist = repeatedEQs(SamplingPointsPerIM, GroundMotionSelection.GMbuckets.Item(j))

            For i = 0 To SamplingPointsPerIM - 1
                ' The sample id is unique across buckets; with 10 samples per level, bucket 2
                ' sample 3 gets id 23.
                Bridgemodel.TclModelCreationParallel(analysisPath, j * SamplingPointsPerIM + i, False)

                'Get time series data to be used in analysis
                GetGMs(databaseurl, GroundMotionSelection.GMbuckets.Item(j).GMlist.Item(repeatedlist(i)).getName, j * SamplingPointsPerIM + i, analysisPath)

                'Edit the ground motion based on angle
                Dim Nsteps
                ' Uses the default trimming (0.3% to 95% of Arias intensity) and the Latin
                ' hypercube angle for this sample.
                Nsteps = editGM(j * SamplingPointsPerIM + i, analysisPath, angleList(i))

                'Creation of earthquakeAnalysis.tcl file
                '***********************************************************
                TclEarthquakeAnalysisParallel(analysisPath, GroundMotionSelection.GMbuckets.Item(j).GMlist.Item(repeatedlist(i)), Nsteps, j * SamplingPointsPerIM + i, False, True)
                '***********************************************************
            Next
        Next

        'call parallel code
        Dim numEvents As Integer = GroundMotionSelection.GMbuckets.Count * SamplingPointsPerIM
        ' Ids are split into contiguous blocks, one per core, with the last block taking the
        ' remainder: 25 events on 4 cores gives 6 per core and ranges 0-5, 6-11, 12-17 and 18-24;
        ' with fewer events than cores every block but the last is empty.
        Dim CoreNumber As Integer = Environment.ProcessorCount()
        Dim eventsPerCore As Integer = numEvents \ CoreNumber
        ' Counts the work items still running; each decrements it atomically and the last one to
        ' finish sets the event.
        Dim listPcore As Integer = CoreNumber

        ' Stays unset until the final work item signals, so WaitOne below returns only after every
        ' run has exited.
        Using countdown As New ManualResetEvent(False)

            For i = 0 To CoreNumber - 1

                ' Declared inside the loop so each queued lambda captures its own range rather
                ' than the last iteration's values.
                Dim start As Integer = i * eventsPerCore
                Dim endr As Integer = If(i = CoreNumber - 1, numEvents, start + eventsPerCore)

                ThreadPool.QueueUserWorkItem(Sub(state)
                                                 For q = start To endr - 1
                                                     ' Each id has its own script and model file, so
                                                     ' concurrent OpenSees processes in the same folder
                                                     ' do not overwrite each other's input.
                                                     RunOpenSeesAnalysisParallel(analysisPath, q)
                                                 Next

                                                 ' Signal that this thread is complete. When the counter reaches zero,
                                                 ' the main thread is unblocked.
                                                 If Interlocked.Decrement(listPcore) = 0 Then countdown.Set()
                                             End Sub)
            Next

            ' The main thread is blocked here until the counter is zero
            countdown.WaitOne()

        End Using
    End Sub
    ''' <summary>
    ''' Sequential Latin hypercube run: every sample overwrites Analysis.tcl and is run at once, so
    ''' the copy, edit, write and run steps must finish for one sample before the next begins.
    ''' </summary>
    Public Sub LatinHypercubeSampling(ByVal analysisPath, ByVal databaseurl)
        'Run Latin Hypercube Method for stochastic analysis

        'User should define intensity buckets and their range. 
        'Select Buckets
        'Number of Ground motions per scenario
        SamplingPointsPerIM = CInt(GroundMotionSelection.NumberofGMsPerPga)
        For j = 0 To GroundMotionSelection.GMbuckets.Count - 1

            'generate a list of sorted random angles 
            Dim angleList = StatisticFunctions.LHSUniformDistribution(SamplingPointsPerIM, 0, 360)
            Dim repeatedlist = repeatedEQs(SamplingPointsPerIM, GroundMotionSelection.GMbuckets.Item(j))
            ' The model file is rewritten once per intensity level and shared by all its samples.
            Bridgemodel.TclModelCreation(analysisPath, False)

            For i = 0 To SamplingPointsPerIM - 1
                'Get time series data to be used in analysis
                GetGMs(databaseurl, GroundMotionSelection.GMbuckets.Item(j).GMlist.Item(repeatedlist(i)).getName, j * SamplingPointsPerIM + i, analysisPath)

                'Edit the ground motion based on angle
                Dim Nsteps
                Nsteps = editGM(j * SamplingPointsPerIM + i, analysisPath, angleList(i))

                'Creation of earthquakeAnalysis.tcl file
                '***********************************************************
                TclEarthquakeAnalysis(analysisPath, GroundMotionSelection.GMbuckets.Item(j).GMlist.Item(repeatedlist(i)), Nsteps, j * SamplingPointsPerIM + i, , True)
                '***********************************************************
                RunOpenSeesAnalysis(analysisPath, j * SamplingPointsPerIM + i)

            Next
        Next
    End Sub

    'Methods
    Public Sub TclEarthquakeAnalysis(ByRef analysispath As String, ByRef GM As groundMotion, ByRef dtNumber As Integer, ByRef SampleId As Integer, Optional ByVal recordTH As Boolean = False, Optional recordFragility As Boolean = False)

        'Creation of earthquakeAnalysis.tcl file
        FileOpen(1, analysispath & "/Analysis.tcl", OpenMode.Output)

        ' The script runs a one-step static gravity analysis and then a transient analysis from
        ' that loaded state.
        PrintLine(1, "source bridgemodel.tcl")

        ''Record displacements
        If recordTH = True Then
            ' Recorders are added only for a full time-history run.
            Bridgemodel.preTCLRecorders(SampleId)
        End If
        'Gravity loads
        PrintLine(1, "######## Gravity analysis #######")
        PrintLine(1, "pattern Plain 1 Constant {")
        Bridgemodel.TclGravityLoads(100)

        PrintLine(1, "}")
        ' Gravity uses a tighter tolerance (1e-4, 40 iterations) than the dynamic steps below.
        PrintLine(1, "set Tol 1.e-4; ")
        PrintLine(1, "set maxNumIter 40;  ")
        PrintLine(1, "test NormUnbalance $Tol $maxNumIter")
        PrintLine(1, "constraints Transformation")
        PrintLine(1, "numberer RCM")
        PrintLine(1, "system SparseSYM")
        PrintLine(1, "algorithm NewtonLineSearch")
        PrintLine(1, "integrator LoadControl 1.0")
        PrintLine(1, "analysis Static")
        PrintLine(1, "analyze 1")

        'Dynamic loads
        PrintLine(1, "######## Dynamic analysis #######")
        ' Reads the x and y files written by editGM, relative to the working directory set when
        ' OpenSees is launched; the factor is scale times 9.81, so a record value of 0.2 at scale
        ' 1 enters the analysis as 1.962.
        PrintLine(1, "timeSeries Path 1 -dt " & GM.dt & " -filePath Eqs/motion" & SampleId & "x.AT2 -factor [expr " & GM.scale * 9.81 & "]")
        PrintLine(1, "timeSeries Path 2 -dt " & GM.dt & " -filePath Eqs/motion" & SampleId & "y.AT2 -factor [expr " & GM.scale * 9.81 & "]")
        ' Pattern 2 drives direction 1 with the x series and pattern 3 drives direction 2 with the
        ' y series.
        PrintLine(1, "pattern UniformExcitation 2 " & 1 & " -accel 1")
        PrintLine(1, "pattern UniformExcitation 3 " & 2 & " -accel 2")
        PrintLine(1, "set DtAnalysis" & vbTab & " " & GM.dt & ";")
        ' Tmax is the step count times dt, and Nsteps below divides it back by dt: 2000 steps at
        ' 0.01 s gives 20 s and 2000 steps.
        PrintLine(1, "set TmaxAnalysis [expr " & dtNumber * GM.dt & " ]")
        PrintLine(1, " ")
        PrintLine(1, " ")
        PrintLine(1, "set Tol 1.e-3; ")
        PrintLine(1, "set maxNumIter 100;  ")
        PrintLine(1, "test NormUnbalance $Tol $maxNumIter")
        PrintLine(1, "constraints Transformation")
        PrintLine(1, "numberer RCM")
        PrintLine(1, "system SparseSYM")
        PrintLine(1, "algorithm NewtonLineSearch")
        ' Newmark with gamma 0.5 and beta 0.25 is the average-acceleration method.
        PrintLine(1, "integrator Newmark 0.5 0.25 ")

        PrintLine(1, "analysis Transient")
        PrintLine(1, " set Nsteps " & "[expr int($TmaxAnalysis/$DtAnalysis)];")
        ' The export files are opened before the step loop, written inside it and closed after it,
        ' so these three calls must stay in that order around the loop.
        If recordTH = True Then
            Bridgemodel.exportPerformanceFileOpen(SampleId)
        End If
        If recordFragility = True Then
            Bridgemodel.exportFragilityFilesOpen(SampleId)
        End If
        ' The per-step exports are written right after each analyze, before the failure check, so
        ' they also run for a step that did not converge.
        PrintLine(1, "for {set i 0} {$i < $Nsteps} {incr i} {")
        PrintLine(1, "set ok [analyze 1 $DtAnalysis];")
        If recordTH = True Then
            Bridgemodel.exportPerformanceRecorders(SampleId)
        End If
        If recordFragility = True Then
            Bridgemodel.exportFragility(SampleId)
        End If
        ' On a failed step it retries the same step with a looser test (5e-3, 400 iterations),
        ' then with NewtonLineSearch at ratio 0.8; if both fail, break ends the time history early
        ' and output stops at that step.
        PrintLine(1, "if {$ok != 0} {      ;")
        PrintLine(1, "set Tol 5.e-3; ")
        PrintLine(1, "set maxNumIter 400;")
        PrintLine(1, "test  NormUnbalance $Tol $maxNumIter  0")
        PrintLine(1, "set ok [analyze 1 $DtAnalysis]")
        PrintLine(1, "if {$ok != 0}  {")
        PrintLine(1, "algorithm NewtonLineSearch .8")
        PrintLine(1, "set ok [analyze 1 $DtAnalysis]")
        PrintLine(1, "}")
        ' These lines are Tcl comments and have no effect on the run.
        PrintLine(1, "#if {$ok != 0} {")
        PrintLine(1, "#algorithm Newton -initial")
        PrintLine(1, "#Set ok [analyze 1 $DtAnalysis]")
        PrintLine(1, "#}")
        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, " break")
        PrintLine(1, "}")
        ' Closes the failure-handling block; the next brace closes the step loop.
        PrintLine(1, "}; ")
        PrintLine(1, "}")
        If recordTH = True Then
            Bridgemodel.exportPerformanceFileClose(SampleId)
        End If
        If recordFragility = True Then
            Bridgemodel.exportFragilityFiles(SampleId)
        End If
        FileClose(1)
    End Sub
    ''' <summary>
    ''' Same script as TclEarthquakeAnalysis, but reading and writing files named by SampleId, so
    ''' many samples can be prepared in one folder and run at the same time.
    ''' </summary>
    Public Sub TclEarthquakeAnalysisParallel(ByRef analysispath As String, ByRef GM As groundMotion, ByRef dtNumber As Integer, ByRef SampleId As Integer, Optional ByVal recordTH As Boolean = False, Optional recordFragility As Boolean = False)

        'Creation of earthquakeAnalysis.tcl file
        FileOpen(1, analysispath & "/Analysis" & SampleId & ".tcl", OpenMode.Output)

        PrintLine(1, "source bridgemodel" & SampleId & ".tcl")

        ''Record displacements
        If recordTH = True Then
            Bridgemodel.preTCLRecorders(SampleId)
        End If
        'Gravity loads
        PrintLine(1, "######## Gravity analysis #######")
        PrintLine(1, "pattern Plain 1 Constant {")
        Bridgemodel.TclGravityLoads(100)

        PrintLine(1, "}")
        PrintLine(1, "set Tol 1.e-4; ")
        PrintLine(1, "set maxNumIter 40;  ")
        PrintLine(1, "test NormUnbalance $Tol $maxNumIter")
        PrintLine(1, "constraints Transformation")
        PrintLine(1, "numberer RCM")
        PrintLine(1, "system SparseSYM")
        PrintLine(1, "algorithm NewtonLineSearch")
        PrintLine(1, "integrator LoadControl 1.0")
        PrintLine(1, "analysis Static")
        PrintLine(1, "analyze 1")

        'Dynamic loads
        PrintLine(1, "######## Dynamic analysis #######")
        PrintLine(1, "timeSeries Path 1 -dt " & GM.dt & " -filePath Eqs/motion" & SampleId & "x.AT2 -factor [expr " & GM.scale * 9.81 & "]")
        PrintLine(1, "timeSeries Path 2 -dt " & GM.dt & " -filePath Eqs/motion" & SampleId & "y.AT2 -factor [expr " & GM.scale * 9.81 & "]")
        PrintLine(1, "pattern UniformExcitation 2 " & 1 & " -accel 1")
        PrintLine(1, "pattern UniformExcitation 3 " & 2 & " -accel 2")
        PrintLine(1, "set DtAnalysis" & vbTab & " " & GM.dt & ";")
        PrintLine(1, "set TmaxAnalysis [expr " & dtNumber * GM.dt & " ]")
        PrintLine(1, " ")
        PrintLine(1, " ")
        PrintLine(1, "set Tol 1.e-3; ")
        PrintLine(1, "set maxNumIter 100;  ")
        PrintLine(1, "test NormUnbalance $Tol $maxNumIter")
        PrintLine(1, "constraints Transformation")
        PrintLine(1, "numberer RCM")
        PrintLine(1, "system SparseSYM")
        PrintLine(1, "algorithm NewtonLineSearch")
        PrintLine(1, "integrator Newmark 0.5 0.25 ")

        PrintLine(1, "analysis Transient")
        PrintLine(1, " set Nsteps " & "[expr int($TmaxAnalysis/$DtAnalysis)];")
        If recordTH = True Then
            Bridgemodel.exportPerformanceFileOpen(SampleId)
        End If
        If recordFragility = True Then
            Bridgemodel.exportFragilityFilesOpen(SampleId)
        End If
        PrintLine(1, "for {set i 0} {$i < $Nsteps} {incr i} {")
        PrintLine(1, "set ok [analyze 1 $DtAnalysis];")
        If recordTH = True Then
            Bridgemodel.exportPerformanceRecorders(SampleId)
        End If
        If recordFragility = True Then
            Bridgemodel.exportFragility(SampleId)
        End If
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
        PrintLine(1, "}")
        If recordTH = True Then
            Bridgemodel.exportPerformanceFileClose(SampleId)
        End If
        If recordFragility = True Then
            Bridgemodel.exportFragilityFiles(SampleId)
        End If
        FileClose(1)
    End Sub
    ''' <summary>
    ''' Overwrites PerformanceRecorders.tcl with just the fragility export for one sample.
    ''' </summary>
    Public Sub TclPeformanceRecorders(ByRef analysispath As String, ByRef SampleId As Integer)

        'Creation of File with Recorders/ Moved to the tcl bridgemodel File
        FileOpen(1, analysispath & "/PerformanceRecorders.tcl", OpenMode.Output)
        'create recorder 
        'export event with recorders for each sample id to match fragility functions

        Bridgemodel.exportFragility(SampleId)
        FileClose(1)
    End Sub
    ''' <summary>
    ''' Builds one PGA value per sample id, each interval repeated SamplingPointsPerIM times:
    ''' intervals 0.1 and 0.2 with 3 samples give 0.1, 0.1, 0.1, 0.2, 0.2, 0.2, so id 4 maps to 0.2;
    ''' this matches the ids only if there is one interval per bucket, in bucket order.
    ''' </summary>
    Public Sub ImportProbabilisticData(ByVal analysisPath As Object)
        Dim pgaintervals As New List(Of Double)
        For i = 0 To GroundMotionSelection.PgaIntervals.Count - 1
            For ptk = 1 To SamplingPointsPerIM
                pgaintervals.Add(GroundMotionSelection.PgaIntervals.Item(i))
            Next
        Next
        Bridgemodel.importFragilities(analysisPath, GroundMotionSelection.PgaIntervals.Count * SamplingPointsPerIM, pgaintervals)
    End Sub

    'ASSISTANT METHODS
    Public Sub RunOpenSeesAnalysis(ByVal url, ByVal i)
        ' Starts OpenSees from the analysis folder with that folder as working directory, so the
        ' script's relative paths resolve there; the call blocks until the process exits, and a
        ' nonzero exit code only shows a message box, so callers carry on.
        Dim NewProcess As Process
        NewProcess = Process.Start(New System.Diagnostics.ProcessStartInfo With {
        .FileName = url + "\OpenSees.exe",
        .Arguments = "Analysis.tcl",
        .WorkingDirectory = url,
                .WindowStyle = ProcessWindowStyle.Hidden
                                          })
        NewProcess.WaitForExit()

        Dim ExitCode As Integer = NewProcess.ExitCode
        NewProcess.Dispose()
        If ExitCode <> 0 Then
            MsgBox("Analysis - error code: " & ExitCode)
        End If
    End Sub
    ''' <summary>
    ''' Same as RunOpenSeesAnalysis but runs Analysis&lt;i&gt;.tcl in a minimized window, letting
    ''' several runs share one folder.
    ''' </summary>
    Public Sub RunOpenSeesAnalysisParallel(ByVal url, ByVal i)
        Dim NewProcess As Process
        NewProcess = Process.Start(New System.Diagnostics.ProcessStartInfo With {
        .FileName = url + "\OpenSees.exe",
        .Arguments = "Analysis" & i & ".tcl",
        .WorkingDirectory = url,
                .WindowStyle = ProcessWindowStyle.Minimized
                                          })
        NewProcess.WaitForExit()

        Dim ExitCode As Integer = NewProcess.ExitCode
        NewProcess.Dispose()
        If ExitCode <> 0 Then
            MsgBox("Analysis - error code: " & ExitCode)
        End If
    End Sub

    ''' <summary>
    ''' Returns record indices cycling through the bucket: 5 samples over 2 records give 0, 1, 0, 1,
    ''' 0, and a single record gives all zeros.
    ''' </summary>
    Public Function repeatedEQs(ByVal samplingnumber As Integer, ByVal bucket As GroundMotionBucket)
        'This functions provides an alternative list if more samples then earthquake exist are required
        Dim repeatedlist = New List(Of Integer)
        Dim j As Integer
        For i = 0 To samplingnumber - 1
            repeatedlist.Add(j)
            If j = bucket.GMlist.Count - 1 Then
                j = 0
            Else
                j = j + 1
            End If
        Next
        Return repeatedlist
    End Function
    ''' <summary>
    ''' Copies motion&lt;eqname&gt;.AT2 from the database folder into Eqs as motion&lt;id&gt;.AT2,
    ''' overwriting any earlier file for that id.
    ''' </summary>
    Public Sub GetGMs(ByVal databaseurl, ByVal eqname, ByVal id, ByVal analysispath)
        My.Computer.FileSystem.CopyFile(databaseurl & "\motion" & eqname & ".AT2",
                                        analysispath & "\Eqs\motion" & id & ".AT2", True)
    End Sub
    ''' <summary>
    ''' Same copy, but the source is named directly by eqname.
    ''' </summary>
    Public Sub GetGMsFilename(ByVal databaseurl, ByVal eqname, ByVal id, ByVal analysispath)
        My.Computer.FileSystem.CopyFile(databaseurl & "\" & eqname,
                                        analysispath & "\Eqs\motion" & id & ".AT2", True)
    End Sub
    ''' <summary>
    ''' Reads the copied record, keeps the stretch between two Arias intensity fractions, projects
    ''' it onto x and y by the angle, writes both files and returns the kept sample count, which
    ''' callers use as the step count.
    ''' </summary>
    Public Function editGM(ByVal id, ByVal analysispath, ByVal RotatingAngle, Optional ByVal ReduceArya = True)
        Dim ray As List(Of Double) = ReadNGA(analysispath & "\Eqs\motion" & id & ".AT2")
        Dim index1, index2 As Integer
        If ReduceArya = True Then
            AriaIntensity(ray, 0.003, 0.95, index1, index2)
        Else
            AriaIntensity(ray, 0.0001, 0.9999, index1, index2)
        End If
        ' GetRange leaves out index2 itself: index1 5 and index2 105 keep the 100 values at
        ' positions 5 to 104; a record with fewer than two values leaves both indices at 0 and
        ' gives an empty cut.
        Dim cutList As List(Of Double) = ray.GetRange(index1, index2 - index1)

        Dim listx As New List(Of Double)
        Dim listy As New List(Of Double)

        For i = 0 To cutList.Count - 1
            'edit ground motion based on the angle
            listx.Add(cutList(i) * Math.Cos(RotatingAngle / 360 * 2 * Math.PI))
            listy.Add(cutList(i) * Math.Sin(RotatingAngle / 360 * 2 * Math.PI))
        Next

        'write acceleration list to file
        writeNGA(listx, analysispath & "\Eqs\motion" & id & "x.AT2")
        writeNGA(listy, analysispath & "\Eqs\motion" & id & "y.AT2")

        Return cutList.Count
    End Function
    ''' <summary>
    ''' Writes five values per line and puts the final group on a last line: 12 values give two full
    ''' lines (0-9) and a last line with 10 and 11, and 10 values give one full line and a last line
    ''' with 5 to 9.
    ''' </summary>
    Public Sub writeNGA(ByRef a As List(Of Double), PATH As String)
        Using writer As StreamWriter = New StreamWriter(PATH)

            For i = 0 To Math.Floor((a.Count - 1) / 5) - 1
                writer.WriteLine(a(i * 5) & "  " & a(i * 5 + 1) & "  " & a(i * 5 + 2) & "  " & a(i * 5 + 3) & "  " & a(i * 5 + 4))
            Next

            Dim lastLineString As String = ""
            ' Starts just after the values written as full lines, so no value is skipped or
            ' written twice.
            For i = (Math.Floor((a.Count - 1) / 5) - 1) * 5 + 5 To a.Count - 1
                lastLineString = lastLineString & a(i) & " "
            Next
            writer.WriteLine(lastLineString)
        End Using
    End Sub
    Public Function ReadNGA(ByVal path As String)
        'This reads a NGA earthquake file and produces a list with the acceleration records (and empty lines are not considered)
        Dim ReturnList As New List(Of Double)
        Using reader As StreamReader = New StreamReader(path)
        Do While Not reader.EndOfStream
            ' Splits on spaces and tabs with empty entries removed, so blank lines add nothing;
            ' every token must parse as a number, so a text header line makes CDbl throw.
            Dim row() As String = reader.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            For j = 0 To row.GetUpperBound(0)
                ReturnList.Add(CDbl(row(j)))
            Next
        Loop
        End Using
        Return ReturnList
    End Function
    ''' <summary>
    ''' The trapezoid sums leave out dt; dt is the same for every step, so the ratios against the
    ''' total, and so the chosen indices, are unaffected.
    ''' </summary>
    Public Sub AriaIntensity(ByRef a, pc1, pc2, ByRef index1, ByRef index2)
        'Aria intensity is the accumulated energy of the acceleration time series. The value at each time step is the integral of the
        'acceleration squared for the time period in question. 
        ' This can be computed numerically as the summation of the trapezoid
        'areas for each time period between the start time and the time t.

        'Get total Arys intebsity
        Dim totalint As Double = 0
        Dim tempint As Double = 0
        For i = 1 To a.count - 1
            totalint = totalint + (a(i) ^ 2 + a(i - 1) ^ 2) / 2
        Next
        ' index1 is the first step where the running sum reaches pc1 of the total: for 0, 1, 1, 0
        ' the segments are 0.5, 1 and 0.5 (total 2), and pc1 0.003 gives index1 1.
        For j = 1 To a.count - 1
            tempint = tempint + (a(j) ^ 2 + a(j - 1) ^ 2) / 2
            If tempint >= pc1 * totalint Then
                index1 = j
                Exit For
            End If
        Next
        ' The running sum is reset and rebuilt for the upper bound; in the example pc2 0.95 needs
        ' 1.9, reached at j 3, so index2 is 3.
        tempint = 0
        For j = 1 To a.count - 1
            tempint = tempint + (a(j) ^ 2 + a(j - 1) ^ 2) / 2
            If tempint >= pc2 * totalint Then
                index2 = j
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes a BridgeAnalysis element with ID 0 holding the model's own XML; the caller owns the
    ''' writer and the document around it.
    ''' </summary>
    Public Sub WriteXML(ByRef w As Xml.XmlWriter)
        '******Define "BridgeAnalysis" start element
        w.WriteStartElement("BridgeAnalysis")
        w.WriteAttributeString("ID", 0)
        Bridgemodel.WriteXML(w)
        w.WriteEndElement() 'End BridgeAnalysis element

    End Sub
    Public Sub LoadSchemeXML(ByRef w As Xml.XmlWriter)

    End Sub

End Class
