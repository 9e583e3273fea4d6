''' <summary>
''' Writes OpenSees Tcl commands to file number 1. modalAnalysis emits a script that solves for the
''' requested number of eigenvalues and stores each period in AnalysisResults/periods.txt, one per
''' line.
''' </summary>
Module OpenSeesAnalysis

    Sub modalAnalysis(ByVal NumModals)
        PrintLine(1, "######## EIGEN VECTORS, PERIOD #######")
        PrintLine(1, "set lambda [eigen  " & NumModals & "];", TAB(1))
        PrintLine(1, "set pi 3.141593", TAB(1))
        PrintLine(1, "set or 1", TAB(1))
        PrintLine(1, "foreach lam $lambda {", TAB(1))
        ' The period is T = 2π/√λ. For λ = 39.478, √λ ≈ 6.2832, so T ≈ 1.0.
        PrintLine(1, "lappend T($or) [expr (2*$pi)/sqrt($lam)]", TAB(1))
        PrintLine(1, "set or  [expr {$or+1}]", TAB(1))
        PrintLine(1, "}", TAB(1))
        PrintLine(1, TAB(1))
        PrintLine(1, "set file3  [ open " & """AnalysisResults/periods.txt""" & " w+]", TAB(1))
        PrintLine(1, "for {set i 1} {$i < " & NumModals + 1 & "} {incr i} {", TAB(1))
        PrintLine(1, "puts $file3 $T($i)", TAB(1))
        PrintLine(1, "}", TAB(1))
        PrintLine(1, "close $file3", TAB(1))

    End Sub

    Sub staticAnalysis()

    End Sub
    Sub DynamicAnalysis()

    End Sub
End Module
