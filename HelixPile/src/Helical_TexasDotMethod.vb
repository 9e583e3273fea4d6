''' <summary>
''' Texas cone method of the helical settings (HelicalSettings.TXdotMethod), in the order of
''' Helical_Analysis_Settings.TexasConeMethod_* and TXdotPointBearing: TxDOT, Salman 2021,
''' Salman 2024 (rock, with RQD and REC).
''' </summary>
Public Enum Helical_TexasDotMethod
    TexasApproach = 0
    salman_Method = 1
    salman_Rock_Method = 2
End Enum
