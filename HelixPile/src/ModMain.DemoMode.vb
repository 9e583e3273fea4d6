Partial Module ModMain
    ''' <summary>
    ''' Set while the program runs as a demonstration (no licence granted); drawings then carry the
    ''' faint notice of DrawGeneralDemoModeNote. Only the licence check may set it.
    ''' </summary>
    Public GeneralDemoMode As Boolean = False
End Module
