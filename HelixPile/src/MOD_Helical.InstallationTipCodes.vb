' Installation tip (drive sequence) codes of helical piles, as GetDriveSequence2Constant returns
' them (values from its comments; every *_UNKNOWN is 0).
Partial Module MOD_Helical
    ''' <summary>
    ''' Three constants share the value 0, so a code of 0 cannot show which unknown family it came
    ''' from. In a Select Case listing more than one of them, only the first matching branch runs.
    ''' </summary>
    Public Const PIL_INSTALLATION_TIP_UNKNOWN As Integer = 0
    Public Const PIL_INSTALLATION_TIP_SCREW_AHEAD_UNKNOWN As Integer = 0
    Public Const PIL_INSTALLATION_TIP_SPADE_OPEN_UNKNOWN As Integer = 0
    ''' <summary>
    ''' The codes are sparse (1, 3, 5, 8, 11 to 13, 15, 17, 19, 21), so match them by value rather
    ''' than using them as array indices.
    ''' </summary>
    Public Const PIL_INSTALLATION_TIP_SCREW_AHEAD_DOWN_SINGLE As Integer = 1
    Public Const PIL_INSTALLATION_TIP_SCREW_AHEAD_HELIX_PERPENDICULAR_TO_PIPE As Integer = 3
    Public Const PIL_INSTALLATION_TIP_SCREW_AHEAD_OTHER As Integer = 5
    Public Const PIL_INSTALLATION_TIP_SPADE_CLOSED_TOP_PARALLEL As Integer = 8
    Public Const PIL_INSTALLATION_TIP_SPADE_CLOSED_OTHER As Integer = 11
    Public Const PIL_INSTALLATION_TIP_SPADE_CLOSED_RADIAL_CENTER As Integer = 12
    Public Const PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_IN As Integer = 13
    Public Const PIL_INSTALLATION_TIP_SPADE_OPEN_CLOSURE_UNKNOWN As Integer = 15
    Public Const PIL_INSTALLATION_TIP_SPADE_OPEN_OTHER As Integer = 17
    Public Const PIL_INSTALLATION_TIP_TOE_NONE As Integer = 19
    Public Const PIL_INSTALLATION_TIP_TOE_PLATE_BODY As Integer = 21
End Module
