' Builds a text grid that summarizes the results of every design section. Column 0 holds row
' labels with the project's units, and each further column holds one section. For each section one
' representative pile is chosen: the first pile support, or in pile-cap mode the critical pile of
' the critical footing, falling back to the first pile of the first footing. That pile supplies
' the type, geometry, bearing and lateral rows, while the force and capacity rows come from the
' section or from its critical footing's cap summary.
Imports DeepEx2
Imports System.Windows.Forms
Imports System.Math
Imports System.Text.Json.Serialization
Imports HelixPile.MOD_PileClass
Imports HelixPile.MOD_SoilClass
Imports HelixPile.MOD_FEM
Imports HelixPile.MOD_PileCapClass
Imports HelixPile.MOD_NonLinearSolver
Imports HelixPile.MOD_PlateClass
Imports HelixPile.MOD_SteelProfileClass


Partial Module MOD_DesignSection


    ''' <summary>
    ''' The grid is passed ByRef and re-dimensioned here, so earlier contents are lost.
    ''' OptionPassPileCap swaps the four force/capacity rows for the critical footing's cap summary,
    ''' but only in pile-cap mode with valid critical indices.
    ''' </summary>
    Public Sub GenerateSummaryTableAllDS(ByRef DS As DesignSection(), ByRef s(,) As String, OptionPassPileCap As Boolean)


        Dim i As Integer
        Dim k As Integer
        Dim MT As String
        Dim PPP As Pile


        ' There are 18 rows, and one column per section plus the label column. For example, three
        ' sections give an upper bound of 2, so the grid is s(17,3) with sections in columns 1 to
        ' 3. An empty array gives s(17,0), which holds only the labels.
        ReDim s(17, DS.GetUpperBound(0) + 1)
        s(0, 0) = "Design section"
        s(1, 0) = "Calculation"
        s(2, 0) = "Pile type"
        s(3, 0) = "Fmax compression" & " (" & MOD_3D_Project.GeneralInfo.UnitF & ")"
        s(4, 0) = "Cap. compression" & " (" & MOD_3D_Project.GeneralInfo.UnitF & ")"
        s(5, 0) = "Fmax tension" & " (" & MOD_3D_Project.GeneralInfo.UnitF & ")"
        s(6, 0) = "Cap. tension" & " (" & MOD_3D_Project.GeneralInfo.UnitF & ")"

        s(7, 0) = "Max. stress check"

        s(8, 0) = "Pile length" & " (" & MOD_3D_Project.GeneralInfo.UnitL & ")"
        s(9, 0) = "Pile OD" & " (" & MOD_3D_Project.GeneralInfo.UnitD & ")"
        s(10, 0) = "Bearing"

        s(11, 0) = "Pult cap. at y" & " (" & MOD_3D_Project.GeneralInfo.UnitF & ")"
        s(12, 0) = "y at Pult" & " (" & MOD_3D_Project.GeneralInfo.UnitD & ")"
        s(13, 0) = "All. cap at y" & " (" & MOD_3D_Project.GeneralInfo.UnitF & ")"
        s(14, 0) = "y at Pall" & " (" & MOD_3D_Project.GeneralInfo.UnitD & ")"

        s(15, 0) = "Lat. Dx" & " (" & MOD_3D_Project.GeneralInfo.UnitD & ")"
        s(16, 0) = "Lat. Fx" & " (" & MOD_3D_Project.GeneralInfo.UnitF & ")"
        s(17, 0) = "Lat. M" & " (" & MOD_3D_Project.GeneralInfo.UnitM & ")"


        For i = 0 To DS.GetUpperBound(0)
            ' The section's column is shifted by one because column 0 holds the labels.
            k = i
            k = k + 1
            MT = "N/A"
            ' States 0 to 3 get a message in Italian when LangNumber is 1 and in English
            ' otherwise. Any other state keeps "N/A".
            Select Case DS(i).CalculationState
                Case 0
                    If LangNumber = 1 Then
                        MT = "Non analizzato"
                    Else
                        MT = "Not analyzed"
                    End If
                Case 1
                    If LangNumber = 1 Then
                        MT = "Risolto con successo"
                    Else
                        MT = "Calculation successful"
                    End If
                Case 2
                    If LangNumber = 1 Then
                        MT = "Risolto. Alcune verifiche non soddisfatte"
                    Else
                        MT = "Calculation successful, however items may be unsafe"
                    End If
                Case 3
                    If LangNumber = 1 Then
                        MT = "Convergenza non raggiunta o collasso della paratia"
                    Else
                        MT = "Model collapses, analysis did not converge"
                    End If
            End Select
            s(0, k) = DS(i).Name
            s(1, k) = MT
            ' MT is reused for the pile type. "General pile" remains when no later branch
            ' overrides it.
            MT = "General pile"

            PPP = Nothing
            ' In mode 0 the pile is always PileSupports(0). In other modes the critical
            ' footing/pile is used only if both indices are non-negative. Otherwise the first pile
            ' of the first footing is used if one exists, else PPP stays Nothing.
            If DS(i).DaldaDexanalysisMode = 0 Then
                PPP = DS(i).PileSupports(0)
            Else
                If DS(i).iCritFoot >= 0 And DS(i).iCritFTpile >= 0 Then
                    PPP = DS(i).Footings(DS(i).iCritFoot).Piles(DS(i).iCritFTpile).MyPile
                Else
                    If DS(i).Footings.Count > 0 Then
                        If DS(i).Footings(0).Piles.Count > 0 Then
                            PPP = DS(i).Footings(0).Piles(0).MyPile
                        End If
                    End If
                End If
            End If

            ' The helical flag on the first pile support wins in every mode. Otherwise the install
            ' method code is mapped, where -1 also means helical, and unmatched codes keep
            ' "General pile".
            If DS(i).PileSupports(0).IsHelical Then
                MT = "Helical"
            ElseIf Not PPP Is Nothing Then
                Select Case PPP.MyPile.PileInstallMethod
                    Case -1
                        MT = "Helical"
                    Case 3
                        MT = "Caisson"
                    Case 5
                        MT = "CFA"
                    Case 1
                        MT = "Drilled"
                    Case 2
                        MT = "Driven"
                    Case 4
                        MT = "Micropile"
                    Case 6
                        MT = "Drill in Displace."
                End Select
            End If

            ' The "Pile cap" prefix is added only when the critical indices are valid, which is
            ' exactly when PPP came from the critical footing.
            If DS(i).DaldaDexanalysisMode > 0 Then
                If DS(i).iCritFoot >= 0 And DS(i).iCritFTpile >= 0 Then
                    MT = "Pile cap, pile:" & PPP.MyPile.Name & "," & MT
                End If
            End If
            s(2, k) = MT

            If DS(i).IsCalculated Then


                ' Round returns a Double, which is implicitly converted to text when stored in the
                ' string grid.
                s(3, k) = Round(DS(i).FmaxComp, 1)
                s(4, k) = Round(DS(i).RmaxComp, 1)
                s(5, k) = Round(DS(i).FmaxTension, 1)
                s(6, k) = Round(DS(i).RmaxTension, 1)


                s(7, k) = Round(DS(i).STRmax, 3)

                ' Section-level maxima are overwritten, so the cap's reactions and design
                ' capacities are shown instead.
                If OptionPassPileCap = True And DS(i).DaldaDexanalysisMode > 0 Then
                    If DS(i).iCritFoot >= 0 And DS(i).iCritFTpile >= 0 Then
                        s(3, k) = Round(DS(i).Footings(DS(i).iCritFoot).RES.CapSummaryResults.FreactionCompMax, 1)
                        s(4, k) = Round(DS(i).Footings(DS(i).iCritFoot).RES.CapSummaryResults.Cap_RDES_COMP, 1)
                        s(5, k) = Round(DS(i).Footings(DS(i).iCritFoot).RES.CapSummaryResults.FreactionTensMax, 1)
                        s(6, k) = Round(DS(i).Footings(DS(i).iCritFoot).RES.CapSummaryResults.Cap_RDES_TENS, 1)
                    End If
                End If

                If Not PPP Is Nothing Then
                    ' Total length is the fixed plus free length, for example 8.25 + 1.5 gives
                    ' 9.75.
                    s(8, k) = Round(PPP.Lfix + PPP.Lfree, 3)
                    If DS(i).PileSupports(0).IsHelical Then
                        ' A helical pile reads its diameter and helix summary from the project's
                        ' helical anchor list, indexed by the pile's Index. Other piles use the
                        ' maximum diameter from their results and the tip plate area with the
                        ' length unit followed by "2". These rows round with the section's own
                        ' ProjectInfo settings.
                        s(9, k) = Round(MOD_3D_Project.HelicalAnchors(PPP.MyPile.Index).Dp, DS(i).ProjectInfo.RoundDX)
                        s(10, k) = MOD_3D_Project.HelicalAnchors(PPP.MyPile.Index).Return_HelixStringSummary
                    Else
                        s(9, k) = Round(PPP.MyRes.GetNHpileDmax(), DS(i).ProjectInfo.RoundDX)
                        s(10, k) = "Atip=" & " " & Round(PPP.MyPile.MyTipPlate.Ah, DS(i).ProjectInfo.RoundA) & " " & DS(i).ProjectInfo.UnitL & "2"
                    End If
                Else
                    s(8, k) = " "
                    s(9, k) = " "
                    s(10, k) = " "
                End If

                ' A negative P-y compression capacity means no such result, so all four P-y rows
                ' show "N/A".
                If DS(i).RmaxComp_PY < 0 Then
                    s(11, k) = "N/A"
                    s(12, k) = "N/A"
                    s(13, k) = "N/A"
                    s(14, k) = "N/A"
                Else
                    ' The P-y and lateral rows round with the project-wide GeneralInfo settings
                    ' for force, displacement and moment.
                    s(11, k) = Round(DS(i).RmaxComp_PY, Project3D.GeneralInfo.RoundF)
                    s(12, k) = Round(DS(i).YmaxComp_PY, Project3D.GeneralInfo.RoundDX)
                    s(13, k) = Round(DS(i).RallComp_PY, Project3D.GeneralInfo.RoundF)
                    s(14, k) = Round(DS(i).YallComp_PY, Project3D.GeneralInfo.RoundDX)
                End If

                ' Mode 0 reads the single-pile critical lateral results. Other modes read the
                ' combined-load lateral results, or leave blanks when no pile was found.
                If DS(i).DaldaDexanalysisMode = 0 Then
                    s(15, k) = Round(PPP.MyRes.LateralCritical.DX, Project3D.GeneralInfo.RoundDX)
                    s(16, k) = Round(PPP.MyRes.LateralCritical.Fx, Project3D.GeneralInfo.RoundF)
                    s(17, k) = Round(PPP.MyRes.LateralCritical.M, Project3D.GeneralInfo.RoundM)
                ElseIf Not PPP Is Nothing Then
                    s(15, k) = Round(PPP.MyRes.LateralCritical_COMB.DX, Project3D.GeneralInfo.RoundDX)
                    s(16, k) = Round(PPP.MyRes.LateralCritical_COMB.Fx, Project3D.GeneralInfo.RoundF)
                    s(17, k) = Round(PPP.MyRes.LateralCritical_COMB.M, Project3D.GeneralInfo.RoundM)
                Else
                    s(15, k) = " "
                    s(16, k) = " "
                    s(17, k) = " "
                End If

            Else
                ' An uncalculated section still shows its name, state and pile type, but rows 3 to
                ' 17 are all "N/A".
                MT = "N/A"
                s(3, k) = MT
                s(4, k) = MT
                s(5, k) = MT
                s(6, k) = MT

                s(7, k) = MT

                s(8, k) = MT
                s(9, k) = MT
                s(10, k) = MT

                s(11, k) = MT
                s(12, k) = MT
                s(13, k) = MT
                s(14, k) = MT

                s(15, k) = MT
                s(16, k) = MT
                s(17, k) = MT
            End If

        Next

    End Sub


End Module
