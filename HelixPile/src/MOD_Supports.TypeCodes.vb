' Support type and strut section codes at module level, as CalnotoCad/encapSupport.vb reads them
' (the same numbers as Support.TYPE_* and the StrutSectionType_* constants). Tieback, Strut and Slab are
' read there as MOD_Supports.SupportType.*: as module members they would clash with the classes of those names.
Partial Module MOD_Supports
    Public Const Raker As Integer = Support.TYPE_RAKER
    Public Const Fixed As Integer = Support.TYPE_FIXED
    Public Const Spring As Integer = Support.TYPE_SPRING
    Public Const WaleSupport As Integer = Support.TYPE_WALESUPPORT
    Public Const StrutSteel As Integer = StrutSectionType_STEEL
    Public Const StrutHydraulic As Integer = StrutSectionType_HYD
    Public Const StrutTimber As Integer = StrutSectionType_TIMBER
End Module
