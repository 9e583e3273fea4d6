Partial Module MOD_Supports
    ''' <summary>
    ''' Mid-span deflection of a simply supported member under its own weight: 5 w L^4 / (384 E I).
    ''' W is force per member length (L units), L in length units, E a stress and I in section
    ''' units; the result is in section length units (ConvDX turns it into L units).
    ''' </summary>
    Public Function SimpleBeam_Deflection(ByVal I As Double, ByVal E As Double, ByVal L As Double, ByVal W As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
        If I <= 0 OrElse E <= 0 OrElse MyI.ConvLD = 0 Then Return 0
        Dim d As Double = 5 * (W / MyI.ConvLD) * (L * MyI.ConvLD) ^ 4 / (384 * E * MyI.ConvFY * I)
        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("Self weight mid-span deflection 5 w L^4 / (384 E I) " & GREEK_DELTA, "y", Math.Round(d, 4), MyI.UnitD)
        Return d
    End Function
End Module
