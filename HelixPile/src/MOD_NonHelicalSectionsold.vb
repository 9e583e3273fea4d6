''' <summary>
''' Keeps a shared module-level list of NonHelicalSec entries, each holding a concrete flag, section
''' references and a rotation.
''' </summary>
Module MOD_NonHelicalSectionsold
    Public NonHelicalSecs As New List(Of NonHelicalSec)
    Public Class NonHelicalSec
        Public IsConcrete As Boolean
        Public CSEC As MOD_ConcreteSections.ConcreteSection
        Public MyDET As MOD_ConcreteDetailSection.ConcreteDetailedSection
        Public MyBM As MOD_SteelBeams.SteelBeam
        Public GenRotation As Double

    End Class

End Module
