' Builds stage-by-stage summary tables of helical pile results as two-dimensional string arrays.
' Column 0 holds row labels with units from GeneralInfo, row 0 holds stage names, and stage i
' fills column i+1. One method reads a pile support chosen by index from a DesignSection. The
' other reads a Pile directly, adds a second lateral direction and can take axial loads from
' stress-point results. Both insert four PY rows after the compression capacity row when any stage
' has a positive PY capacity, shifting every later row by four. The fixed row offsets in each fill
' loop must stay in step with the label order.
Imports HelixPile.MOD_3D_Project

Partial Module MOD_Helical
	
	
	Partial Public Class Helical_Pile
		Public Const ConstructionMethodCOde_HEL As Integer = 23

		''' <summary>
		''' Fills S for the support DS.PileSupports(iH). S is reallocated, so anything the caller
		''' passed in is discarded. The column count follows this class's own IsActive, so DS.Stages
		''' and every per-stage result array of the support need at least that many entries.
		''' </summary>
		Public Sub GenerateSummaryTableAllStagesReport(ByRef S(,) As String, ByRef DS As DesignSection, ByRef iH As Integer)
			Dim i As Integer
			Dim MaxStage As Integer = IsActive.GetUpperBound(0)
			Dim NewRow As Integer
			Dim j As Integer
			Dim NewR As Integer
			Dim NewCol As Integer
			Dim isPY As Boolean
			' The scan runs over the bounds of MyRes.IsActive but indexes PYcriteria, so
			' PYcriteria must be at least that long. NewR = 4 is the row shift applied to
			' everything below the PY block; it stays 0 when no stage has a positive PallGEO.
			If DS.PileSupports(iH).MyRes.PYcriteria IsNot Nothing Then
				For i = 0 To DS.PileSupports(iH).MyRes.IsActive.GetUpperBound(0)
					If DS.PileSupports(iH).MyRes.PYcriteria(i).PallGEO > 0 Then
						isPY = True
						NewR = 4
						Exit For
					End If
				Next
			End If
			' Without PY rows the table has rows 0 to 21; with them it has rows 0 to 25. Columns
			' run from 0 to MaxStage+1. For example, three stages (MaxStage = 2) with PY active
			' give S(25, 3).
			ReDim S(21 + NewR, MaxStage + 1)
			S(0, 0) = "Stage"
			NewRow = 1
			S(NewRow, 0) = "Factored load comp. (" & GeneralInfo.UnitF & ")"
			NewRow = 2
			S(NewRow, 0) = "Factored load tension (" & GeneralInfo.UnitF & ")"
			NewRow = 3
			S(NewRow, 0) = "Capacity GEO. Comp. (" & GeneralInfo.UnitF & ")"
			If isPY Then
				NewRow += 1
				S(NewRow, 0) = "PY Cap GEO.ult (" & GeneralInfo.UnitF & ")"
				NewRow += 1
				S(NewRow, 0) = "PY y@GEO.ult (" & GeneralInfo.UnitD & ")"
				NewRow += 1
				S(NewRow, 0) = "PY Cap GEO.Des (" & GeneralInfo.UnitF & ")"
				NewRow += 1
				S(NewRow, 0) = "PY y@GEO.Des (" & GeneralInfo.UnitD & ")"
			End If
			' NewRow is reset rather than incremented, so the tension capacity row lands at 4+NewR
			' whether or not the PY block was written.
			NewRow = 4 + NewR
			S(NewRow, 0) = "Capacity GEO. Tension (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Capacity STR. (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Comp. cylinder method (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Comp. plate method (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Tension cylinder method (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Tension plate method (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Stress check"
			NewRow += 1
			S(NewRow, 0) = "Stress check STR"
			NewRow += 1
			S(NewRow, 0) = "Stress check GEO"
			NewRow += 1
			S(NewRow, 0) = "Unbraced length (" & GeneralInfo.UnitL & ")"
			NewRow += 1
			S(NewRow, 0) = "Design life (years)"
			NewRow += 1
			S(NewRow, 0) = "Thickness loss protection"
			' The protection-loss unit comes from the unit system rather than GeneralInfo.UnitD:
			' mils for English and mm otherwise.
			If GeneralInfo.UnitSystem = enumUnitSystem.English Then
				S(NewRow, 0) += " (mils)"
			Else
				S(NewRow, 0) += " (mm)"
			End If
			NewRow += 1
			S(NewRow, 0) = "Thickness loss steel (" & GeneralInfo.UnitD & ")"
			NewRow += 1
			S(NewRow, 0) = "Steel loss %"
			NewRow += 1
			S(NewRow, 0) = "Other warnings"
			NewRow += 1
			S(NewRow, 0) = "Lat. Dx (" & GeneralInfo.UnitD & ")"
			NewRow += 1
			S(NewRow, 0) = "Lat. Fx (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Lat. M (" & GeneralInfo.UnitM & ")"


			' Each value is a rounded Double assigned to a String cell, so implicit conversion
			' turns it into text.
			For i = 0 To MaxStage
				NewCol = i + 1
				S(0, NewCol) = DS.Stages(i).Name
				If DS.PileSupports(iH).MyPile.IsActive(i) Then
					NewRow = 1
					' Only a positive compression total is shown; a negative total is clamped to
					' 0.
					S(NewRow, NewCol) = Math.Round(Math.Max(DS.PileSupports(iH).MyLoads.TotalLoadZcomp(i), 0), Project3D.GeneralInfo.RoundF)
					NewRow = 2
					' Tension is held as a negative value and shown as its magnitude. A total of
					' -12.5 becomes 12.5, while a positive 3 becomes 0.
					S(NewRow, NewCol) = Math.Round(Math.Abs(Math.Min(DS.PileSupports(iH).MyLoads.TotalLoadZtension(i), 0)), Project3D.GeneralInfo.RoundF)
					NewRow = 3
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.PallGEO(i), Project3D.GeneralInfo.RoundF)
					If isPY Then
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).PultGEO, Project3D.GeneralInfo.RoundF)
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).yUltGEO, Project3D.GeneralInfo.RoundDX)
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).PallGEO, Project3D.GeneralInfo.RoundF)
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.PYcriteria(i).yALLGEO, Project3D.GeneralInfo.RoundDX)
					End If
					NewRow = 4 + NewR
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.PallGEOtension(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.PallSTR(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.FXcylinderMethod(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.FXindividualPlate(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.FXcylinderMethod_Tension(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.FXindividualPlateTension(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					' The stress ratios and the unbraced length use a fixed three decimals instead
					' of the GeneralInfo rounding settings.
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.StressCheck(i), 3)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.StressCheckSTR(i), 3)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.StressCheckGEO(i), 3)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.Lunbraced(i), 3)
					' The design-life rows (14 to 18 plus NewR) are filled only when the stage
					' enables the check and the support's result IsActive flag is set. Otherwise
					' the Else branch writes N/A into the same five rows, so the row count below
					' stays the same.
					If DS.Stages(i).HelicalSettings.ExamineDesignLife And DS.PileSupports(iH).MyRes.IsActive(i) Then
						NewRow += 1
						S(NewRow, NewCol) = DS.Stages(i).HelicalSettings.TimeDesign
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.TlossProtect(i), 2)
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.TlossSteel(i), 2)
						NewRow += 1
						' The steel loss is a percentage of Tp, capped at 100. For example,
						' TlossSteel 0.05 with Tp 0.25 gives 20, and any loss above Tp shows as
						' 100.
						S(NewRow, NewCol) = Math.Round(Math.Min(100 * DS.PileSupports(iH).MyRes.TlossSteel(i) / HelicalAnchors(DS.PileSupports(iH).MyPile.Index).Tp, 100), 2)
						NewRow += 1
						' The warning compares the loss with half the thickness of the first
						' plate, MyPlates(0), only.
						If DS.PileSupports(iH).MyRes.TlossSteel(i) > 0.5 * HelicalAnchors(DS.PileSupports(iH).MyPile.Index).MyPlates(0).Th Then
							S(NewRow, NewCol) = "Plate thickness loss >50%"
						Else
							S(NewRow, NewCol) = "N/A"
						End If
					Else
						NewRow += 1
						S(NewRow, NewCol) = "N/A"
						S(NewRow + 1, NewCol) = "N/A"
						S(NewRow + 2, NewCol) = "N/A"
						S(NewRow + 3, NewCol) = "N/A"
						S(NewRow + 4, NewCol) = "N/A"
					End If
					' The lateral rows start at the hard-coded row 19+NewR. This matches the
					' labels only while rows 4+NewR through 18+NewR keep their current count and
					' order.
					NewRow = 19 + NewR
					S(NewRow, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.LateralPY(i).DXreport, Project3D.GeneralInfo.RoundDX)
					S(NewRow + 1, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.LateralPY(i).FXreport, Project3D.GeneralInfo.RoundF)
					S(NewRow + 2, NewCol) = Math.Round(DS.PileSupports(iH).MyRes.LateralPY(i).Mreport, Project3D.GeneralInfo.RoundM)
				Else
					' For an inactive stage, every data row, including the PY rows, gets N/A,
					' while row 0 still receives the stage name.
					For j = 1 To S.GetUpperBound(0)
						S(j, NewCol) = "N/A"
					Next
				End If

			Next
		End Sub
		''' <summary>
		''' Builds the same table for a Pile passed in directly. The lateral block holds both
		''' directions, Dx, Dy, Fx, Mxx, Fy and Myy, in rows 19 to 24 plus NewR, which adds three
		''' rows over the support version.
		''' </summary>
		Public Sub GenerateSummaryTableAllStagesReportPile(ByRef S(,) As String, ByRef DS As DesignSection, ByRef FP As Pile)
			Dim i As Integer
			Dim MaxStage As Integer = IsActive.GetUpperBound(0)
			Dim NewRow As Integer
			Dim j As Integer
			Dim NewR As Integer
			Dim NewCol As Integer
			Dim isPY As Boolean
			If FP.MyRes.PYcriteria IsNot Nothing Then
				For i = 0 To FP.MyRes.IsActive.GetUpperBound(0)
					If FP.MyRes.PYcriteria(i).PallGEO > 0 Then
						isPY = True
						NewR = 4
						Exit For
					End If
				Next
			End If
			' Without PY rows the table has rows 0 to 24; with them it has rows 0 to 28.
			ReDim S(24 + NewR, MaxStage + 1)
			S(0, 0) = "Stage"
			NewRow = 1
			S(NewRow, 0) = "Factored load comp. (" & GeneralInfo.UnitF & ")"
			NewRow = 2
			S(NewRow, 0) = "Factored load tension (" & GeneralInfo.UnitF & ")"
			NewRow = 3
			S(NewRow, 0) = "Capacity GEO. Comp. (" & GeneralInfo.UnitF & ")"
			If isPY Then
				NewRow += 1
				S(NewRow, 0) = "PY Cap GEO.ult (" & GeneralInfo.UnitF & ")"
				NewRow += 1
				S(NewRow, 0) = "PY y@GEO.ult (" & GeneralInfo.UnitD & ")"
				NewRow += 1
				S(NewRow, 0) = "PY Cap GEO.Des (" & GeneralInfo.UnitF & ")"
				NewRow += 1
				S(NewRow, 0) = "PY y@GEO.Des (" & GeneralInfo.UnitD & ")"
			End If
			NewRow = 4 + NewR
			S(NewRow, 0) = "Capacity GEO. Tension (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Capacity STR. (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Comp. cylinder method (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Comp. plate method (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Tension cylinder method (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Tension plate method (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Stress check"
			NewRow += 1
			S(NewRow, 0) = "Stress check STR"
			NewRow += 1
			S(NewRow, 0) = "Stress check GEO"
			NewRow += 1
			S(NewRow, 0) = "Unbraced length (" & GeneralInfo.UnitL & ")"
			NewRow += 1
			S(NewRow, 0) = "Design life (years)"
			NewRow += 1
			S(NewRow, 0) = "Thickness loss protection"
			If GeneralInfo.UnitSystem = enumUnitSystem.English Then
				S(NewRow, 0) += " (mils)"
			Else
				S(NewRow, 0) += " (mm)"
			End If
			NewRow += 1
			S(NewRow, 0) = "Thickness loss steel (" & GeneralInfo.UnitD & ")"
			NewRow += 1
			S(NewRow, 0) = "Steel loss %"
			NewRow += 1
			S(NewRow, 0) = "Other warnings"
			NewRow += 1
			S(NewRow, 0) = "Lat. Dx (" & GeneralInfo.UnitD & ")"
			NewRow += 1
			S(NewRow, 0) = "Lat. Dy (" & GeneralInfo.UnitD & ")"
			NewRow += 1
			S(NewRow, 0) = "Lat. Fx (" & GeneralInfo.UnitF & ")"
			NewRow += 1
			S(NewRow, 0) = "Lat. Mxx (" & GeneralInfo.UnitM & ")"
			' Fy and Myy are placed by absolute index rather than by increment. The values equal
			' the next two increments, and their order matches the order in which the fill loop
			' writes the y-direction results.
			NewRow = 23 + NewR
			S(NewRow, 0) = "Lat. Fy (" & GeneralInfo.UnitF & ")"
			NewRow = 24 + NewR
			S(NewRow, 0) = "Lat. Myy (" & GeneralInfo.UnitM & ")"

			For i = 0 To MaxStage
				NewCol = i + 1
				S(0, NewCol) = DS.Stages(i).Name
				If FP.MyPile.IsActive(i) Then
					' In mode 0 the factored loads come from the MyLoads totals. Any other mode
					' uses Paxial from the first PYpileRES entry at the stage's stress point,
					' splitting that one value by sign into the compression row and the tension
					' magnitude row. Each read sits in a Try, so a failing lookup writes N/A for
					' that cell and the rest of the table is still built.
					If DS.DaldaDexanalysisMode = 0 Then
						NewRow = 1
						Try
							S(NewRow, NewCol) = Math.Round(Math.Max(FP.MyLoads.TotalLoadZcomp(i), 0), Project3D.GeneralInfo.RoundF)
						Catch ex As Exception
							S(NewRow, NewCol) = "N/A"
						End Try
						NewRow = 2
						Try
							S(NewRow, NewCol) = Math.Round(Math.Abs(Math.Min(FP.MyLoads.TotalLoadZtension(i), 0)), Project3D.GeneralInfo.RoundF)
						Catch ex As Exception
							S(NewRow, NewCol) = "N/A"
						End Try
					Else
						NewRow = 1
						Try
							S(NewRow, NewCol) = Math.Round(Math.Max(FP.MyRes.StressPoints(i).PYpileRES(0).Paxial, 0), Project3D.GeneralInfo.RoundF)
						Catch ex As Exception
							S(NewRow, NewCol) = "N/A"
						End Try
						NewRow = 2
						Try
							S(NewRow, NewCol) = Math.Round(Math.Abs(Math.Min(FP.MyRes.StressPoints(i).PYpileRES(0).Paxial, 0)), Project3D.GeneralInfo.RoundF)
						Catch ex As Exception
							S(NewRow, NewCol) = "N/A"
						End Try
					End If
					NewRow = 3
					S(NewRow, NewCol) = Math.Round(FP.MyRes.PallGEO(i), Project3D.GeneralInfo.RoundF)
					If isPY Then
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(FP.MyRes.PYcriteria(i).PultGEO, Project3D.GeneralInfo.RoundF)
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(FP.MyRes.PYcriteria(i).yUltGEO, Project3D.GeneralInfo.RoundDX)
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(FP.MyRes.PYcriteria(i).PallGEO, Project3D.GeneralInfo.RoundF)
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(FP.MyRes.PYcriteria(i).yALLGEO, Project3D.GeneralInfo.RoundDX)
					End If
					NewRow = 4 + NewR
					S(NewRow, NewCol) = Math.Round(FP.MyRes.PallGEOtension(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(FP.MyRes.PallSTR(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(FP.MyRes.FXcylinderMethod(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(FP.MyRes.FXindividualPlate(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(FP.MyRes.FXcylinderMethod_Tension(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(FP.MyRes.FXindividualPlateTension(i), Project3D.GeneralInfo.RoundF)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(FP.MyRes.StressCheck(i), 3)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(FP.MyRes.StressCheckSTR(i), 3)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(FP.MyRes.StressCheckGEO(i), 3)
					NewRow += 1
					S(NewRow, NewCol) = Math.Round(FP.MyRes.Lunbraced(i), 3)
					' The same gating applies here, using this pile's MyRes.IsActive flag.
					If DS.Stages(i).HelicalSettings.ExamineDesignLife And FP.MyRes.IsActive(i) Then
						NewRow += 1
						S(NewRow, NewCol) = DS.Stages(i).HelicalSettings.TimeDesign
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(FP.MyRes.TlossProtect(i), 2)
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(FP.MyRes.TlossSteel(i), 2)
						NewRow += 1
						S(NewRow, NewCol) = Math.Round(Math.Min(100 * FP.MyRes.TlossSteel(i) / HelicalAnchors(FP.MyPile.Index).Tp, 100), 2)
						NewRow += 1
						If FP.MyRes.TlossSteel(i) > 0.5 * HelicalAnchors(FP.MyPile.Index).MyPlates(0).Th Then
							S(NewRow, NewCol) = "Plate thickness loss >50%"
						Else
							S(NewRow, NewCol) = "N/A"
						End If
					Else
						NewRow += 1
						S(NewRow, NewCol) = "N/A"
						S(NewRow + 1, NewCol) = "N/A"
						S(NewRow + 2, NewCol) = "N/A"
						S(NewRow + 3, NewCol) = "N/A"
						S(NewRow + 4, NewCol) = "N/A"
					End If
					' The block below the PY rows is shifted by NewR, so the lateral rows are 19
					' to 24 with no PY rows and 23 to 28 with them.
					NewRow = 19 + NewR
					S(NewRow, NewCol) = Math.Round(FP.MyRes.LateralPY(i).DXreport, Project3D.GeneralInfo.RoundDX)
					' LateralPY supplies the x-direction results and LateralPY_YY the y-direction
					' results. Both deflections come first, then the x force and moment, then the
					' y force and moment, matching the label rows.
					S(NewRow + 1, NewCol) = Math.Round(FP.MyRes.LateralPY_YY(i).DXreport, Project3D.GeneralInfo.RoundDX)
					S(NewRow + 2, NewCol) = Math.Round(FP.MyRes.LateralPY(i).FXreport, Project3D.GeneralInfo.RoundF)
					S(NewRow + 3, NewCol) = Math.Round(FP.MyRes.LateralPY(i).Mreport, Project3D.GeneralInfo.RoundM)
					S(NewRow + 4, NewCol) = Math.Round(FP.MyRes.LateralPY_YY(i).FXreport, Project3D.GeneralInfo.RoundF)
					S(NewRow + 5, NewCol) = Math.Round(FP.MyRes.LateralPY_YY(i).Mreport, Project3D.GeneralInfo.RoundM)
				Else
					For j = 1 To S.GetUpperBound(0)
						S(j, NewCol) = "N/A"
					Next
				End If
				
			Next
		End Sub

	End Class

	
End Module
