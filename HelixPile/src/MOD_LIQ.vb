Partial Module MOD_LIQ
#Region "CPT"



#End Region
End Module
