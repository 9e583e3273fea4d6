Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_ConcreteSections

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

        ''' <summary>
        ''' Main loop of the solver. Fc and Fy of the material library always go to the beam, column
        ''' and slab section lists. With OptCalculate, every element with loads gets its library
        ''' section, the longitudinal design, its detailed (sliced) sections and the shear design,
        ''' in the order of Calculate_Frame_EC8; a frame problem runs Calculate_Frame_EC8 itself.
        ''' OptResclice rebuilds the section slices (classPolygonSlice) of the detailed sections.
        ''' Reports go to MyXMLresults; results stay in the elements, marked IsCalculated.
        ''' </summary>
        Public Sub AnalyzeConcreteElementsForAllItems(ByRef OptResclice As Boolean, ByRef OptCalculate As Boolean, ByRef MyXMLresults As MyXML_Result, ByRef CC As ConcreteCode, ByRef Concrete() As StructuralMaterial, ByRef RebarSteel() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Lists that were never created are passed as empty ones.
            Dim SB() As ConcreteSection = If(Sections_Beams, New ConcreteSection() {})
            Dim SC() As ConcreteSection = If(Sections_Columns, New ConcreteSection() {})
            Dim SS() As Slab_Section = If(Sections_Slabs, New Slab_Section() {})
            Dim EB() As ConcreteElement = If(Elements_Beams, New ConcreteElement() {})
            Dim EC() As ConcreteElement = If(Elements_Columns, New ConcreteElement() {})
            PassMaterialPropertiesToItems(SB, SC, SS, Concrete, RebarSteel)
            If Not OptCalculate Then
                ' Re-slicing alone rebuilds the slices of elements already detailed, without envelopes.
                If OptResclice Then
                    For Each CE As ConcreteElement In EB
                        If CE.Sections IsNot Nothing AndAlso SB.Length > 0 Then CE.Generate_DetailedSections(SB, ENUM_BEAM_ELEMENT, False, True, False, Me, GeneralMode, CurrentConcreteCode, Concrete, RebarSteel, MyGeneralInfo, P3)
                    Next
                    For Each CE As ConcreteElement In EC
                        If CE.Sections IsNot Nothing AndAlso SC.Length > 0 Then CE.Generate_DetailedSections(SC, ENUM_COLUMN_ELEMENT, True, True, False, Me, GeneralMode, CurrentConcreteCode, Concrete, RebarSteel, MyGeneralInfo, P3)
                    Next
                End If
                Exit Sub
            End If

            ' The per-element routines read ConcreteCodes(CurrentConcreteCode), so CC becomes current.
            Dim k As Integer = If(MOD_Concrete.ConcreteCodes Is Nothing, -1, Array.IndexOf(MOD_Concrete.ConcreteCodes, CC))
            If k >= 0 AndAlso k <> CurrentConcreteCode Then PassConcreteCodeSettings(CC, k)
            Dim AllOK As Boolean = True, OK As Boolean
            IsCalculated = False

            ' Every element gets its library section copied, with Fcd and Fyd of the code.
            For Each CE As ConcreteElement In EB.Concat(EC)
                If (CE.Type = ENUM_BEAM_ELEMENT AndAlso SB.Length > 0) OrElse (CE.Type = ENUM_COLUMN_ELEMENT AndAlso SC.Length > 0) Then Pass_Sections_used_to_Elements(CE, MyGeneralInfo)
            Next

            If Problem_Type = problem_Type_Frame AndAlso Joints IsNot Nothing Then
                Calculate_Frame_EC8(AllOK, OptResclice, MyXMLresults, Concrete, RebarSteel, MyGeneralInfo, P3)
                For Each CE As ConcreteElement In EB.Concat(EC)
                    CE.IsCalculated = AllOK
                Next
            Else
                ' Each element's flag comes from its own longitudinal design (False: section too small).
                For Each CE As ConcreteElement In EB
                    If Not CE.Loads_Defined OrElse SB.Length = 0 Then Continue For
                    OK = True
                    Calculate_Beam_longitudinal_As_req(CE, OK, MyXMLresults, CC, MyGeneralInfo)
                    CE.Generate_DetailedSections(SB, ENUM_BEAM_ELEMENT, False, OptResclice, True, Me, GeneralMode, CurrentConcreteCode, Concrete, RebarSteel, MyGeneralInfo, P3)
                    Calculate_Shear_Reinforcement_for_Beam(CE, MyXMLresults, CC, MyGeneralInfo)
                    CE.IsCalculated = OK : AllOK = AllOK And OK
                Next
                For Each CE As ConcreteElement In EC
                    If Not CE.Loads_Defined OrElse SC.Length = 0 Then Continue For
                    OK = True
                    Calculate_Column_longitudinal_As_req(CE, OK, MyXMLresults, CC, MyGeneralInfo)
                    CE.Generate_DetailedSections(SC, ENUM_COLUMN_ELEMENT, True, OptResclice, True, Me, GeneralMode, CurrentConcreteCode, Concrete, RebarSteel, MyGeneralInfo, P3)
                    Calculate_Shear_Reinforcement_for_Column(CE, MyXMLresults, CC, MyGeneralInfo)
                    CE.IsCalculated = OK : AllOK = AllOK And OK
                Next
            End If

            ' Slabs: section copy, bending and shear (Calculate_Provided_Reinf_slabs), then slices.
            If Elements_Slabs IsNot Nothing AndAlso SS.Length > 0 Then
                For Each o As Object In Elements_Slabs
                    Dim SL As Slab_RC = TryCast(o, Slab_RC)
                    If SL Is Nothing OrElse Not SL.Loads_Defined_Slab Then Continue For
                    Pass_Sections_used_to_Slabs(SL, MyXMLresults)
                    Calculate_Slab_longitudinal_As_req(SL, MyXMLresults, CC, RebarSteel, MyGeneralInfo)
                    SL.Generate_DetailedSections_Slabs(SS, ENUM_SLAB_ELEMENT, OptResclice, Me, CurrentConcreteCode, P3)
                    SL.IsCalculated = True
                Next
            End If
            IsCalculated = AllOK
        End Sub

    End Class
End Module
