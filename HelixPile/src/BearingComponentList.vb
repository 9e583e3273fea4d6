''' <summary>
''' Bearing types of the bridge model (BearingComponents), referenced by index from the
''' pier-to-deck and abutment-to-deck connections and edited in Form_BearingSections.
''' </summary>
Friend Class BearingComponentList
    Public bearings As New List(Of BearingComponent)

    Sub New()
        bearings.Add(New BearingComponent With {.name = "Elastomeric bearing"})
    End Sub

    Function copyMe() As BearingComponentList
        Dim out As New BearingComponentList
        out.bearings.Clear()
        For Each b In bearings
            out.bearings.Add(b.copyMe())
        Next
        Return out
    End Function
End Class

''' <summary>One bearing type: height and elastic stiffnesses (force per length, per unit rotation).</summary>
Friend Class BearingComponent
    Public name As String = "Bearing"
    Public h As Double = 0.1
    Public Kh As Double = 2000.0
    Public Kv As Double = 1000000.0
    Public Krot As Double = 0

    Function copyMe() As BearingComponent
        Return New BearingComponent With {.name = name, .h = h, .Kh = Kh, .Kv = Kv, .Krot = Krot}
    End Function
End Class

Partial Module ModMain
    Friend BearingComponents As New BearingComponentList
End Module
