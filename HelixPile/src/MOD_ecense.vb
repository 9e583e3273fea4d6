' Licence state and the key checks the licence form (FRM_Marks) runs through ProtectionHelper.
' Every check fails closed: no key found means False, and the module user password is not part
' of these sources, so module checks pass only on a key that accepts an empty password.
Public Module MOD_ecense
    ''' <summary>Result of the start-up licence check; release builds close without it.</summary>
    Public MyLicCheck As Boolean = False
    Public _protectionHelper As ProtectionHelper
    Public USBkeyFound As Boolean = False
    Public GeneralLicStatus As String = ""
    ''' <summary>Licence server name set by the temporary network settings.</summary>
    Public ServerNameGLOBAL As String = ""
    Private ReadOnly ModulePassword As Byte() = New Byte() {}

    Private Function Helper() As ProtectionHelper
        If _protectionHelper Is Nothing Then _protectionHelper = New ProtectionHelper()
        Return _protectionHelper
    End Function

    ''' <summary>True when a key of this program is found; sets USBkeyFound.</summary>
    Public Function CheckMainVersion() As Boolean
        USBkeyFound = Helper().checkBox()
        Return USBkeyFound
    End Function

    ''' <summary>Second licensed module (regular pile types).</summary>
    Public Function CheckModule2() As Boolean
        Return CheckMainVersion() AndAlso Helper().checkModule(ModulePassword, ProtectionHelper.Modules.second)
    End Function

    Public Function CheckNetworkVersion() As Boolean
        Return CheckMainVersion() AndAlso Helper().isNetworkBox()
    End Function

    ''' <summary>One-line status of the key for the licence form.</summary>
    Public Function CheckCurrentUSBstatus() As String
        If Not CheckMainVersion() Then Return "No USB key found"
        Dim h As ProtectionHelper = Helper()
        If h.isNetworkBox() Then Return "Network key found: " & h.freeNetworkSeats() & " of " & h.maxNetworkSeats() & " seats free"
        Return "USB key found: " & h.boxName()
    End Function
End Module
