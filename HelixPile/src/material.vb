''' <summary>
''' Base for every material: each Overridable routine is empty here, so a subclass overrides only
''' the input and print routines it needs. MatDEEPFEM falls back to a plain FEuniaxialmaterial.
''' </summary>
Public Class material
    Public id As Integer
    Public Sub New()

    End Sub
    Public Overridable Sub inputsteel(ByVal Fy, ByVal Es)



    End Sub
    Public Overridable Sub inputconcrete(ByVal fc, ByVal ec, ByVal Sconf)

    End Sub
    Public Overridable Sub inputconfinedConcrete(ByVal fc, ByVal ec, ByVal Eyoung, ByVal Fsy, ByVal type, ByVal D, ByVal hc)

    End Sub

    Public Overridable Sub inputStoneColumn(ByVal TensionValues, ByVal CompressionValues)

    End Sub

    Public Overridable Sub printmaterial(ByVal id)

    End Sub

    Public Overridable Function MatDEEPFEM()
        Return New FEuniaxialmaterial
    End Function


End Class
