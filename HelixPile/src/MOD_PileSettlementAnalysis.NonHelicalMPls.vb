' Fills the arrays MPLwithConc and MPLwithoutConcrete with one entry per non-helical section by
' running an RCsolver over each section's concrete section. The solver's code is set once from the
' design section's concrete code, and PHI_MAT is computed once. Only sections whose type is not 3
' or 4 and that have steel beams reach the solver.
Option Strict Off
Option Explicit On


Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator


        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Public Sub SetMPlsForNonHelicalSections(ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            Dim nSections As Integer = MOD_3D_Project.NonHelicalSections.Count - 1
            ' The arrays are sized from the module-level section count. With no sections,
            ' nSections is -1, the arrays become empty and the loop never runs.
            ReDim MPLwithConc(nSections)
            ReDim MPLwithoutConcrete(nSections)

            Dim MyRCsolver As New MOD_RCsolver_Calculations.RCsolver

            Dim MyConcreteCode As MOD_ConcreteCode.ConcreteCode = MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex)

            Dim cindex As String = MyConcreteCode.Index
            Dim ncode As Integer
            ' A code that is neither ACI nor EC2 leaves ncode at its default of 0, the same value
            ' as EC2.
            If MyConcreteCode.IsACI Then
                ncode = 2
            ElseIf MyConcreteCode.IsEC2 Then
                ncode = 0
            End If

            MyRCsolver.Code_Selected = ncode

            Dim CAPprove As Boolean = True
            Dim COMPprove As Boolean = True
            Dim PHI_MAT As Double = MOD_GRPD_Design_Codes.GFRP_DesignCode.Return_PHI_MAT(CAPprove, COMPprove)


            For i As Integer = 0 To nSections

                ' Skipped sections keep the value that ReDim gave their array slots.
                If P3.NonHelicalSections(i).SectionType <> 3 AndAlso P3.NonHelicalSections(i).SectionType <> 4 Then

                    Dim MyConcSection As MOD_ConcreteSections.ConcreteSection = New MOD_ConcreteSections.ConcreteSection(0)
                    MyConcSection = P3.NonHelicalSections(i).getConcreteSection
                    If MyConcSection.HasSteelBeams Then

                        With MyConcSection

                            Call MyConcSection.SetReinforcementLayerAreas()

                        End With
                        Dim XMLResult As MOD_XmlResults.MyXML_Result = New MOD_XmlResults.MyXML_Result
                        Dim MyBeamload As MOD_Loads.BeamLoad = New MOD_Loads.BeamLoad
                        ' Both limit-state flags are false, and each section gets a new XML result
                        ' and beam load, so neither carries over between solver calls.
                        Dim Do_SLS As Boolean = False
                        Dim Do_ULS As Boolean = False
                        Call MyRCsolver.CompositeSectionSetMplMpls(MyConcSection, MyConcreteCode, XMLResult, MyBeamload, Do_SLS, Do_ULS, 0.0R, False, DS.ProjectInfo, False,
                                                                          MPLwithConc(i), MPLwithoutConcrete(i), PHI_MAT, P3.RebarSteel, P3.Concrete, P3)
                    End If

                End If

            Next


        End Sub

    End Class

End Module
