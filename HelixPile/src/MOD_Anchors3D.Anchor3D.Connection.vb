Partial Module MOD_Anchors3D
    Partial Public Class Anchor3D
        ''' <summary>
        ''' ConnectedAtStartType / ConnectedAtEndType values by what holds the anchor end: a wale
        ''' (diaphragm, ConnectionType_Wale) or a structure node (ConnectionType_NODE).
        ''' </summary>
        Public Enum enumConnected
            NotConnected = ConnectionType_NOT_DEFINED
            Diaphragm = ConnectionType_Wale
            [Structure] = ConnectionType_NODE
        End Enum
    End Class
End Module
