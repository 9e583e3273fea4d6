Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple
        ''' <summary>
        ''' Stresses at MSE layer SP at wall node ix: effective vertical stress sigVeff (side with the
        ''' larger overburden, i.e. the retained fill), Kj = 1 - sin(phi) (Jaky) and sigv1, the weight
        ''' over the layer per unit width (sigVeff times its horizontal length).
        ''' </summary>
        Public Shared Sub MSE_SetSupportKoV1svb(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef SP As Support, ByRef ix As Integer,
                                                ByRef sigv1 As Double, ByRef sigVeff As Double, ByRef Kj As Double,
                                                ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result)
            Dim svL As Double = MyW.SvL(ix, MyN), svR As Double = MyW.SvR(ix, MyN)
            Dim fr As Double
            If svL >= svR Then
                sigVeff = svL : fr = MyW.SpLJ(ix).Fr(MyN)
            Else
                sigVeff = svR : fr = MyW.SpRJ(ix).Fr(MyN)
            End If
            Kj = 1.0# - Math.Sin(fr)
            sigv1 = sigVeff * (SP.Lfree + SP.Lfix) * Math.Abs(Math.Cos(SP.Angle * Math.PI / 180.0#))
            If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("K", "o", Math.Round(Kj, 3) & "", " = 1 - sin" & GREEK_PHI & " (Jaky)")
        End Sub

        ''' <summary>
        ''' Simplified Stiffness Method (Allen and Bathurst 2015, AASHTO 11.10.6.2.1): maximum
        ''' reinforcement load per unit vertical spacing Tmax/Sv = sigma_v,base · Kavh · Dtmax · PHIg ·
        ''' PHIlocal · PHIfb, sigma_v,base = gamma (H + S) at the wall base.
        ''' </summary>
        Public Shared Function MSE_Tmax_StiffnessSimple(ByRef SvBase As Double, ByRef SvAve As Double, ByRef Dtmax As Double, ByRef Kavh As Double,
                                                        ByRef PHIlocal As Double, ByRef PHIg As Double, ByRef Href As Double, ByRef H As Double,
                                                        ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef PHIfb As Double) As Double
            Return MSE_Tmax_StiffnessSimpleExtended(SvBase, SvAve, Dtmax, Kavh, PHIlocal, PHIg, Href, H, MyXML, PHIfb, 1.0#, 1.0#)
        End Function

        ''' <summary>
        ''' As MSE_Tmax_StiffnessSimple with the cohesion factor PHIc = exp(-λ c / γH) and the facing
        ''' stiffness factor PHIfs = 0.57 (Sglobal Ff / pa)^0.15 (Allen and Bathurst 2018).
        ''' </summary>
        Public Shared Function MSE_Tmax_StiffnessSimpleExtended(ByRef SvBase As Double, ByRef SvAve As Double, ByRef Dtmax As Double, ByRef Kavh As Double,
                                                                ByRef PHIlocal As Double, ByRef PHIg As Double, ByRef Href As Double, ByRef H As Double,
                                                                ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef PHIfb As Double, ByRef PHIc As Double, ByRef PHIfs As Double) As Double
            Dim Sv As Double = SvBase
            ' Without a base stress the average along the layer stands in for it.
            If Sv <= 0 Then Sv = SvAve
            Dim PHI As Double = PHIg * PHIlocal * PHIfb * PHIc * PHIfs
            Dim T As Double = Math.Max(Sv * Kavh * Dtmax * PHI, 0)
            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual(GREEK_PHI, "", Math.Round(PHI, 3) & "", " = " & GREEK_PHI & "g " & GREEK_PHI & "local " & GREEK_PHI & "fb " & GREEK_PHI & "c " & GREEK_PHI & "fs")
                MyXML.Add_SimpleEqual("T", "max/Sv", Math.Round(T, 3) & "", " = " & GREEK_Sigma & "v.base K avh Dtmax " & GREEK_PHI & " (simplified stiffness method)")
            End If
            Return T
        End Function
    End Class
End Module
