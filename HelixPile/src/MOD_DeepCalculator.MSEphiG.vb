Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple
        ''' <summary>
        ''' Global stiffness factor of the simplified stiffness method (AASHTO 11.10.6.2.1, Allen and
        ''' Bathurst 2015): PHIg = 0.25 (Sglobal / pa)^0.26, Sglobal the summed reinforcement
        ''' stiffness of the layers iSP over the height H (MSE_returnAverageRstiffnessGlobal).
        ''' </summary>
        Public Shared Function MSE_PHIg(ByRef iSP As List(Of Integer), ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef H As Double,
                                        ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyN As Integer) As Double
            If iSP Is Nothing OrElse iSP.Count = 0 OrElse H <= 0 Then Return 0
            Dim Sg As Double = MSE_returnAverageRstiffnessGlobal(iSP, DS, H, P3, MyXML, MyN)
            Dim pa As Double = GetAtmosphericPressure(DS.ProjectInfo)
            If pa <= 0 OrElse Sg <= 0 Then Return 0
            Dim phi As Double = 0.25 * (Sg / pa) ^ 0.26
            If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_PHI & "g = 0.25 (S global / p atm)^0.26", "", Math.Round(phi, 3), " global stiffness factor")
            Return phi
        End Function
    End Class
End Module
