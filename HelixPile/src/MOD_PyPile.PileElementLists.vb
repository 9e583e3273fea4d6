' Builds finite-element inputs for a helical pile. ListOfPileElements turns each Lsection of the
' pile, in order, into one FEbeamEuler3D element built from its non-helical section. It converts
' modulus, inertia and area to analysis units with GeneralInfo factors and creates each element
' with id −1 and no nodes. ListOfPileNonLinearSections builds one fiber section for each entry of
' the class's PileSections list and passes the material id map through.
Partial Module MOD_PyPile
    Partial Public Class PyPile

        Public Function ListOfPileElements(ByRef p As MOD_Helical.Helical_Pile) As List(Of FEbeamEuler3D)
            Dim Elements As New List(Of FEbeamEuler3D)
            Dim ElementId As Integer = -1
            Dim NodeI As FEnode3D = Nothing
            Dim NodeJ As FEnode3D = Nothing
            For Each LS As Lsection In p.Li
                Dim Sect As ParentSection = Project3D.NonHelicalSections(LS.NonHelicalIndex)
                Dim ConvE As Double
                ' Inertia scales with the fourth power of the length factor and area with its
                ' square, so ConvDX 2 gives 16 and 4; in UnitSystem 1 the modulus factor is
                ' 1/ConvDX², which is 0.25 for the same ConvDX.
                Dim ConvInertia As Double = Project3D.GeneralInfo.ConvDX ^ 4
                Dim ConvArea As Double = Project3D.GeneralInfo.ConvDX ^ 2
                Dim ConvLength As Double = Project3D.GeneralInfo.ConvDX
                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    ConvE = 1 / Project3D.GeneralInfo.ConvDX ^ 2
                Else
                    ConvE = Project3D.GeneralInfo.ConvE
                End If
                Dim Emod As Double, Gmod As Double, Iy As Double, Iz As Double, Area As Double, Jt As Double
                Dim Beam As FEbeamEuler3D
                Dim ES As ElasticSection = Sect.getElasticSection(0, ConvArea, ConvLength, ConvE, ConvInertia, False, 0, 0)
                Emod = CDbl(ES.getE())
                ' Shear modulus is a fixed fraction of E: E 23000 gives G 10000.
                Gmod = Emod / 2.3
                Iy = CDbl(ES.getIy())
                Iz = CDbl(ES.GetIz())
                ' Area comes from the parent section rather than the elastic section and is scaled
                ' by ConvDX².
                Area = CDbl(Sect.getA(False, 1, 0, False) * Project3D.GeneralInfo.ConvDX ^ 2)
                ' For example, Iy 3 and Iz 4 give Jt 7.
                Jt = Iy + Iz
                Beam = New FEbeamEuler3D(ElementId, NodeI, NodeJ, Area, Emod, Gmod, Iy, Iz, Jt, 0, 0)
                ' The mass for every element uses g from the first concrete entry.
                Beam.Mass = Area * Project3D.Concrete(0).g
                Elements.Add(Beam)
            Next
            Return Elements
        End Function

        Public Function ListOfPileNonLinearSections(ByRef p As MOD_Helical.Helical_Pile, ByRef DictNonlinearMatIds As Dictionary(Of Integer, Integer)) As List(Of FEfibersection)
            Dim Sections As New List(Of FEfibersection)
            For ii = 0 To PileSections.Count - 1
                Sections.Add(PileSections(ii).GetFiberSectionDeepFEM(DictNonlinearMatIds))
            Next
            Return Sections
        End Function
    End Class
End Module
