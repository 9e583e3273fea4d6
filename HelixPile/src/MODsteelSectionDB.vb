''' <summary>Type codes of the steel section database, in the order of the SteelBeam_Type_* constants.</summary>
Public Module MODsteelSectionDB
    Public Enum TypeCodes
        W = 0
        Pipe = 1
        HSS = 2
        C = 3
        Tapertube = 4
    End Enum
End Module
