' Adds pile tip treatment codes to Helical_Pile as public integer constants, one per named
' treatment, grouped by screw-ahead, closed spade, open spade and toe tips; the numbers are not
' consecutive.
Partial Module MOD_Helical
    Partial Public Class Helical_Pile
        ' Pile tip treatment codes (FHWA DFLTS2 tables), values as GetPileTipTreatmentType's comments give them.
        Public Const PIL_INSTALLATION_TIP_SCREW_AHEAD_HELIX_PARALLEL_TO_PIPE As Integer = 2
        Public Const PIL_INSTALLATION_TIP_SCREW_AHEAD_NONE As Integer = 4
        Public Const PIL_INSTALLATION_TIP_SPADE_CLOSED_PERPENDICULAR As Integer = 6
        Public Const PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_DOWNWARD As Integer = 7
        Public Const PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_RADIAL As Integer = 9
        Public Const PIL_INSTALLATION_TIP_SPADE_CLOSED_NONE As Integer = 10
        ''' <summary>
        ''' The unknown closed-spade case is 0, the only value here that breaks the rising order.
        ''' </summary>
        Public Const PIL_INSTALLATION_TIP_SPADE_CLOSED_UNKNOWN As Integer = 0
        Public Const PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_OUT As Integer = 14
        Public Const PIL_INSTALLATION_TIP_SPADE_OPEN_NONE As Integer = 16
        Public Const PIL_INSTALLATION_TIP_SPADE_OPEN_TWO_PLATES_WELDED As Integer = 18
        Public Const PIL_INSTALLATION_TIP_TOE_OTHER As Integer = 20
        ''' <summary>
        ''' Codes are compared by value, so an existing number must not change.
        ''' </summary>
        Public Const PIL_INSTALLATION_TIP_TOE_PLATE_PIPE As Integer = 22
    End Class
End Module
