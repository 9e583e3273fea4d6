Module TrapezoidalLoadCalc

    Friend Sub loadReturn(ByRef Lo As Double, ByRef Pb As Double, ByRef Fx As Double, ByRef M As Double, ByRef H1 As Double, ByRef H2 As Double, ByRef Pmax As Double)

        'calculates H2 for a two segment trapezoidal load calc that follows the equation linear2 = Pb + Pmax * H2 / Lo, H1+H2 = Lo,
        'linear Pb load is uniform for all segments of the pile, and H1 + H2 are the height of each corresponding load, Lo is the total meters on which to distrubute the load


        H2 = ((3 * M - Fx * Lo) / (-Pb * Lo / 2 + Fx))
        ' Pmax and H1 both use the H2 just found. Fx equal to Pb·Lo/2 zeroes the H2 denominator.
        Pmax = (2 * Fx - H2 * Pb) / Lo
        H1 = Lo - H2

    End Sub
End Module
