' Runs OpenSees analyses and moves data in both directions: the record methods and the timing
' helpers append Tcl command blocks to file number 1, RunTcl or RunTclFEM launches OpenSees.exe on
' a named .tcl script and waits for it, and the get methods parse the whitespace-separated text
' files the script leaves behind into result arrays and lists. File number 1 must already be open
' for output before any PrintLine-based method is called, and the script must be complete and
' closed before it is run. Output file names link writer and reader: ExitCode.txt comes from the
' static blocks and is read by getExitCode, and stressPile1.txt, stressPile2.txt and so on come
' from the pushover blocks and are read by getPushoverFY. Shared state is limited to
' SkipLateralAnalysisMessages and the GeneralInfo conversion factors used while parsing.
Imports System.IO

Module OpenSeesOperator
    ''' <summary>
    ''' When True, suppresses the message boxes raised by RunTcl and getExitCode; RunTclFEM ignores
    ''' it and shows its message regardless.
    ''' </summary>
    Public SkipLateralAnalysisMessages As Boolean = False
    ''' <summary>
    ''' Runs OpenSees synchronously on tclname &amp; ".tcl" and reports a nonzero process exit code
    ''' through exitcode and, unless SkipLateralAnalysisMessages is set, through a message box.
    ''' </summary>
    Public Sub RunTcl(ByVal directoryUrl As String, ByVal tclname As String, Optional ByRef exitcode As Integer = 0)
        ''run tcl file and add message box after code is caliculated'
        Dim blahProcess As Process
        ' directoryUrl is concatenated directly with the executable name, so it must end with a
        ' path separator; it is also the working directory, which is where the script's relative
        ' file names such as DispHist.out and ExitCode.txt resolve.
        blahProcess = Process.Start(New ProcessStartInfo() With {.FileName = directoryUrl & "OpenSees.exe", .Arguments = tclname & ".tcl", .WorkingDirectory = directoryUrl, .WindowStyle = ProcessWindowStyle.Hidden})
        ' Blocks until OpenSees finishes, so every output file the script writes is complete
        ' before the caller reads it.
        blahProcess.WaitForExit()
        Dim exitCodeLocal As Integer = blahProcess.ExitCode
        blahProcess.Dispose()
        ' exitcode is written only when the process fails, so a caller that reuses the same
        ' variable across runs must reset it to 0 itself, or an earlier failure will still show
        ' after a successful run.
        If exitCodeLocal <> 0 Then
            exitcode = exitCodeLocal
            If SkipLateralAnalysisMessages = False Then MsgBox("Analysis - error code: " & exitCodeLocal)
        End If
    End Sub
    ''' <summary>
    ''' Same launch as RunTcl, but exitcode is required and a failure message is always shown,
    ''' whatever SkipLateralAnalysisMessages says.
    ''' </summary>
    Public Sub RunTclFEM(ByVal directoryUrl As String, ByVal tclname As String, ByRef exitcode As Integer)
        ''run tcl file and add message box after code is caliculated'
        Dim blahProcess As Process
        blahProcess = Process.Start(New ProcessStartInfo() With {.FileName = directoryUrl & "OpenSees.exe", .Arguments = tclname & ".tcl", .WorkingDirectory = directoryUrl, .WindowStyle = ProcessWindowStyle.Hidden})
        ' Polls HasExited in a tight loop instead of calling WaitForExit; either way, control
        ' returns only after the process has ended and ExitCode can be read.
        Do Until blahProcess.HasExited
        Loop
        Dim exitCodeLocal As Integer = blahProcess.ExitCode
        blahProcess.Dispose()
        If exitCodeLocal <> 0 Then
            exitcode = exitCodeLocal
            MsgBox("Analysis - error code: " & exitCodeLocal)
        End If

    End Sub

    ''' <summary>
    ''' Starts a millisecond clock inside the generated script; closetime depends on the $start
    ''' variable set here, so this must be written earlier in the same script.
    ''' </summary>
    Public Sub opentime()
        PrintLine(1, "set start [clock milliseconds]")
    End Sub
    Public Sub closetime()
        ' end - start is a count of milliseconds despite the variable name total_seconds; for
        ' example start 1000 and end 3500 give 2500, and the puts line prints 2.5 seconds.
        PrintLine(1, " set end   [clock milliseconds]")
        PrintLine(1, "set total_seconds [expr $end - $start]")
        PrintLine(1, "puts  [expr $total_seconds/1000.0]")

    End Sub
    ''' <summary>
    ''' Blocks the caller until no running process has a name that begins with name, checking the
    ''' WMI Win32_process list again after each match.
    ''' </summary>
    Public Sub CheckifClosed(name As Object)

        Dim comp = True
        Dim objWMIService

        ' comp starts each pass as False and is set back to True as soon as one matching process
        ' is found, so the loop ends only after a full pass finds none.
        While comp = True
            comp = False
            objWMIService = GetObject("winmgmts:  ")
            For Each objProcess As Object In objWMIService.InstancesOf("Win32_process")
                ' The process name is upper-cased before comparison and InStr must return 1,
                ' meaning a prefix match; a name given in lower case will not match an upper-cased
                ' process name.
                If InStr(UCase(objProcess.Name), name) = 1 Then
                    comp = True
                    Exit For
                End If
            Next
        End While

    End Sub

    ''' <summary>
    ''' Writes a load-controlled static solve that applies the active load pattern in four quarter
    ''' steps, tries fallback algorithms on a failed step, saves the final step's status to
    ''' ExitCode.txt and then freezes the loads.
    ''' </summary>
    Public Sub recordStaticANalysis(ByRef UseCustomTol As Boolean, ByRef CustomTol As Double)

        Dim newTol As String = "1.e-3"
        If UseCustomTol = True Then
            ' The custom tolerance is divided by 100 before use; for example CustomTol = 0.5
            ' writes a tolerance of 0.005 in place of the default 1.e-3, with the same
            ' 500-iteration limit.
            newTol = CustomTol / 100
            PrintLine(1, "test RelativeNormUnbalance " & newTol & " 500 0;")

        Else
            PrintLine(1, "test RelativeNormUnbalance 1.e-3 500 0;")
        End If
        PrintLine(1, "constraints Transformation")

        PrintLine(1, "numberer RCM")
        PrintLine(1, "system SparseSYM")

        PrintLine(1, "algorithm KrylovNewton")
        ' LoadControl 0.25 combined with the loop below (i = 1 to 4) applies four increments of
        ' 0.25, which adds up to the full load factor of 1.0.
        PrintLine(1, "integrator LoadControl 0.25")
        PrintLine(1, "analysis Static")
        ' The Tcl braces nest: this opens the step loop, the next block opens an outer failure
        ' check, the two inner if blocks each retry the step, and the two "};" lines further down
        ' close the failure check and then the loop.
        PrintLine(1, "for {set i 1} {$i < 5} {incr i} {")
        PrintLine(1, "set ok [analyze 1];")
        PrintLine(1, " if {$ok != 0} {")

        ' Retries the same step first with NewtonLineSearch and then with plain Newton; the
        ' algorithm is not switched back to KrylovNewton, so later steps keep whichever fallback
        ' was last set.
        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "algorithm NewtonLineSearch")
        PrintLine(1, "set ok [analyze 1]")
        PrintLine(1, "};")

        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "algorithm Newton")
        PrintLine(1, "set ok [analyze 1 ]")
        PrintLine(1, "};")

        PrintLine(1, "}; ")
        PrintLine(1, "}; ")
        ' Only the ok value left after the last step is written, and a failed step does not stop
        ' the loop, so ExitCode.txt reflects the final increment. getExitCode reads this file from
        ' the same working directory.
        PrintLine(1, "set ExitCode  [ open ""ExitCode.txt"" w+]")
        PrintLine(1, "puts $ExitCode  $ok")
        PrintLine(1, "close $ExitCode")

        ' Holds the applied loads constant and resets the pseudo-time to zero, so later analysis
        ' commands, such as the pushover's pattern 2, start from this loaded state.
        PrintLine(1, "loadConst -time 0.0")
    End Sub

    ''' <summary>
    ''' Variant of recordStaticANalysis for the full model: the load is split into Nits steps, each
    ''' step is first tried with a single-iteration NormUnbalance test, and a failed step switches
    ''' to a RelativeNormUnbalance test before retrying.
    ''' </summary>
    Public Sub recordStaticANalysisFullFEM(ByRef UseCustomTol As Boolean, ByRef CustomTol As Double, ByRef Nits As Integer)

        Dim newTol As String
        If UseCustomTol = True Then

            newTol = CustomTol / 100
            ' The arguments "1 1" give a one-iteration limit with printing enabled, so a step
            ' either converges immediately under KrylovNewton or falls through to the retry block
            ' below.
            PrintLine(1, "test NormUnbalance  " & newTol & " 1 1;")

        Else
            PrintLine(1, "test NormUnbalance 2.e-2 1 1;")
        End If
        PrintLine(1, "constraints Transformation")


        PrintLine(1, "numberer RCM")
        PrintLine(1, "system UmfPack")
        PrintLine(1, "algorithm KrylovNewton -iterate ""initial"" -increment ""initial""  -maxDim 200")
        ' Nits must be positive; for example Nits = 4 writes LoadControl 0.25 and a loop bound of
        ' 5, so i runs from 1 to 4 and the four steps total a load factor of 1.0.
        PrintLine(1, "integrator LoadControl " & 1.0 / Nits)
        PrintLine(1, "analysis Static")
        PrintLine(1, "for {set i 1} {$i < " & (Nits + 1) & "} {incr i} {")
        PrintLine(1, "set ok [analyze 1];")
        PrintLine(1, " if {$ok != 0} {")

        ' The replacement test stays in force once set, so every later step also runs with the
        ' 200-iteration RelativeNormUnbalance test; CustomTol is again divided by 100, as in the
        ' first test.
        PrintLine(1, "if {$ok != 0} {")
        If UseCustomTol = True Then

            newTol = CustomTol / 100
            PrintLine(1, "test RelativeNormUnbalance  " & newTol & " 200 1;")

        Else
            PrintLine(1, "test RelativeNormUnbalance 2.e-2 200 1;")
        End If
        PrintLine(1, "set ok [analyze 1]")
        PrintLine(1, "};")
        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "algorithm NewtonLineSearch")
        PrintLine(1, "set ok [analyze 1 ]")
        PrintLine(1, "};")


        PrintLine(1, "}; ")
        PrintLine(1, "}; ")
        ' As in recordStaticANalysis, the status written here is the ok value of the final step
        ' only.
        PrintLine(1, "set ExitCode  [ open ""ExitCode.txt"" w+]")
        PrintLine(1, "puts $ExitCode  $ok")
        PrintLine(1, "close $ExitCode")

        PrintLine(1, "loadConst -time 0.0")
    End Sub

    ''' <summary>
    ''' Writes a displacement-controlled pushover for a 2D model: the control node is driven through
    ''' the target displacements listed in DispHist.out, a chain of fallback algorithms is tried on
    ''' each failed step, and element end forces are dumped to a new numbered file after every step.
    ''' </summary>
    Public Sub recordPushoverANalysis(ControlNodeid, ControlDOf, idstart, idfinish, numofSteps)
        PrintLine(1, "set IDctrlNode " & ControlNodeid)
        PrintLine(1, "set IDctrlDOF " & ControlDOf)
        PrintLine(1, "set filename ""DispHist.out""")
        ' DispHist.out is read as a single whitespace-separated Tcl list of cumulative target
        ' displacements; it must exist in the working directory when OpenSees runs.
        PrintLine(1, "set dispID [open $filename r];")
        PrintLine(1, "set disp_hist [read $dispID]")
        PrintLine(1, "close $dispID")
        PrintLine(1, "set lengthDisp [llength $disp_hist]")
        PrintLine(1, "")

        ' Pattern 2 places a unit reference load on the first DOF of the control node;
        ' DisplacementControl scales this load to reach each target displacement.
        PrintLine(1, "pattern Plain 2 Linear {; ")
        PrintLine(1, "load $IDctrlNode 1 0.0 0.0")
        PrintLine(1, "}")
        PrintLine(1, "")
        PrintLine(1, "constraints Transformation;" & vbTab & vbTab)
        PrintLine(1, "numberer RCM")
        PrintLine(1, "system SparseGeneral -piv")
        PrintLine(1, "set Tol 1.e-10;                        ")
        PrintLine(1, "set maxNumIter 6;              ")
        PrintLine(1, "set printFlag 0; ")
        PrintLine(1, "set TestType EnergyIncr ;" & vbTab)
        ' This main test is replaced inside the first fallback by "test $TestType $Tol
        ' $maxNumIter", which is EnergyIncr at 1.e-10 with 6 iterations, so after any step that
        ' reaches that fallback the remaining steps run under the stricter test.
        PrintLine(1, "test RelativeNormUnbalance 1.e-4 1000 0;")
        PrintLine(1, "set algorithmType NewtonLineSearch")
        PrintLine(1, "algorithm $algorithmType;        ")

        PrintLine(1, "")
        PrintLine(1, "set zeroD 0")
        PrintLine(1, "set D0 0.0")
        PrintLine(1, "set fid 1")
        ' Each target is turned into an increment from the previous target; for example a list of
        ' 0.1 0.3 0.6 gives steps of 0.1, 0.2 and 0.3.
        PrintLine(1, "foreach Dstep $disp_hist {")
        PrintLine(1, "set D1 $Dstep")
        PrintLine(1, "set Dincr [expr $D1 - $D0]")
        PrintLine(1, "integrator DisplacementControl $IDctrlNode $IDctrlDOF $Dincr")
        PrintLine(1, "analysis Static")
        PrintLine(1, "# ----------------------------------------------first analyze command------------------------")
        PrintLine(1, "set ok [analyze 1]")

        PrintLine(1, "# ----------------------------------------------if convergence failure-------------------------")
        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "# if analysis fails, we try some other stuff")

        PrintLine(1, "if {$ok != 0} {")
        ' The first fallback uses Newton with the initial stiffness and a displacement-increment
        ' test allowing 2000 iterations, and then restores the algorithm to $algorithmType whether
        ' or not it converged.
        PrintLine(1, "test NormDispIncr $Tol 2000 0")
        PrintLine(1, "algorithm Newton -initial")
        PrintLine(1, "set ok [analyze 1]")
        PrintLine(1, "test $TestType $Tol $maxNumIter 0")
        PrintLine(1, "algorithm $algorithmType")
        PrintLine(1, "}")

        PrintLine(1, "if {$ok != 0} {")
        ' Each later fallback runs only if the previous one also failed, and each one sets the
        ' algorithm back to $algorithmType afterwards, so the next step starts from the same base
        ' algorithm.
        PrintLine(1, "algorithm Broyden 8")
        PrintLine(1, "set ok [analyze 1 ]")
        PrintLine(1, "algorithm $algorithmType")
        PrintLine(1, "}")

        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "algorithm NewtonLineSearch 0.8")
        PrintLine(1, "set ok [analyze 1]")
        PrintLine(1, "algorithm $algorithmType")
        PrintLine(1, "}")


        PrintLine(1, "if {$ok != 0} {")
        ' If all the fallbacks fail, return -1 ends the script at this step, so stressPile files
        ' exist only for the steps that converged.
        PrintLine(1, "return -1")
        PrintLine(1, "}; # end if")
        PrintLine(1, "}; # end if")
        PrintLine(1, "set D0 $D1; # move to next step")

        ' fid starts at 1 and rises once per converged step, so stressPile1.txt holds the first
        ' step's forces; getPushoverFY relies on this numbering when it reads file k into result k
        ' - 1.
        PrintLine(1, "set stressPile  [ open ""stressPile$fid.txt"" w+]")
        ' The loop bound is exclusive: elements idstart up to idfinish - 1 are written, one line
        ' of localForces per element, in element order.
        PrintLine(1, "for {set i " & idstart & "} {$i < " & idfinish & "} {incr i} {")
        PrintLine(1, "puts $stressPile [eleResponse $i  localForces]")
        PrintLine(1, "}")
        PrintLine(1, "close $stressPile")
        PrintLine(1, "set fid [expr {$fid+1}];")

        PrintLine(1, "}; # end Dstep")

        PrintLine(1, "")

    End Sub
    ''' <summary>
    ''' 3D counterpart of recordPushoverANalysis: the reference load can point along any of the
    ''' three translational DOFs, the convergence tolerance can be overridden, and the base
    ''' algorithm is KrylovNewton.
    ''' </summary>
    Public Sub recordPushoverANalysis3D(ControlNodeid, ControlDOf, idstart, idfinish, numofSteps, dir, SetTol, Tol)
        PrintLine(1, "set IDctrlNode " & ControlNodeid)
        PrintLine(1, "set IDctrlDOF " & ControlDOf)
        PrintLine(1, "set filename ""DispHist.out""")
        PrintLine(1, "set dispID [open $filename r];")
        PrintLine(1, "set disp_hist [read $dispID]")
        PrintLine(1, "close $dispID")
        PrintLine(1, "set lengthDisp [llength $disp_hist]")
        PrintLine(1, "")

        PrintLine(1, "pattern Plain 2 Linear {; ")
        ' dir selects which of the six load components is 1: 0, 1 and 2 map to DOFs 1, 2 and 3.
        ' Any other value writes no load line, which leaves pattern 2 empty.
        If dir = 0 Then
            PrintLine(1, "load $IDctrlNode 1 0.0 0.0 0 0 0")
        ElseIf dir = 1 Then
            PrintLine(1, "load $IDctrlNode 0 1 0.0 0 0 0")
        ElseIf dir = 2 Then
            PrintLine(1, "load $IDctrlNode 0 0.0 1 0 0 0")
        End If

        PrintLine(1, "}")
        PrintLine(1, "")
        PrintLine(1, "constraints Transformation;" & vbTab & vbTab)
        PrintLine(1, "numberer RCM")
        PrintLine(1, "system SparseGeneral -piv")
        PrintLine(1, "set Tol 1.e-10;                        ")
        PrintLine(1, "set maxNumIter 6;              ")
        PrintLine(1, "set printFlag 0; ")
        PrintLine(1, "set TestType EnergyIncr ;" & vbTab)
        If SetTol = True Then
            ' Tol is divided by 100; for example Tol = 2 gives 0.02, the same value as the default
            ' 2.e-2, while the iteration limit stays at 150 either way.
            Dim tol123 As Double = Tol / 100
            PrintLine(1, "test RelativeNormUnbalance " & tol123 & " 150 1;")
        Else
            PrintLine(1, "test RelativeNormUnbalance 2.e-2 150 1;")
        End If
        ' Every fallback block below resets the algorithm to $algorithmType, so after a fallback
        ' the next step starts again with KrylovNewton.
        PrintLine(1, "set algorithmType KrylovNewton")
        PrintLine(1, "algorithm $algorithmType;        ")
        PrintLine(1, "")
        PrintLine(1, "set zeroD 0")
        PrintLine(1, "set D0 0.0")
        PrintLine(1, "set fid 1")
        PrintLine(1, "foreach Dstep $disp_hist {")
        PrintLine(1, "set D1 $Dstep")
        PrintLine(1, "set Dincr [expr $D1 - $D0]")
        PrintLine(1, "integrator DisplacementControl $IDctrlNode $IDctrlDOF $Dincr")
        PrintLine(1, "analysis Static")
        PrintLine(1, "# ----------------------------------------------first analyze command------------------------")
        PrintLine(1, "set ok [analyze 1]")

        PrintLine(1, "# ----------------------------------------------if convergence failure-------------------------")
        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "# if analysis fails, we try some other stuff")

        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "test NormDispIncr $Tol 2000 0")
        PrintLine(1, "algorithm Newton -initial")
        PrintLine(1, "set ok [analyze 1]")
        PrintLine(1, "test $TestType $Tol $maxNumIter 0")
        PrintLine(1, "algorithm $algorithmType")
        PrintLine(1, "}")

        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "algorithm Broyden 8")
        PrintLine(1, "set ok [analyze 1 ]")
        PrintLine(1, "algorithm $algorithmType")
        PrintLine(1, "}")

        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "algorithm NewtonLineSearch 0.8")
        PrintLine(1, "set ok [analyze 1]")
        PrintLine(1, "algorithm $algorithmType")
        PrintLine(1, "}")


        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "return -1")
        PrintLine(1, "}; # end if")
        PrintLine(1, "}; # end if")
        PrintLine(1, "set D0 $D1; # move to next step")

        PrintLine(1, "set stressPile  [ open ""stressPile$fid.txt"" w+]")
        PrintLine(1, "for {set i " & idstart & "} {$i < " & idfinish & "} {incr i} {")
        PrintLine(1, "puts $stressPile [eleResponse $i  localForces]")
        PrintLine(1, "}")
        PrintLine(1, "close $stressPile")
        PrintLine(1, "set fid [expr {$fid+1}];")

        PrintLine(1, "}; # end Dstep")

        PrintLine(1, "")

    End Sub

    ''' <summary>
    ''' Pushover block for the pile group, with the same step loop and fallback chain as the
    ''' single-pile versions, except that the reference load may act on any of the six DOFs and no
    ''' per-step element force files are written.
    ''' </summary>
    Public Sub recordPushoverANalysisPilegroup(ControlNodeid, ControlDOf, numofSteps, dir, SetTol, Tol)
        PrintLine(1, "set IDctrlNode " & ControlNodeid)
        PrintLine(1, "set IDctrlDOF " & ControlDOf)
        PrintLine(1, "set filename ""DispHist.out""")
        PrintLine(1, "set dispID [open $filename r];")
        PrintLine(1, "set disp_hist [read $dispID]")
        PrintLine(1, "close $dispID")
        PrintLine(1, "set lengthDisp [llength $disp_hist]")
        PrintLine(1, "")

        PrintLine(1, "pattern Plain 2 Linear {; ")
        ' dir values 0 to 5 place the unit load on DOFs 1 to 6 of the control node, covering the
        ' three forces and the three moments; any other value leaves the pattern empty.
        If dir = 0 Then
            PrintLine(1, "load $IDctrlNode 1 0.0 0.0 0 0 0")
        ElseIf dir = 1 Then
            PrintLine(1, "load $IDctrlNode 0 1 0.0 0 0 0")
        ElseIf dir = 2 Then
            PrintLine(1, "load $IDctrlNode 0 0.0 1 0 0 0")
        ElseIf dir = 3 Then
            PrintLine(1, "load $IDctrlNode 0 0 0 1 0 0")
        ElseIf dir = 4 Then
            PrintLine(1, "load $IDctrlNode 0 0.0 0 0 1 0")
        ElseIf dir = 5 Then
            PrintLine(1, "load $IDctrlNode 0 0.0 0 0 0 1")
        End If
        PrintLine(1, "}")
        PrintLine(1, "")
        PrintLine(1, "")
        PrintLine(1, "set zeroD 0")
        PrintLine(1, "set D0 0.0")
        PrintLine(1, "set fid 1")
        PrintLine(1, "foreach Dstep $disp_hist {")
        PrintLine(1, "set D1 $Dstep")
        PrintLine(1, "set Dincr [expr $D1 - $D0]")
        PrintLine(1, "integrator DisplacementControl $IDctrlNode $IDctrlDOF $Dincr")


        ' These variables are set inside the foreach body, so they are redefined on every step
        ' before the fallbacks use them. No test, system or algorithm command is written in this
        ' method, so those settings must already be in force in the script.
        PrintLine(1, "set Tol 1.e-10;                        ")
        PrintLine(1, "set maxNumIter 6;              ")
        PrintLine(1, "set TestType EnergyIncr ;" & vbTab)
        PrintLine(1, "set algorithmType NewtonLineSearch")
        ' analysis Static is issued on every step, right after the integrator is replaced with
        ' that step's increment.
        PrintLine(1, "analysis Static")
        PrintLine(1, "# ----------------------------------------------first analyze command------------------------")
        PrintLine(1, "set ok [analyze 1]")

        PrintLine(1, "# ----------------------------------------------if convergence failure-------------------------")
        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "# if analysis fails, we try some other stuff")

        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "test NormDispIncr $Tol 2000 0")
        PrintLine(1, "algorithm Newton -initial")
        PrintLine(1, "set ok [analyze 1]")
        PrintLine(1, "test $TestType $Tol $maxNumIter 0")
        PrintLine(1, "algorithm $algorithmType")
        PrintLine(1, "}")

        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "algorithm Broyden 8")
        PrintLine(1, "set ok [analyze 1 ]")
        PrintLine(1, "algorithm $algorithmType")
        PrintLine(1, "}")

        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "algorithm NewtonLineSearch 0.8")
        PrintLine(1, "set ok [analyze 1]")
        PrintLine(1, "algorithm $algorithmType")
        PrintLine(1, "}")


        PrintLine(1, "if {$ok != 0} {")
        PrintLine(1, "return -1")
        PrintLine(1, "}; # end if")
        PrintLine(1, "}; # end if")
        PrintLine(1, "set D0 $D1; # move to next step")
        PrintLine(1, "set fid [expr {$fid+1}];")
        PrintLine(1, "}; # end Dstep")
        PrintLine(1, "")

    End Sub

    ''' <summary>
    ''' Reads disp.txt, one row per result point in file order, into stress.PYpileRES as DX, DZ and
    ''' RY, optionally rotating the two displacements by angle degrees. PYpileRES must have at least
    ''' as many entries as the file has lines.
    ''' </summary>
    Sub getDisplacements(url As String, ByRef stress As MOD_HelicalPileResults.StressPoint, angle As Single)
        Dim filelocation = url & "disp.txt"
        If My.Computer.FileSystem.FileExists(filelocation) Then

            Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(filelocation)
            Dim line2 As String()

            Dim i2 = 0

            Do While (file2.EndOfStream = False)


                ' With RemoveEmptyEntries, any run of spaces acts as a single separator, so "1.0
                ' 2.0" yields two fields; tabs are not treated as separators.
                line2 = (file2.ReadLine().Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))
                If angle = 0 Then
                    stress.PYpileRES(i2).DX = CDbl(line2(0))
                    stress.PYpileRES(i2).DZ = CDbl(line2(1))

                    stress.PYpileRES(i2).RY = CDbl(line2(2))
                    ' Only the two displacements are scaled by GeneralInfo.ConvLD; the rotation RY
                    ' is stored exactly as read.
                    stress.PYpileRES(i2).DX *= GeneralInfo.ConvLD
                    stress.PYpileRES(i2).DZ *= GeneralInfo.ConvLD
                    i2 = i2 + 1

                Else
                    ' angle is in degrees. With angle = 90, DX takes column 1 and DZ takes column
                    ' 0 negated.
                    stress.PYpileRES(i2).DX = CDbl(line2(0)) * Math.Cos(angle * 2 * Math.PI / 360.0) + CDbl(line2(1)) * Math.Sin(angle * 2 * Math.PI / 360.0)
                    ' A plane rotation applied before the ConvLD scaling; for example, at angle =
                    ' 45 a row of 1 0 gives DX = 0.7071 and DZ = -0.7071.
                    stress.PYpileRES(i2).DZ = CDbl(line2(1)) * Math.Cos(angle * 2 * Math.PI / 360.0) - CDbl(line2(0)) * Math.Sin(angle * 2 * Math.PI / 360.0)

                    stress.PYpileRES(i2).RY = CDbl(line2(2))
                    stress.PYpileRES(i2).DX *= GeneralInfo.ConvLD
                    stress.PYpileRES(i2).DZ *= GeneralInfo.ConvLD
                    i2 = i2 + 1
                End If

            Loop

            file2.Dispose()

        End If

    End Sub
    ''' <summary>
    ''' Reads stressPY.txt and stores, for each row, the force in column 0 together with that force
    ''' divided by the node's ProjectionLength. Rows line up by index with both nodes and PYpileRES.
    ''' </summary>
    Function getPYstress(url As String, ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef nodes As List(Of meshNodePY))
        Dim stressloc As String = url & "/stressPY.txt"
        If Not My.Computer.FileSystem.FileExists(stressloc) Then
            ' The function also ends without a value after a successful read, so callers get
            ' Nothing either way and cannot tell from the result whether the file was present.
            Return Nothing
        End If
        ''Read pystress
        Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(stressloc)
        Dim line2 As String()

        Dim i2 = 0

        Do While (file2.EndOfStream = False)


            line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

            ' The distributed reaction is the nodal force over the length the node represents; for
            ' example a force of 10 with ProjectionLength 0.5 gives 20. A zero length gives an
            ' infinite result from the floating-point division.
            stress.PYpileRES(i2).HReaction_XX = CDbl(line2(0)) / nodes(i2).ProjectionLength
            stress.PYpileRES(i2).FReaction_XX = CDbl(line2(0))

            i2 = i2 + 1


        Loop
        file2.Dispose()
    End Function
    ''' <summary>
    ''' Reads stressPile.txt, one line of six end forces per element, splitting each line between
    ''' the element's own row and the row above it in stress.PYpileRES.
    ''' </summary>
    Function getPileStress(url As String, ByRef stress As MOD_HelicalPileResults.StressPoint)
        Dim stressloc As String = url & "/stressPile.txt"
        If Not My.Computer.FileSystem.FileExists(stressloc) Then
            Return Nothing
        End If
        ''Read pystress
        Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(stressloc)
        Dim line2 As String()

        Dim i2 = 0

        Do While (file2.EndOfStream = False)


            line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

            ' Column mapping: 0 goes to Paxial, 1 to VBOT_XX and 2 to MBOT_XX of row i2; column 3,
            ' negated, goes to PaxialBot of row i2; columns 4 and 5, negated, go to VTOP_XX and
            ' MTOP_XX of row i2 + 1.
            stress.PYpileRES(i2).Paxial = CDbl(line2(0))
            stress.PYpileRES(i2).PaxialBot = -CDbl(line2(3))

            stress.PYpileRES(i2).MBOT_XX = CDbl(line2(2))
            ' Because the second end is written to row i2 + 1, PYpileRES needs one more entry than
            ' the file has lines. For example 10 elements fill rows 0 to 10, and row 0 never
            ' receives a TOP value.
            stress.PYpileRES(i2 + 1).MTOP_XX = -CDbl(line2(5))
            stress.PYpileRES(i2).VBOT_XX = CDbl(line2(1))
            stress.PYpileRES(i2 + 1).VTOP_XX = -CDbl(line2(4))


            i2 = i2 + 1


        Loop
        file2.Dispose()
    End Function


    ''' <summary>
    ''' Reads the pushover curve from PushoverOut.out into PY, then takes, for each step, the signed
    ''' end moment with the largest magnitude from that step's stressPile file.
    ''' </summary>
    Sub getPushoverFY(url As String, ByRef PY() As MOD_HelicalPileResults.LateralPilePushOverResult, Optional dir As Integer = 0)

        Dim filelocation = url & "PushoverOut.out"
        If My.Computer.FileSystem.FileExists(filelocation) Then
            Dim dirin1 = 0
            Dim dirin2 = 0


            Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(filelocation)
            Dim line2 As String()
            Dim i2 = 0

            Do While (file2.EndOfStream = False)


                line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))
                PY(i2).Fx = CDbl(line2(0))
                ' Column 0 is stored unchanged as Fx, and column 1 is divided by
                ' GeneralInfo.ConvDX to give DX.
                PY(i2).DX = CDbl(line2(1)) / GeneralInfo.ConvDX
                i2 = i2 + 1


            Loop
            file2.Dispose()
            ' Picks the two columns compared in each 12-value force line: dir 0 uses 5 and 11, dir
            ' 1 uses 4 and 10. These are the columns getPileStress3dsingle maps to MBOT_XX/MTOP_XX
            ' and MBOT_YY/MTOP_YY respectively.
            If dir = 0 Then
                dirin1 = 5
                dirin2 = 11
            ElseIf dir = 1 Then
                dirin1 = 4
                dirin2 = 10
            End If
            ' The loop stops at the smaller of the array length and the number of curve points
            ' read, so a longer file never writes past the end of PY.
            For k = 1 To Math.Min(PY.Length, i2)

                filelocation = url & "stressPile" & k & ".txt"
                file2 = New System.IO.StreamReader(filelocation)
                Dim mx As Single = 0
                Do While (file2.EndOfStream = False)

                    line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))
                    ' The sign of the largest-magnitude value is kept, and strict > keeps the
                    ' first of two equal magnitudes; for example entries of 2.5 and -3.2 leave mx
                    ' = -3.2.
                    If Math.Abs(CSng(line2(dirin1))) > Math.Abs(mx) Then mx = CSng(line2(dirin1))
                    If Math.Abs(CSng(line2(dirin2))) > Math.Abs(mx) Then mx = CSng(line2(dirin2))
                Loop
                ' File k belongs to pushover step k, which is stored at index k - 1 alongside the
                ' Fx and DX read from curve line k.
                PY(k - 1).M = mx
                file2.Dispose()
            Next k
        End If

    End Sub

    ''' <summary>
    ''' Pile-group form of the curve reader: it replaces the contents of Spush and Upush with
    ''' columns 0 and 1 of PushoverOut.out, without any unit conversion.
    ''' </summary>
    Sub getPushoverFYpilegroup(url As String, ByRef PY As MOD_PileCapResults.PileCapMeshResults, Optional dir As Integer = 0)

        Dim filelocation = url & "PushoverOut.out"
        If My.Computer.FileSystem.FileExists(filelocation) Then


            Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(filelocation)
            Dim line2 As String()
            Dim i2 = 0
            ' The lists are cleared only when the file exists, so when it is missing the previous
            ' run's curve stays in place.
            PY.Spush.Clear()
            PY.Upush.Clear()
            Do While (file2.EndOfStream = False)


                line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))
                PY.Spush.Add(CDbl(line2(0)))
                PY.Upush.Add(CDbl(line2(1)))
                i2 = i2 + 1


            Loop
            file2.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Reads disp{index}.txt, where each row has six values, into the translations and rotations of
    ''' stress.PYpileRES. Translations are rounded and then scaled by ConvLD; rotations are stored
    ''' as read.
    ''' </summary>
    Sub getDisplacementsPilegroup(index As String, url As String, ByRef stress As MOD_HelicalPileResults.StressPoint, angle As Single, Optional planangle As Single = 0)
        Dim filelocation = url & "disp" & index & ".txt"
        If My.Computer.FileSystem.FileExists(filelocation) Then

            Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(filelocation)
            Dim line2 As String()

            Dim i2 = 0

            Do While (file2.EndOfStream = False)

                line2 = (file2.ReadLine().Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

                stress.PYpileRES(i2).DX = CDbl(line2(0))
                stress.PYpileRES(i2).DY = CDbl(line2(1))
                stress.PYpileRES(i2).DZ = CDbl(line2(2))
                ' Columns 3 and 4 are assigned crosswise: column 4 goes to RX and column 3 goes to
                ' RY, while column 5 goes straight to RZ.
                stress.PYpileRES(i2).RX = CDbl(line2(4))
                stress.PYpileRES(i2).RY = CDbl(line2(3))
                stress.PYpileRES(i2).RZ = CDbl(line2(5))
                ' Rounding to 12 decimals removes numerical noise before scaling; for example
                ' 1.0E-13 becomes 0, which is then scaled to 0.
                stress.PYpileRES(i2).DX = Math.Round(stress.PYpileRES(i2).DX, 12)
                stress.PYpileRES(i2).DY = Math.Round(stress.PYpileRES(i2).DY, 12)
                stress.PYpileRES(i2).DZ = Math.Round(stress.PYpileRES(i2).DZ, 12)
                stress.PYpileRES(i2).DX *= GeneralInfo.ConvLD
                stress.PYpileRES(i2).DY *= GeneralInfo.ConvLD
                stress.PYpileRES(i2).DZ *= GeneralInfo.ConvLD
                i2 = i2 + 1


            Loop
            file2.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Reads one mode shape for one pile from eigen{eigenmode}pile{index}.txt into the DxEigen,
    ''' DyEigen and DzEigen arrays of each row. The values are rounded but not unit-scaled, and
    ''' rotations are not read.
    ''' </summary>
    Sub getDisplacementsPilegroupEigen(index As String, ByRef eigenmode As Integer, url As String, ByRef stress As MOD_HelicalPileResults.StressPoint, angle As Single, Optional planangle As Single = 0)
        Dim filelocation = url & "eigen" & eigenmode & "pile" & index & ".txt"
        If My.Computer.FileSystem.FileExists(filelocation) Then

            Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(filelocation)
            Dim line2 As String()

            Dim i2 = 0

            Do While (file2.EndOfStream = False)

                line2 = (file2.ReadLine().Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

                ' eigenmode counts from 1 and is stored at index eigenmode - 1, so mode 1 fills
                ' slot 0; each row's eigen arrays must already be large enough for that slot.
                stress.PYpileRES(i2).DxEigen(eigenmode - 1) = CDbl(line2(0))
                stress.PYpileRES(i2).DyEigen(eigenmode - 1) = CDbl(line2(1))
                stress.PYpileRES(i2).DzEigen(eigenmode - 1) = CDbl(line2(2))

                stress.PYpileRES(i2).DxEigen(eigenmode - 1) = Math.Round(stress.PYpileRES(i2).DxEigen(eigenmode - 1), 12)
                stress.PYpileRES(i2).DyEigen(eigenmode - 1) = Math.Round(stress.PYpileRES(i2).DyEigen(eigenmode - 1), 12)
                stress.PYpileRES(i2).DzEigen(eigenmode - 1) = Math.Round(stress.PYpileRES(i2).DzEigen(eigenmode - 1), 12)

                i2 = i2 + 1


            Loop
            file2.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Single-pile 3D version of getDisplacementsPilegroup, reading disp.txt with the same column
    ''' mapping, the same rounding and the same ConvLD scaling.
    ''' </summary>
    Sub getDisplacements3dsingle(url As String, ByRef stress As MOD_HelicalPileResults.StressPoint, angle As Single)
        Dim filelocation = url & "disp.txt"
        If My.Computer.FileSystem.FileExists(filelocation) Then

            Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(filelocation)
            Dim line2 As String()

            Dim i2 = 0

            Do While (file2.EndOfStream = False)

                line2 = (file2.ReadLine().Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

                stress.PYpileRES(i2).DX = CDbl(line2(0))
                stress.PYpileRES(i2).DY = CDbl(line2(1))
                stress.PYpileRES(i2).DZ = CDbl(line2(2))
                stress.PYpileRES(i2).RX = CDbl(line2(4))
                stress.PYpileRES(i2).RY = CDbl(line2(3))
                stress.PYpileRES(i2).RZ = CDbl(line2(5))
                stress.PYpileRES(i2).DX = Math.Round(stress.PYpileRES(i2).DX, 12)
                stress.PYpileRES(i2).DY = Math.Round(stress.PYpileRES(i2).DY, 12)
                stress.PYpileRES(i2).DZ = Math.Round(stress.PYpileRES(i2).DZ, 12)
                stress.PYpileRES(i2).DX *= GeneralInfo.ConvLD
                stress.PYpileRES(i2).DY *= GeneralInfo.ConvLD
                stress.PYpileRES(i2).DZ *= GeneralInfo.ConvLD
                i2 = i2 + 1


            Loop
            file2.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Reads time step tid from disp{tid}.txt into stress.PYpileRESDyn(tid), using the same
    ''' columns, rounding and scaling as getDisplacements3dsingle.
    ''' </summary>
    Sub getDisplacements3dsingleDyna(url As String, ByRef tid As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint, angle As Single)
        Dim filelocation = url & "disp" & tid & ".txt"
        If My.Computer.FileSystem.FileExists(filelocation) Then

            Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(filelocation)
            Dim line2 As String()

            Dim i2 = 0

            Do While (file2.EndOfStream = False)

                line2 = (file2.ReadLine().Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

                ' tid is used both in the file name and directly as the outer index without any
                ' offset, so disp0.txt fills PYpileRESDyn(0); that inner array must already exist
                ' and be long enough.
                stress.PYpileRESDyn(tid)(i2).DX = CDbl(line2(0))
                stress.PYpileRESDyn(tid)(i2).DY = CDbl(line2(1))
                stress.PYpileRESDyn(tid)(i2).DZ = CDbl(line2(2))
                stress.PYpileRESDyn(tid)(i2).RX = CDbl(line2(4))
                stress.PYpileRESDyn(tid)(i2).RY = CDbl(line2(3))
                stress.PYpileRESDyn(tid)(i2).RZ = CDbl(line2(5))
                stress.PYpileRESDyn(tid)(i2).DX = Math.Round(stress.PYpileRESDyn(tid)(i2).DX, 12)
                stress.PYpileRESDyn(tid)(i2).DY = Math.Round(stress.PYpileRESDyn(tid)(i2).DY, 12)
                stress.PYpileRESDyn(tid)(i2).DZ = Math.Round(stress.PYpileRESDyn(tid)(i2).DZ, 12)
                stress.PYpileRESDyn(tid)(i2).DX *= GeneralInfo.ConvLD
                stress.PYpileRESDyn(tid)(i2).DY *= GeneralInfo.ConvLD
                stress.PYpileRESDyn(tid)(i2).DZ *= GeneralInfo.ConvLD
                i2 = i2 + 1


            Loop
            file2.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Pile-group version of the dynamic displacement reader: the file name combines pile pindex
    ''' and step tid, and the values go into PYpileRESDyn(tid).
    ''' </summary>
    Sub getDisplacementsgroupDyna(url As String, ByRef pindex As String, ByRef tid As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint, angle As Single)
        Dim filelocation = url & "disp" & pindex & "dyn" & tid & ".txt"
        If My.Computer.FileSystem.FileExists(filelocation) Then

            Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(filelocation)
            Dim line2 As String()

            Dim i2 = 0

            Do While (file2.EndOfStream = False)

                line2 = (file2.ReadLine().Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

                stress.PYpileRESDyn(tid)(i2).DX = CDbl(line2(0))
                stress.PYpileRESDyn(tid)(i2).DY = CDbl(line2(1))
                stress.PYpileRESDyn(tid)(i2).DZ = CDbl(line2(2))
                stress.PYpileRESDyn(tid)(i2).RX = CDbl(line2(4))
                stress.PYpileRESDyn(tid)(i2).RY = CDbl(line2(3))
                stress.PYpileRESDyn(tid)(i2).RZ = CDbl(line2(5))
                stress.PYpileRESDyn(tid)(i2).DX = Math.Round(stress.PYpileRESDyn(tid)(i2).DX, 12)
                stress.PYpileRESDyn(tid)(i2).DY = Math.Round(stress.PYpileRESDyn(tid)(i2).DY, 12)
                stress.PYpileRESDyn(tid)(i2).DZ = Math.Round(stress.PYpileRESDyn(tid)(i2).DZ, 12)
                stress.PYpileRESDyn(tid)(i2).DX *= GeneralInfo.ConvLD
                stress.PYpileRESDyn(tid)(i2).DY *= GeneralInfo.ConvLD
                stress.PYpileRESDyn(tid)(i2).DZ *= GeneralInfo.ConvLD
                i2 = i2 + 1


            Loop
            file2.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Pile-group 3D version of getPYstress: columns 0 and 1 give the X and Y nodal forces and,
    ''' divided by ProjectionLength, the matching distributed reactions, for pile index.
    ''' </summary>
    Function getPYstressPilegroup(index As String, url As String, ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef nodes As List(Of meshNodePY))
        Dim stressloc As String = url & "/stressPY" & index & ".txt"
        If Not My.Computer.FileSystem.FileExists(stressloc) Then
            Return Nothing
        End If
        ''Read pystress
        Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(stressloc)
        Dim line2 As String()

        Dim i2 = 0

        Do While (file2.EndOfStream = False)


            line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

            stress.PYpileRES(i2).HReaction_XX = CDbl(line2(0)) / nodes(i2).ProjectionLength
            stress.PYpileRES(i2).HReaction_YY = CDbl(line2(1)) / nodes(i2).ProjectionLength
            stress.PYpileRES(i2).FReaction_XX = CDbl(line2(0))
            stress.PYpileRES(i2).FReaction_YY = CDbl(line2(1))
            ' Rounding to 8 decimals happens after the division, so it applies to the distributed
            ' values as computed and not to the raw forces used to derive them.
            stress.PYpileRES(i2).HReaction_XX = Math.Round(stress.PYpileRES(i2).HReaction_XX, 8)
            stress.PYpileRES(i2).HReaction_YY = Math.Round(stress.PYpileRES(i2).HReaction_YY, 8)
            stress.PYpileRES(i2).FReaction_XX = Math.Round(stress.PYpileRES(i2).FReaction_XX, 8)
            stress.PYpileRES(i2).FReaction_YY = Math.Round(stress.PYpileRES(i2).FReaction_YY, 8)

            i2 = i2 + 1


        Loop
        file2.Dispose()
    End Function

    ''' <summary>
    ''' Single-pile 3D version of getPYstressPilegroup, reading stressPY.txt with the same
    ''' two-column mapping and rounding.
    ''' </summary>
    Function getPYstress3dsingle(url As String, ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef nodes As List(Of meshNodePY))
        Dim stressloc As String = url & "/stressPY.txt"
        If Not My.Computer.FileSystem.FileExists(stressloc) Then
            Return Nothing
        End If
        ''Read pystress
        Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(stressloc)
        Dim line2 As String()

        Dim i2 = 0

        Do While (file2.EndOfStream = False)


            line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

            stress.PYpileRES(i2).HReaction_XX = CDbl(line2(0)) / nodes(i2).ProjectionLength
            stress.PYpileRES(i2).HReaction_YY = CDbl(line2(1)) / nodes(i2).ProjectionLength
            stress.PYpileRES(i2).FReaction_XX = CDbl(line2(0))
            stress.PYpileRES(i2).FReaction_YY = CDbl(line2(1))
            stress.PYpileRES(i2).HReaction_XX = Math.Round(stress.PYpileRES(i2).HReaction_XX, 8)
            stress.PYpileRES(i2).HReaction_YY = Math.Round(stress.PYpileRES(i2).HReaction_YY, 8)
            stress.PYpileRES(i2).FReaction_XX = Math.Round(stress.PYpileRES(i2).FReaction_XX, 8)
            stress.PYpileRES(i2).FReaction_YY = Math.Round(stress.PYpileRES(i2).FReaction_YY, 8)

            i2 = i2 + 1


        Loop
        file2.Dispose()
    End Function

    ''' <summary>
    ''' Dynamic form of getPYstress3dsingle: file stressPY{t}.txt fills PYpileRESDyn(t), with t used
    ''' directly as the index, while nodes supplies the ProjectionLength for each row.
    ''' </summary>
    Function getPYstress3dsingleDyna(url As String, ByRef t As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef nodes As List(Of meshNodePY))
        Dim stressloc As String = url & "/stressPY" & t & ".txt"
        If Not My.Computer.FileSystem.FileExists(stressloc) Then
            Return Nothing
        End If
        ''Read pystress
        Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(stressloc)
        Dim line2 As String()

        Dim i2 = 0

        Do While (file2.EndOfStream = False)


            line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

            stress.PYpileRESDyn(t)(i2).HReaction_XX = CDbl(line2(0)) / nodes(i2).ProjectionLength
            stress.PYpileRESDyn(t)(i2).HReaction_YY = CDbl(line2(1)) / nodes(i2).ProjectionLength
            stress.PYpileRESDyn(t)(i2).FReaction_XX = CDbl(line2(0))
            stress.PYpileRESDyn(t)(i2).FReaction_YY = CDbl(line2(1))
            stress.PYpileRESDyn(t)(i2).HReaction_XX = Math.Round(stress.PYpileRESDyn(t)(i2).HReaction_XX, 8)
            stress.PYpileRESDyn(t)(i2).HReaction_YY = Math.Round(stress.PYpileRESDyn(t)(i2).HReaction_YY, 8)
            stress.PYpileRESDyn(t)(i2).FReaction_XX = Math.Round(stress.PYpileRESDyn(t)(i2).FReaction_XX, 8)
            stress.PYpileRESDyn(t)(i2).FReaction_YY = Math.Round(stress.PYpileRESDyn(t)(i2).FReaction_YY, 8)

            i2 = i2 + 1


        Loop
        file2.Dispose()
    End Function

    ''' <summary>
    ''' Pile-group dynamic form: the file name combines pile pindex and step t, and rows go into
    ''' PYpileRESDyn(t) with the same mapping and rounding.
    ''' </summary>
    Function getPYstressGroupDyna(url As String, ByRef pindex As String, ByRef t As Integer, ByRef stress As MOD_HelicalPileResults.StressPoint, ByRef nodes As List(Of meshNodePY))
        Dim stressloc As String = url & "/stressPY" & pindex & "dyn" & t & ".txt"
        If Not My.Computer.FileSystem.FileExists(stressloc) Then
            Return Nothing
        End If
        ''Read pystress
        Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(stressloc)
        Dim line2 As String()

        Dim i2 = 0

        Do While (file2.EndOfStream = False)


            line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

            stress.PYpileRESDyn(t)(i2).HReaction_XX = CDbl(line2(0)) / nodes(i2).ProjectionLength
            stress.PYpileRESDyn(t)(i2).HReaction_YY = CDbl(line2(1)) / nodes(i2).ProjectionLength
            stress.PYpileRESDyn(t)(i2).FReaction_XX = CDbl(line2(0))
            stress.PYpileRESDyn(t)(i2).FReaction_YY = CDbl(line2(1))
            stress.PYpileRESDyn(t)(i2).HReaction_XX = Math.Round(stress.PYpileRESDyn(t)(i2).HReaction_XX, 8)
            stress.PYpileRESDyn(t)(i2).HReaction_YY = Math.Round(stress.PYpileRESDyn(t)(i2).HReaction_YY, 8)
            stress.PYpileRESDyn(t)(i2).FReaction_XX = Math.Round(stress.PYpileRESDyn(t)(i2).FReaction_XX, 8)
            stress.PYpileRESDyn(t)(i2).FReaction_YY = Math.Round(stress.PYpileRESDyn(t)(i2).FReaction_YY, 8)

            i2 = i2 + 1


        Loop
        file2.Dispose()
    End Function

    ''' <summary>
    ''' Reads the 12 end forces per element for one pile from stressPile{index}.txt; as in
    ''' getPileStress, the second-end values go to row i2 + 1, so PYpileRES needs one more entry
    ''' than the file has lines.
    ''' </summary>
    Function getPileStressPilegroup(index As String, url As String, ByRef stress As MOD_HelicalPileResults.StressPoint)
        Dim stressloc As String = url & "/stressPile" & index & ".txt"
        If Not My.Computer.FileSystem.FileExists(stressloc) Then
            Return Nothing
        End If
        ''Read pystress
        Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(stressloc)
        Dim line2 As String()

        Dim i2 = 0

        Do While (file2.EndOfStream = False)


            line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

            ' Column 0 gives Paxial and column 6, negated, gives PaxialBot. Columns 1 and 2 give
            ' the bottom shears, columns 4 and 5 the bottom moments in YY and XX, and columns 7,
            ' 8, 10 and 11, negated, give the matching top values of the next row.
            stress.PYpileRES(i2).Paxial = CDbl(line2(0))
            stress.PYpileRES(i2).PaxialBot = -CDbl(line2(6))

            stress.PYpileRES(i2).MBOT_XX = CDbl(line2(5))
            stress.PYpileRES(i2 + 1).MTOP_XX = -CDbl(line2(11))
            stress.PYpileRES(i2).MBOT_YY = CDbl(line2(4))
            stress.PYpileRES(i2 + 1).MTOP_YY = -CDbl(line2(10))
            stress.PYpileRES(i2).VBOT_XX = CDbl(line2(1))
            stress.PYpileRES(i2 + 1).VTOP_XX = -CDbl(line2(7))
            stress.PYpileRES(i2).VBOT_YY = CDbl(line2(2))
            stress.PYpileRES(i2 + 1).VTOP_YY = -CDbl(line2(8))
            stress.PYpileRES(i2).MBOT_XX = Math.Round(stress.PYpileRES(i2).MBOT_XX, 8)
            stress.PYpileRES(i2 + 1).MTOP_XX = Math.Round(stress.PYpileRES(i2 + 1).MTOP_XX, 8)
            stress.PYpileRES(i2).MBOT_YY = Math.Round(stress.PYpileRES(i2).MBOT_YY, 8)
            stress.PYpileRES(i2 + 1).MTOP_YY = Math.Round(stress.PYpileRES(i2 + 1).MTOP_YY, 8)
            stress.PYpileRES(i2).VBOT_XX = Math.Round(stress.PYpileRES(i2).VBOT_XX, 8)
            stress.PYpileRES(i2 + 1).VTOP_XX = Math.Round(stress.PYpileRES(i2 + 1).VTOP_XX, 8)
            stress.PYpileRES(i2).VBOT_YY = Math.Round(stress.PYpileRES(i2).VBOT_YY, 8)
            stress.PYpileRES(i2 + 1).VTOP_YY = Math.Round(stress.PYpileRES(i2 + 1).VTOP_YY, 8)

            i2 = i2 + 1


        Loop
        file2.Dispose()
    End Function


    ''' <summary>
    ''' Single-pile 3D version of getPileStressPilegroup, reading stressPile.txt with the same
    ''' 12-column mapping, sign changes and 8-decimal rounding.
    ''' </summary>
    Function getPileStress3dsingle(url As String, ByRef stress As MOD_HelicalPileResults.StressPoint)
        Dim stressloc As String = url & "/stressPile.txt"
        If Not My.Computer.FileSystem.FileExists(stressloc) Then
            Return Nothing
        End If
        ''Read pystress
        Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(stressloc)
        Dim line2 As String()

        Dim i2 = 0

        Do While (file2.EndOfStream = False)


            line2 = (file2.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries))

            stress.PYpileRES(i2).Paxial = CDbl(line2(0))
            stress.PYpileRES(i2).PaxialBot = -CDbl(line2(6))

            stress.PYpileRES(i2).MBOT_XX = CDbl(line2(5))
            stress.PYpileRES(i2 + 1).MTOP_XX = -CDbl(line2(11))
            stress.PYpileRES(i2).MBOT_YY = CDbl(line2(4))
            stress.PYpileRES(i2 + 1).MTOP_YY = -CDbl(line2(10))
            stress.PYpileRES(i2).VBOT_XX = CDbl(line2(1))
            stress.PYpileRES(i2 + 1).VTOP_XX = -CDbl(line2(7))
            stress.PYpileRES(i2).VBOT_YY = CDbl(line2(2))
            stress.PYpileRES(i2 + 1).VTOP_YY = -CDbl(line2(8))
            stress.PYpileRES(i2).MBOT_XX = Math.Round(stress.PYpileRES(i2).MBOT_XX, 8)
            stress.PYpileRES(i2 + 1).MTOP_XX = Math.Round(stress.PYpileRES(i2 + 1).MTOP_XX, 8)
            stress.PYpileRES(i2).MBOT_YY = Math.Round(stress.PYpileRES(i2).MBOT_YY, 8)
            stress.PYpileRES(i2 + 1).MTOP_YY = Math.Round(stress.PYpileRES(i2 + 1).MTOP_YY, 8)
            stress.PYpileRES(i2).VBOT_XX = Math.Round(stress.PYpileRES(i2).VBOT_XX, 8)
            stress.PYpileRES(i2 + 1).VTOP_XX = Math.Round(stress.PYpileRES(i2 + 1).VTOP_XX, 8)
            stress.PYpileRES(i2).VBOT_YY = Math.Round(stress.PYpileRES(i2).VBOT_YY, 8)
            stress.PYpileRES(i2 + 1).VTOP_YY = Math.Round(stress.PYpileRES(i2 + 1).VTOP_YY, 8)

            i2 = i2 + 1


        Loop
        file2.Dispose()
    End Function


    ''' <summary>
    ''' Reads the convergence flag that the static analysis blocks write to ExitCode.txt and reports
    ''' it through ExitcodeP and, when nonzero, a message box; nothing changes if the file is
    ''' absent.
    ''' </summary>
    Public Sub getExitCode(url As String, Optional ByRef ExitcodeP As Integer = 0)
        Dim exitCodeLocal As Integer
        Dim filelocation = url & "ExitCode.txt"
        If My.Computer.FileSystem.FileExists(filelocation) Then

            Dim file2 As System.IO.StreamReader = New System.IO.StreamReader(filelocation)
            Dim i2 = 0

            ' Each line overwrites the previous value, so the last line wins. An empty file leaves
            ' exitCodeLocal at 0, and a line that is not an integer makes CInt throw.
            Do While (file2.EndOfStream = False)


                exitCodeLocal = CInt(file2.ReadLine())
                i2 = i2 + 1
            Loop
            file2.Dispose()

            ' Unlike RunTcl, this assigns the value even when it is 0, so a successful run clears
            ' any earlier failure code held by the caller.
            ExitcodeP = exitCodeLocal
            ' The message appears only for a nonzero code, and only when
            ' SkipLateralAnalysisMessages is False.
            If exitCodeLocal <> 0 AndAlso SkipLateralAnalysisMessages = False Then
                MsgBox("Analysis Error " & exitCodeLocal & ": ''the System failed to converge. Lateral Analysis has not been completed''. ", MsgBoxStyle.Critical)
            End If

        End If

    End Sub

End Module
