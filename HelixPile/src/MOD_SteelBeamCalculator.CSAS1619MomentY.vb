Imports System.Math
Imports HelixPile.MOD_SteelBeams

Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        Public Function CSA_S16_19_Mry(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef IsClass As Integer, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result) As Double


            Dim myLamdbax = (MyB.Ly * MyB.Ky * MyI.ConvLD / MyS.rY)
            ' Both capacities are already in output moment units; for example, Zyy = 100, Fy = 350
            ' and both conversions at 1 give Mpx = 35000, so a class 1-2 section later returns
            ' 31500.
            Dim Mpx = MyS.Zyy * MyS.Fy * MyI.ConvFY * MyI.ConvDX
            Dim MyS_yy = MyS.Syy * MyS.Fy * MyI.ConvFY * MyI.ConvDX

            'Parameter Calcuation Step
            'Cl 13.6 Beams and Cl 13.6 Beam columns:
            MyCalc.Add_TwoParameterMultiply("M", "py", "Z", "yy", "f", "y", Math.Round(Mpx, MyI.RoundM), MyI.UnitM)
            MyCalc.Add_TwoParameterMultiply("M", "yy", "S", "yy", "f", "y", Math.Round(MyS_yy, MyI.RoundM), MyI.UnitM)

            ' The effective length repeats the Ly*Ky*ConvLD product computed just above, here in
            ' order to log it.
            Dim Lb As Double = MyB.Ly * MyB.Ky * MyI.ConvLD
            MyCalc.Add_TwoParameterMultiply("L", "y", "k", "y", "L", "y", Math.Round(Lb, MyI.RoundDX), MyI.UnitD)

            Dim G2 = (MyS.E / 2.6)
            MyCalc.Add_SimpleEqual("G", "s", Math.Round(G2, MyI.RoundF), MyI.UnitFy)

            Dim Mrx As Double
            ' The Type code chooses the branch, and codes 0 and 3 share one. A code not listed
            ' leaves Mrx at its default of 0.
            Select Case MyS.Type
                Case 0, 3 'Generic sections, Cans, HAreas
                    Select Case IsClass
                        Case 1, 2
                            MyCalc.Add_SimpleText("Class 1-2 section")
                            Mrx = 0.9 * Mpx
                            MyCalc.Add_TwoParameterMultiply("M", "ry", "0.9", "", "M", "py", Math.Round(Mrx, MyI.RoundM), MyI.UnitM)
                        Case 3
                            MyCalc.Add_SimpleText("Class 3 section")
                            Mrx = 0.9 * MyS_yy
                            MyCalc.Add_TwoParameterMultiply("M", "ry", "0.9", "", "M", "yy", Math.Round(Mrx, MyI.RoundM), MyI.UnitM)
                        Case 4
                            MyCalc.Add_SimpleText("Class 4 section")
                            Mrx = 0.9 * MyS_yy
                            MyCalc.Add_TwoParameterMultiply("M", "ry", "0.9", "", "M", "yy", Math.Round(Mrx, MyI.RoundM), MyI.UnitM)
                        ' An IsClass outside 1 to 4 matches no case, so nothing is logged and Mrx
                        ' stays 0.
                        Case Else
                    End Select
                Case 1 'Round hollow sections 
                    Select Case IsClass
                        Case 1, 2
                            MyCalc.Add_SimpleText("Class 1-2 section")
                            Mrx = 0.9 * Mpx
                            MyCalc.Add_TwoParameterMultiply("M", "ry", "0.9", "", "M", "py", Math.Round(Mrx, MyI.RoundM), MyI.UnitM)
                        Case 3
                            MyCalc.Add_SimpleText("Class 3 section")
                            Mrx = 0.9 * MyS_yy
                            MyCalc.Add_TwoParameterMultiply("M", "ry", "0.9", "", "M", "yy", Math.Round(Mrx, MyI.RoundM), MyI.UnitM)
                        Case 4
                            MyCalc.Add_SimpleText("Class 4 section")
                            ' The stress comes out in MPa, so tP = 10 and D = 200 give
                            ' 66000*10/200 = 3300, logged with three decimals.
                            Dim Fyex = 66000 * MyS.tP / MyS.D
                            MyCalc.Add_TwoParameterFraction("f", "ye", "66000 t", "p", "D", "", Math.Round(Fyex, 3), "MPa")
                            ' Unit system 2 would index entry 1 and give a ratio of exactly 1, so
                            ' skipping the conversion there changes nothing. Other systems rescale
                            ' by the ratio of their fc to entry 1's fc.
                            If MyI.UnitSystem <> 2 Then 'convert
                                Fyex *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
                                MyCalc.Add_SimpleEqual("f", "ye", Math.Round(Fyex, MyI.RoundF), MyI.UnitFy)
                            End If
                            ' The effective stress takes the place of Fy in the elastic moment, so
                            ' Mrx here does not depend on MyS_yy.
                            Mrx = (0.9 * MyS.Syy * Fyex) * MyI.ConvFY * MyI.ConvDX
                            MyCalc.Add_TwoParameterMultiply("M", "ry", "0.9 S", "yy", "f", "ye", Math.Round(Mrx, MyI.RoundM), MyI.UnitM)
                        Case Else
                    End Select
                Case 2 'I sections
                    Select Case IsClass
                        Case 1, 2
                            MyCalc.Add_SimpleText("Class 1-2 section")
                            Mrx = 0.9 * Mpx
                            MyCalc.Add_TwoParameterMultiply("M", "ry", "0.9", "", "M", "py", Math.Round(Mrx, MyI.RoundM), MyI.UnitM)
                        Case 3
                            MyCalc.Add_SimpleText("Class 3 section")
                            Mrx = 0.9 * MyS_yy
                            MyCalc.Add_TwoParameterMultiply("M", "ry", "0.9", "", "M", "yy", Math.Round(Mrx, MyI.RoundM), MyI.UnitM)
                        Case 4
                            MyCalc.Add_SimpleText("Class 4 section")
                            Dim Fyef = 66000 * MyS.tP / MyS.bf
                            MyCalc.Add_TwoParameterFraction("f", "ye", "66000 t", "p", "D", "", Math.Round(Fyef, 3), "MPa")
                            If MyI.UnitSystem <> 2 Then 'convert
                                Fyef *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
                                MyCalc.Add_SimpleEqual("f", "ye", Math.Round(Fyef, MyI.RoundF), MyI.UnitFy)
                            End If
                            Mrx = (0.9 * MyS.Syy * Fyef) * MyI.ConvFY * MyI.ConvDX
                            MyCalc.Add_TwoParameterMultiply("M", "ry", "0.9 S", "yy", "f", "ye", Math.Round(Mrx, MyI.RoundM), MyI.UnitM)
                        Case Else
                    End Select
                Case 4 'Solid bar section
                Case 5, 6 'T-section or L-section 
                    ' Types 5 and 6 take 0.9 times the plastic capacity whatever IsClass is, and
                    ' add no report step.
                    Mrx = 0.9 * Mpx
            End Select

            ' Rounding only touched the logged values, so callers receive full precision.
            Return Mrx

        End Function


    End Class

End Module
