' Defines fixed integer identifiers for load-combination cases, grouped by design code, and holds
' module-level storage for soil code records and code modes. The case numbers are plain Integer
' constants, so callers compare or index with them directly. A small helper turns a load factor's
' maximum and minimum values into report text.
Option Strict On

Partial Module MOD_SoilCodes

#Region "Declarations"
    ''' <summary>
    ''' Declared without bounds, so it stays Nothing until code elsewhere assigns or ReDims it;
    ''' indexing it before then throws a NullReferenceException.
    ''' </summary>
    Public SoilCodes() As General_SoilCode
    ''' <summary>
    ''' Case numbers run from 0 through 73 with no gaps or repeats. Add a new case at the next free
    ''' number, because renumbering one changes the meaning of any value already holding the old
    ''' number.
    ''' </summary>
    Public Const AASHTO_GENERAL_SERVICE As Integer = 0
    Public Const AASHTO_2010_StrengthI As Integer = 1
    Public Const AASHTO_2010_StrengthII As Integer = 2
    Public Const AASHTO_2010_StrengthIII As Integer = 3
    Public Const AASHTO_2010_StrengthIV As Integer = 4
    Public Const AASHTO_2010_StrengthV As Integer = 5
    Public Const AASHTO_2010_ExtremeEventI As Integer = 6
    Public Const AASHTO_2010_ExtremeEventII As Integer = 7
    Public Const AASHTO_2010_ServiceI As Integer = 8
    Public Const AASHTO_2010_ServiceII As Integer = 9
    Public Const AASHTO_2010_ServiceIII As Integer = 10
    Public Const AASHTO_2010_ServiceIV As Integer = 11
    Public Const AASHTO_2010_FatigueI As Integer = 12
    Public Const AASHTO_2010_FatigueII As Integer = 13
    ''' <summary>
    ''' Cases 14 through 18 are five base Canadian cases and 19 through 24 are crane variants, so
    ''' the sixth crane case has no non-crane counterpart.
    ''' </summary>
    Public Const CANADIAN_CASE_1 As Integer = 14
    Public Const CANADIAN_CASE_2 As Integer = 15
    Public Const CANADIAN_CASE_3 As Integer = 16
    Public Const CANADIAN_CASE_4 As Integer = 17
    Public Const CANADIAN_CASE_5 As Integer = 18
    Public Const CANADIAN_CASE_1_CRANE As Integer = 19
    Public Const CANADIAN_CASE_2_CRANE As Integer = 20
    Public Const CANADIAN_CASE_3_CRANE As Integer = 21
    Public Const CANADIAN_CASE_4_CRANE As Integer = 22
    Public Const CANADIAN_CASE_5_CRANE As Integer = 23
    Public Const CANADIAN_CASE_6_CRANE As Integer = 24
    Public Const AREMA_GROUP_I As Integer = 25
    Public Const AREMA_GROUP_IA As Integer = 26
    Public Const AREMA_GROUP_II As Integer = 27
    Public Const AREMA_GROUP_III As Integer = 28
    Public Const AREMA_GROUP_IV As Integer = 29
    Public Const AREMA_GROUP_V As Integer = 30
    Public Const AREMA_GROUP_VI As Integer = 31
    Public Const AREMA_GROUP_VII As Integer = 32
    Public Const AREMA_GROUP_VIII As Integer = 33
    Public Const AREMA_GROUP_IX As Integer = 34


    ''' <summary>
    ''' ASCE 7-22 cases split into strength-level numbers 35 through 43 and serviceability numbers
    ''' 44 through 61, the latter marked by the SLS suffix.
    ''' </summary>
    Public Const ASCE7_22_2A As Integer = 35
    Public Const ASCE7_22_3A As Integer = 36
    Public Const ASCE7_22_4A As Integer = 37
    Public Const ASCE7_22_5A As Integer = 38
    Public Const ASCE7_22_4A_FLOOD As Integer = 39
    Public Const ASCE7_22_5A_FLOOD As Integer = 40
    Public Const ASCE7_22_6_EQ As Integer = 41
    Public Const ASCE7_22_7_EQ As Integer = 42
    Public Const ASCE7_22_Extraordinary As Integer = 43

    Public Const ASCE7_22_1A_SLS As Integer = 44
    Public Const ASCE7_22_1B_SLS As Integer = 45
    Public Const ASCE7_22_2A_SLS As Integer = 46
    Public Const ASCE7_22_2B_SLS As Integer = 47
    Public Const ASCE7_22_3A_SLS As Integer = 48
    Public Const ASCE7_22_3B_SLS As Integer = 49
    Public Const ASCE7_22_4A_SLS As Integer = 50
    Public Const ASCE7_22_5A_SLS As Integer = 51
    Public Const ASCE7_22_5B_SLS As Integer = 52
    Public Const ASCE7_22_6A_SLS As Integer = 53
    Public Const ASCE7_22_6B_SLS As Integer = 54
    Public Const ASCE7_22_7A_SLS As Integer = 55
    Public Const ASCE7_22_7B_SLS As Integer = 56
    Public Const ASCE7_22_7C_SLS As Integer = 57
    Public Const ASCE7_22_8_EQ_SLS As Integer = 58
    Public Const ASCE7_22_9_EQ_SLS As Integer = 59
    Public Const ASCE7_22_10_EQ_SLS As Integer = 60
    Public Const ASCE7_22_11_EXTRAORDINARY_SLS As Integer = 61


    Public Const AREMA_GROUP_I_ASD As Integer = 62
    Public Const AREMA_GROUP_II_ASD As Integer = 63
    Public Const AREMA_GROUP_III_ASD As Integer = 64
    Public Const AREMA_GROUP_IV_ASD As Integer = 65
    Public Const AREMA_GROUP_V_ASD As Integer = 66
    Public Const AREMA_GROUP_VI_ASD As Integer = 67
    Public Const AREMA_GROUP_VII_ASD As Integer = 68
    Public Const AREMA_GROUP_VIII_ASD As Integer = 69
    Public Const AREMA_GROUP_IX_ASD As Integer = 70

    Public Const CALTRANS_2019_CONSTRUCTION_I As Integer = 71
    Public Const AASHTO_GFRP_2017_20 As Integer = 72
    ''' <summary>
    ''' Highest case number in use; the next new case takes 74.
    ''' </summary>
    Public Const Caltrans2019_abutments As Integer = 73


    ''' <summary>
    ''' Like SoilCodes, this array is Nothing until it is allocated elsewhere.
    ''' </summary>
    Public GeneralCodeModes() As GeneralCodeMode
    ''' <summary>
    ''' Created empty when the module initializes, so entries can be added without any prior
    ''' allocation.
    ''' </summary>
    Public UserSoilCodes As New List(Of General_SoilCode)
#End Region

    ''' <summary>
    ''' Rounds each value to three decimal places and joins them as max/min; for example ValMax
    ''' 1.23456 and ValMin 0.9 give "1.235/0.9". The decimal separator follows the current culture
    ''' because the numbers are converted to text during concatenation.
    ''' </summary>
    Function ReportAashtoLFstring(ByRef F As AASHTO_LoadFactor) As String
        Return Math.Round(F.ValMax, 3) & "/" & Math.Round(F.ValMin, 3)
    End Function


End Module
