' Builds the axial force and moment interaction envelope of a concrete section for one
' neutral-axis angle by sweeping pairs of strains and asking LocateNeutralAxis for the axial
' force, moment and PHI of each pair. Each accepted point grows the shared arrays Menv, Nenv, eC,
' eT, sNA, NAexists and PHI together, so one index j describes one point. Four sweeps run in
' order: negative-moment points while the second strain varies, negative-moment points while the
' first strain steps, a compression-only positive branch, then positive-moment points mirroring
' the first sweep. The slice results are reset and recomputed before any sweep, and AS3600_2018
' codes get a final PHI adjustment.
Imports Microsoft.Office.Interop.Word
Imports DeepEx
Imports DeepEx.num
Imports DeepEx.cv
Partial Module MOD_ConcreteDetailSection
	Partial Public Class ConcreteDetailedSection
		'//CONCRETE SECTION
		'/OUTPUT VALUES OF INTERACTION DIAGRAM - NEUTRAL AXIS ANGLE, X, Y, AND STRAIN

		'INTERACTION DIAGRAM FOR SPECIFIED GEOMETRY OF MAIN REINFORCEMENT (geometry of prestressing is constant)
		Public Sub IterateStrainsWithSteelSections(ByRef ang As Double, ByRef eCmax As Double, ByRef eSmax As Double, ByRef RC As MOD_Materials.StructuralMaterial, ByRef RM As MOD_Materials.StructuralMaterial, ByRef CD As MOD_ConcreteCode.ConcreteCode, ByRef IsSpiral As Boolean, ByRef CS As MOD_ConcreteSections.ConcreteSection, ByRef MyConc As MOD_Materials.StructuralMaterial, ByRef MyI As MODprojectInfo.ProjectInformation)
			'RC = rebaric concrete
			'eCmax - maximum strain at compression face
			'eSmax - maximum strain at tension face
			Dim A As New sNodeCl
			Dim B As New sNodeCl
			Dim C As New sNodeCl
			Dim D As New sNodeCl
			Dim Q As New sNodeCl
			'reset slices
			Call ResetAllSliceResults()
			Call CalculateSliceCentroidsAreas()
			Call PlaceMomentArmsToSlicesAndRebars(PL, ang)
			Dim HitUp As Boolean
			Dim HitDown As Boolean
			' Every stored axial value is capped at Pmax through Math.Min, so the envelope never
			' goes past this compression limit.
			Dim Pmax As Double = PaxialMax(RC, RM, CD, CS, MyI)
			LocateExtremeFibers(ang, PL, A, B, C, D, HitUp, HitDown)

			Dim ten As sNodeCl = Nothing
			Dim Ast1 As New sNodeCl
			Dim i As Integer, j As Integer, Mmax As Double = 0.0#, Npos As Double = 0.0#, p As Double, x As Double
			Dim dN As Double
			Dim eTen As Double = eCmax / 6.0#
			Dim nx As Integer = 100
			' ACI codes use 200 steps instead of 100, which halves the strain step of the first
			' and last sweeps.
			If CD.IsACI() Then nx = 200
			Dim dx As Double = (eSmax - eTen) / nx
			Dim eS As Double
			Dim eSc As Double
			Dim Tpos As sNodeCl = Nothing
			Dim neu As sNodeCl = New sNodeCl
			' Clearing the arrays makes ReDim Preserve rebuild them from index 0 instead of adding
			' to a previous angle's results.
			Nenv = Nothing
			Menv = Nothing
			eC = Nothing
			eT = Nothing
			sNA = Nothing
			NAexists = Nothing
			Dim iexists As Boolean
			j = -1
			j += 1
			ReDim Preserve Menv(j)
			ReDim Preserve Nenv(j)
			ReDim Preserve eC(j)
			ReDim Preserve eT(j)
			ReDim Preserve sNA(j)
			ReDim Preserve NAexists(j)
			ReDim Preserve PHI(j)
			' Entry 0 holds only the axial limit and leaves its moment at 0, so it is the
			' envelope's starting point.
			Nenv(j) = Pmax
			If CD.IsACI() Then
				Pmax = ACI_ReturnMaxCompression(MyConc.Fc, RebarSteel(RebarMatIndex).Fb, IsSpiral, CS)
				Nenv(j) = Pmax
			End If


			For i = 0 To nx
				' Runs from eTen at i = 0 to eSmax at i = nx; for example, with eCmax = -0.0035,
				' eTen is about -0.000583.
				eS = eTen + (eSmax - eTen) * i / nx


				If eS <= 0 Then
					Tpos = B.clone
				Else
					Tpos = D.clone
				End If
				'increasing ec by lets say 1/6th of the strain zone
				Npos = 0 : Mmax = 0
				iexists = False
				Ast1 = LocateNeutralAxis(eCmax, eS, A, Tpos, RC.ec2, RC.ec3, RC.eru, ten, Npos, Mmax, iexists, CD, IsSpiral, p, CS, MyConc)
				' Only negative moments are kept in this sweep; other results are dropped without
				' ending the loop.
				If Mmax < 0 Then
					j += 1
					ReDim Preserve Menv(j)
					ReDim Preserve Nenv(j)
					ReDim Preserve eC(j)
					ReDim Preserve eT(j)
					ReDim Preserve sNA(j)
					ReDim Preserve NAexists(j)
					ReDim Preserve PHI(j)
					Menv(j) = Mmax
					' The sign of Npos is flipped before storing, then the value is capped at
					' Pmax.
					Nenv(j) = Math.Min(-Npos, Pmax)
					eC(j) = eCmax
					eT(j) = eS
					PHI(j) = p
					If iexists Then
						NAexists(j) = True
						sNA(j) = Ast1.clone
					End If
				End If
			Next i

			dN = 0.00025
			' The quotient is rounded to an Integer; for example, eCmax = -0.0035 and eSmax = 0.01
			' give -54, so Math.Abs gives 54 steps.
			Dim n2 As Integer = (eCmax - eSmax) / dN
			For i = 1 To Math.Abs(n2)
				eSc = eSmax
				x = eCmax + dN * i
				Tpos = D.clone
				Npos = 0 : Mmax = 0
				' p is reset to 1.0 here so each call starts from the same PHI input.
				iexists = False : p = 1.0#
				Ast1 = LocateNeutralAxis(x, eSc, A, Tpos, RC.ec2, RC.ec3, RC.eru, ten, Npos, Mmax, iexists, CD, IsSpiral, p, CS, MyConc)
				If Mmax < 0 Then

					j += 1
					ReDim Preserve Menv(j)
					ReDim Preserve Nenv(j)
					ReDim Preserve eC(j)
					ReDim Preserve eT(j)
					ReDim Preserve sNA(j)
					ReDim Preserve NAexists(j)
					ReDim Preserve PHI(j)
					Menv(j) = Mmax
					Nenv(j) = Math.Min(-Npos, Pmax)
					eC(j) = x
					eT(j) = eSc
					PHI(j) = p
					If iexists Then
						NAexists(j) = True
						sNA(j) = Ast1.clone
					End If
				ElseIf Mmax >= 0 Then
					' The first non-negative moment ends this sweep.
					Exit For
				End If
			Next i


			'add last point of pure compression
			j += 1
			ReDim Preserve Menv(j)
			ReDim Preserve Nenv(j)
			' This entry copies the previous axial value and keeps a zero moment, giving a
			' zero-moment point at that force.
			Nenv(j) = Nenv(j - 1)
			ReDim Preserve eC(j)
			ReDim Preserve eT(j)
			ReDim Preserve NAexists(j)
			ReDim Preserve sNA(j)
			ReDim Preserve PHI(j)

			'sweep from the beggining and see if theres a pure compression strain by concrete alone
			Dim existsCompr As Boolean = False
			Dim eCC As Double
			eCC = eSmax
			For i = 1 To Math.Abs(n2)
				eSc = eSmax
				' Steps down from eSmax by 0.00025 per pass and is clamped to at most 0; for
				' example, eSmax = 0.01 at i = 1 gives 0.
				x = eCC - 0.00025 * (i - 1)
				x = Math.Min(x, 0)
				' After the first stored point, a pass whose strains equal the last stored pair is
				' skipped so no duplicate is added.
				If existsCompr = False OrElse Not (x = eC(j) And eSc = eT(j)) Then
					Tpos = C.clone
					Npos = 0 : Mmax = 0
					iexists = False
					Ast1 = LocateNeutralAxis(x, eSc, B, Tpos, RC.ec2, RC.ec3, RC.eru, ten, Npos, Mmax, iexists, CD, IsSpiral, p, CS, MyConc)
					If Mmax > 0 Then
						' The first positive result adds an extra entry with only Nenv and PHI
						' set, so the positive branch starts from a zero moment.
						If existsCompr = False Then
							'then this is first time it is done
							j += 1
							ReDim Preserve Menv(j)
							ReDim Preserve Nenv(j)
							ReDim Preserve eC(j)
							ReDim Preserve eT(j)
							ReDim Preserve sNA(j)
							ReDim Preserve NAexists(j)
							ReDim Preserve PHI(j)
							'will put 2 results
							Nenv(j) = -Npos : PHI(j) = p
							existsCompr = True
						End If
						j += 1
						ReDim Preserve Menv(j)
						ReDim Preserve Nenv(j)

						ReDim Preserve eC(j)
						ReDim Preserve eT(j)
						ReDim Preserve sNA(j)
						ReDim Preserve NAexists(j)
						ReDim Preserve PHI(j)
						If iexists Then
							NAexists(j) = True
							sNA(j) = Ast1.clone
						End If
						Menv(j) = Mmax
						Nenv(j) = Math.Min(-Npos, Pmax)
						eC(j) = x
						eT(j) = eSc
						PHI(j) = p
						existsCompr = True
					Else
						Exit For
					End If
				End If
			Next i

			For i = 0 To nx
				' Mirrors the first sweep, going from eSmax back to eTen.
				eSc = eSmax + (-eSmax + eTen) * i / nx

				If eSc <= 0 Then
					Tpos = A.clone
				Else
					Tpos = C.clone
				End If
				'increasing ec by lets say 1/6th of the strain zone
				Npos = 0 : Mmax = 0
				iexists = False
				Ast1 = LocateNeutralAxis(eCmax, eSc, B, Tpos, RC.ec2, RC.ec3, RC.eru, ten, Npos, Mmax, iexists, CD, IsSpiral, p, CS, MyConc)
				If Mmax > 0 Then
					j += 1
					ReDim Preserve Menv(j)
					ReDim Preserve Nenv(j)
					ReDim Preserve eC(j)
					ReDim Preserve eT(j)
					ReDim Preserve sNA(j)
					ReDim Preserve NAexists(j)
					ReDim Preserve PHI(j)
					If iexists Then
						NAexists(j) = True
						sNA(j) = Ast1.clone
					End If
					Menv(j) = Mmax
					Nenv(j) = Math.Min(-Npos, Pmax)
					eC(j) = eCmax
					eT(j) = eSc
					PHI(j) = p
				Else
					' The first non-positive moment ends this sweep.
					Exit For
				End If
			Next i
			'one last zero point
			j += 1
			ReDim Preserve Menv(j)
			ReDim Preserve Nenv(j)
			ReDim Preserve eC(j)
			ReDim Preserve eT(j)
			ReDim Preserve sNA(j)
			ReDim Preserve NAexists(j)
			ReDim Preserve PHI(j)
			' A closing zero-moment point at Pmax matches entry 0, so the envelope ends where it
			' began.
			Nenv(j) = Pmax

			' Only AS3600_2018 adjusts PHI; other codes keep the PHI values returned by
			' LocateNeutralAxis.
			Select Case CD.GeneralType
				Case MOD_ConcreteCode.ConcreteCode.enumDesignCode.AS3600_2018
					Call AS3600_2018_AdjustForPHI(PL, A, B, C, D, HitUp, HitDown, RC, RM, CD, CS, MyI)

			End Select
		End Sub


End Class
End Module
