' AASHTO LRFD 6th edition (2012) soil code.
Partial Module MOD_SoilCodes
    ''' <summary>
    ''' AASHTO LRFD 6th edition: the load combinations and factors of table 3.4.1-1 are those of the 8th edition
    ''' (Set_AASHTO_LRFD8); the pile geotechnical resistance factors are the 2012 tables.
    ''' An empty OverWriteName gives the name "AASHTO LRFD 6 (2012)".
    ''' </summary>
    Public Sub Set_AASHTO_LRFD6(ByRef S1 As General_SoilCode, Optional OverWriteName As String = "", Optional UseExtendedDef As Boolean = False)
        Set_AASHTO_LRFD8(S1, If(OverWriteName <> "", OverWriteName, "AASHTO LRFD 6 (2012)"), UseExtendedDef)
        SetUpAASHTO_PileResistanceFactors_2012(S1.PileR_AASHTO)
    End Sub
End Module
