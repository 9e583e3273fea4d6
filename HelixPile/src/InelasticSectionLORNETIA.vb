''' <summary>
''' Fibre section of a bridge pier (ConcreteCircularLORNETIA, ConcreteRecHollowLORNETIA): the
''' OpenSees fibre section writer of InelasticSection plus the section-optimisation script.
''' </summary>
Public Class InelasticSectionLORNETIA
    Inherits InelasticSection

    ''' <summary>
    ''' Writes (to file number 1, after the section) a moment-curvature run of section 1 on a
    ''' zero-length element: axial load nd kept constant, then curvature about z in steps of
    ''' 1/(ndc·nds). SectionOptim.out gets one line "0 M1 M2 M3", the moments at curvatures
    ''' 0.002, 0.01 and 0.03, which SECOPTgetvalue reads back.
    ''' </summary>
    Public Sub WriteOptimizeTCL(ByVal nd As Double, ByVal ndc As Double, ByVal nds As Double)
        PrintLine(1, "node 1 0 0 0")
        PrintLine(1, "node 2 0 0 0")
        PrintLine(1, "fix 1 1 1 1 1 1 1")
        PrintLine(1, "fix 2 0 1 1 1 1 0")
        PrintLine(1, "element zeroLengthSection 1 1 2 1")
        PrintLine(1, "pattern Plain 1 Linear { load 2 " & nd & " 0 0 0 0 0 }")
        PrintLine(1, "constraints Plain; numberer Plain; system BandGeneral; test NormDispIncr 1.0e-8 50; algorithm Newton")
        PrintLine(1, "integrator LoadControl 0.1; analysis Static; analyze 10; loadConst -time 0.0")
        PrintLine(1, "pattern Plain 2 Linear { load 2 0 0 0 0 0 1 }")
        PrintLine(1, "set dK [expr 1.0/(" & ndc & "*" & nds & ")]")
        PrintLine(1, "integrator DisplacementControl 2 6 $dK; analysis Static")
        PrintLine(1, "set M {}; set K 0.0")
        PrintLine(1, "foreach Kt {0.002 0.01 0.03} { analyze [expr int(($Kt-$K)/$dK)]; set K $Kt; reactions; lappend M [expr -[nodeReaction 1 6]] }")
        PrintLine(1, "set fo [open SectionOptim.out w]; puts $fo ""0 [join $M { }]""; close $fo")
    End Sub
End Class
