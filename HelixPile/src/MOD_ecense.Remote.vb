' The licence checks that the start (CheckDesignCodeSpecial), the licence form (FRM_Marks) and
' ProtectionHelper call besides those in MOD_ecense.vb. Each fails closed: no key, or a refusal
' from the licence server, gives False.
Partial Module MOD_ecense
    ''' <summary>Handed to ProtectionHelper; Nothing keys the saved server to this program's name.</summary>
    Public demoUPW As Object = Nothing
    ''' <summary>Licence server port set by the temporary network settings.</summary>
    Public ServerPortGLOBAL As String = ""

    ''' <summary>First licensed module (helical piles).</summary>
    Public Function CheckModule1() As Boolean
        Return CheckMainVersion() AndAlso Helper().checkModule(ModulePassword, ProtectionHelper.Modules.first)
    End Function

    ''' <summary>Third licensed module (lateral analysis).</summary>
    Public Function CheckModule3() As Boolean
        Return CheckMainVersion() AndAlso Helper().checkModule(ModulePassword, ProtectionHelper.Modules.third)
    End Function

    ''' <summary>The main licence on a local USB key only, without the network.</summary>
    Public Function CheckSoilSpecialUBonly() As Boolean
        Return CheckMainVersion() AndAlso Not Helper().isNetworkBox()
    End Function

    ''' <summary>True when a server was given for this session (ServerNameGLOBAL); the saved one is not read then.</summary>
    Public Function TempNetSettings() As Boolean
        Return Not String.IsNullOrEmpty(ServerNameGLOBAL)
    End Function

    ''' <summary>
    ''' Remote licence: the saved credentials (DXremote.ReadFromFile) are sent to the licence
    ''' server through DXremote.GetLicense, whose answer is returned. A missing credentials file or
    ''' a failed connection is a refusal; LabelRet is left to the caller.
    ''' </summary>
    Friend Function CheckRemote(ByVal ReadSaved As Boolean, ByRef LabelRet As String, Optional ByRef AppLog As ScratchWriter = Nothing) As Boolean
        Try
            If ReadSaved Then DXremote.ReadFromFile()
            Return DXremote.GetLicense()
        Catch ex As Exception
            If AppLog IsNot Nothing Then AppLog.WriteMSG("Remote licence: " & ex.Message)
            Return False
        End Try
    End Function
End Module

''' <summary>Licence options read at start: a network key is searched only when set (licence mode 2).</summary>
Public Module MOD_Parameters
    Public PerformNetworkCheck As Boolean = False
End Module
