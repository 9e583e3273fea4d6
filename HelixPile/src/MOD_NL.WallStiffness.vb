' Computes a retaining wall's bending stiffness and expresses it as an equivalent moment of
' inertia per unit spacing, measured against a reference modulus. A single function branches on
' the wall type and sums the section's EI into Temp1, scaled by Emm. Some branches add a
' pile-offset term, a concrete contribution or secondary-pile stiffness. The total is then divided
' by Ewall times ConvEL and by the spacing S. Along the way the function builds a text trace in
' CalcString1, gated by the module-level OptionIgnoreParatieCommentsB. In the SPTC case it also
' writes new section dimensions back into the caller's wall.
Option Explicit On
Imports System.Drawing.Drawing2D

Partial Module MOD_NL
#Region "Wall Stiffness"

	''' <summary>
	''' Returns EI / (Ewall × MyI.ConvEL) / MyW.S, with EI built from the case that matches
	''' MyW.WallType. CalcString1 is an output: most cases start it afresh with "=", so any text
	''' passed in is replaced. The SPTC case also overwrites MyW.Diaphragm(0).H, Bf and A. If no
	''' case matches, Temp1 stays 0 and the function returns 0.
	''' </summary>
	Public Function PAR_GEN_WALL_I(ByRef MyW As Wall, ByRef MyU As Integer, ByRef Ewall As Double, ByRef MyI As ProjectInformation, ByRef CalcString1 As String, ByRef tempSpace1 As String, ByRef CombinedUseKingPiles As Boolean, ByRef P3 As Project3D_Deep) As Double
		Dim Ecc As String
		Dim Ixx As String
		Dim ConcreteEffectIeq As Double
		' Temp1 holds the running EI product in Emm-scaled units and later the normalized result.
		' Temp2 holds the separate pile-offset increment before it is added.
		Dim Temp1 As Double = 0	'Temp var used as function output
		Dim Temp2 As Double = 0

		Dim Emm As Double = 1 / 144
		Dim Lmm As Double = 12
		Dim UnitSTR1 As String, UnitSTR2 As String
		Dim ct As Double
		Dim Rd2 As Double
		' Despite its name, this holds the effective concrete width handed to Ieff_SecantWall. It
		' is 0 whenever the concrete is to be ignored.
		Dim kingPileDiam As Double 'updated on 10/05/2020 for secant wall

		If MyU = 2 Then
			Emm = 0.00001
			Lmm = 100
		End If
		' For MyU of 2 or more, Emm becomes ConvEL × ConvDX^4 rounded to 15 places and Lmm becomes
		' 1 / ConvDX. These are the values the rest of the function uses for every such MyU.
		If MyU >= 2 Then ' for Design in SI 
			Emm = Math.Round(MyI.ConvEL * Math.Pow(MyI.ConvDX, 4), 15)
			Lmm = 1 / MyI.ConvDX
		End If

		' These unit suffixes are appended only to the Ecc and Ixx trace strings. They never enter
		' the numeric result.
		UnitSTR1 = " " & MyI.UnitE
		UnitSTR2 = " " & MyI.UnitI

		' In every case Ecc and Ixx are text for the trace, while Temp1 carries the number.
		' Changing how a stiffness is computed therefore means changing Temp1, not the strings.
		Select Case MyW.WallType
			Case WallTypeEnum.SoldierPileWall
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent Soldier Pile Ixx, "
				' A round timber pile uses I = π d^4 / 64 with d = W × ConvLD. For example, d =
				' 0.3 gives 0.0081 × π / 64 ≈ 0.000398.
				If MyW.WallTypeClassIndex = WallTypeClassEnum.WellPointSoldierPile Then
					If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with timber pile " & MyW.W & P3.GeneralInfo.UnitL & " diameter." & vbCrLf
					Ecc = Math.Round(P3.Timber(MyW.TimberMatIndex).E, 3) & UnitSTR1
					Ixx = Math.Round(Math.PI * Math.Pow(MyW.W * P3.GeneralInfo.ConvLD, 4) / 64, P3.GeneralInfo.RoundIX) & UnitSTR2
					Temp1 = Math.PI * Math.Pow(MyW.W * P3.GeneralInfo.ConvLD, 4) / 64 * P3.Timber(MyW.TimberMatIndex).E * Emm
					'Defining Wall Stiffness
					Dim A_Pile_Timber As Double = 0.25 * (Math.PI * (MyW.W ^ 2)) * (P3.GeneralInfo.ConvLD ^ 2)	'Pile Area (unit system adjusted)m2

					'Offset! Calculate and add Pile Offset effects on stiffness. Assume Round or pile deck
					If MyW.UsePileOffset = True And MyW.PileOffsetRigidBehavior = True Then
						' This is a parallel-axis term: factor% × A × E × Emm × (offset × Lmm /
						' 2)^2. For example, factor 50, A 0.1, E 1000, Emm 1, offset 2 and Lmm 1
						' give 0.5 × 0.1 × 1000 × 1 = 50.
						Temp2 = MyW.PileOffsetStiffnessFactor / 100 * A_Pile_Timber * P3.Timber(MyW.TimberMatIndex).E * Emm * Math.Pow((MyW.PileOffset * Lmm / 2), 2)
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increased due to one pile offset according + (% effectiveness) * [Area * (Offset/2)^2] x Etimber = " & Math.Round(Temp2, 4) & vbNewLine
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increase= " & MyW.PileOffsetStiffnessFactor & "% * " & Math.Round(A_Pile_Timber, 5) & " " & MyI.UnitA & " *(0.5 " & Math.Round(MyW.PileOffset, 5) & " " & MyI.UnitL & " * " & Lmm & ")^2 *" & P3.Timber(MyW.TimberMatIndex).E & " * " & Emm & "=" & Math.Round(Temp2, 4) & vbNewLine
						Temp1 = Temp1 + Temp2
						' The Ixx text is replaced by the combined EI divided by Esteel × Emm and
						' rounded to 8 places, so the trace shows one total inertia.
						Ixx = Math.Round(Temp1 / (MyW.Esteel * Emm), 8)
					End If
					'Offset!
				ElseIf MyW.WallTypeClassIndex = WallTypeClassEnum.SquareTimberSoldierPile Then
					' A square timber pile uses I = b^4 / 12 and area b^2, both with b = W ×
					' ConvLD. For example, b = 0.3 gives I = 0.000675.
					If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with square timber pile " & MyW.W & P3.GeneralInfo.UnitL & " size." & vbCrLf
					Ecc = Math.Round(P3.Timber(MyW.TimberMatIndex).E, 3) & UnitSTR1
					Ixx = Math.Round(Math.Pow(MyW.W * P3.GeneralInfo.ConvLD, 4) / 12, P3.GeneralInfo.RoundIX) & UnitSTR2
					Temp1 = Math.Pow(MyW.W * P3.GeneralInfo.ConvLD, 4) / 12 * P3.Timber(MyW.TimberMatIndex).E * Emm
					'Defining Wall Stiffness
					Dim A_Pile_Timber As Double = (MyW.W ^ 2) * (P3.GeneralInfo.ConvLD ^ 2)	'Pile Area (unit system adjusted)m2

					'Offset! Calculate and add Pile Offset effects on stiffness. Assume Round or pile deck
					If MyW.UsePileOffset = True And MyW.PileOffsetRigidBehavior = True Then
						Temp2 = MyW.PileOffsetStiffnessFactor / 100 * A_Pile_Timber * P3.Timber(MyW.TimberMatIndex).E * Emm * Math.Pow((MyW.PileOffset * Lmm / 2), 2)
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increased due to one pile offset according + (% effectiveness) * [Area * (Offset/2)^2] x Etimber = " & Math.Round(Temp2, 4) & vbNewLine
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increase= " & MyW.PileOffsetStiffnessFactor & "% * " & Math.Round(A_Pile_Timber, 5) & " " & MyI.UnitA & " *(0.5 " & Math.Round(MyW.PileOffset, 5) & " " & MyI.UnitL & " * " & Lmm & ")^2 *" & P3.Timber(MyW.TimberMatIndex).E & " * " & Emm & "=" & Math.Round(Temp2, 4) & vbNewLine
						Temp1 = Temp1 + Temp2
						Ixx = Math.Round(Temp1 / (MyW.Esteel * Emm), 8)
					End If
					'Offset!
				ElseIf MyW.UseReinforcement = False Then
					If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Steel Beam." & vbCrLf
					Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
					Ixx = Math.Round(MyW.Beam.Ixx, 3) & UnitSTR2
					Temp1 = MyW.Beam.Ixx * MyW.Esteel * Emm
					' A doubled channel doubles both the Ixx text and Temp1. The H-beam test below
					' does the same, and a beam has only one Type, so at most one of the two
					' applies.
					If MyW.Beam.Type = BeamTypeEnum.L_Channel And MyW.UseDoubleChannel = True Then
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall uses two channels Ixx = 2 x Beam Ixx " & Ixx & vbCrLf
						Ixx = Math.Round(MyW.Beam.Ixx * 2, 3) & UnitSTR2
						Temp1 = Temp1 * 2
					End If
					If MyW.Beam.Type = BeamTypeEnum.H And MyW.UseDoubleChannel = True Then
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall uses two H beams Ixx = 2 x Beam Ixx " & Ixx & vbCrLf
						Ixx = Math.Round(MyW.Beam.Ixx * 2, 3) & UnitSTR2
						Temp1 = Temp1 * 2
					End If
					'Defining Wall Stiffness
					'Ieq is the same no matter H300 or H400

					'Offset! Calculate and add Pile Offset effects on stiffness
					If MyW.UsePileOffset = True And MyW.PileOffsetRigidBehavior = True Then
						' The steel offset term uses Beam.A and Esteel, with the same
						' parallel-axis form as the timber branches.
						Temp2 = MyW.PileOffsetStiffnessFactor / 100 * MyW.Beam.A * MyW.Esteel * Emm * Math.Pow((MyW.PileOffset * Lmm / 2), 2)
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increased due to one pile offset according + (% effectiveness) * [Area * (Offset/2)^2] x Esteel = " & Math.Round(Temp2, 4) & vbNewLine
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increase= " & MyW.PileOffsetStiffnessFactor & "% * " & Math.Round(MyW.Beam.A, 5) & " " & MyI.UnitA & " *(0.5 " & Math.Round(MyW.PileOffset, 5) & " " & MyI.UnitL & " * " & Lmm & ")^2 *" & MyW.Esteel & " * " & Emm & "=" & Math.Round(Temp2, 4) & vbNewLine
						Temp1 = Temp1 + Temp2
						Ixx = Math.Round(Temp1 / (MyW.Esteel * Emm), 8)
					End If
					'Offset!
				Else
					' Reinforced and plain concrete both take Econc × Diaphragm(0).Ixx. Only the
					' reinforced branch sets the Ixx text.
					If MyW.UsePlainConcrete = False Then
						'Reinforced Concrete
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Concrete & Reinforcement." & vbCrLf
						Ecc = Math.Round(MyW.Econc, 3) & UnitSTR1
						Ixx = Math.Round(MyW.Diaphragm(0).Ixx, 3) & UnitSTR2
						Temp1 = MyW.Econc * MyW.Diaphragm(0).Ixx * Emm
					Else
						'Plain Concrete
						Calcstring1 = Calcstring1 & "* with Plain Concrete." & vbCrLf
						Ecc = Math.Round(MyW.Econc, 3) & UnitSTR1
						Temp1 = MyW.Econc * MyW.Diaphragm(0).Ixx * Emm
					End If

					' The concrete offset term uses the area of Diaphragm(0) and Econc. The total
					' Ixx is recovered by dividing by Econc × Emm.
					If MyW.UsePileOffset = True And MyW.PileOffsetRigidBehavior = True Then
						Temp2 = MyW.PileOffsetStiffnessFactor / 100 * MyW.Diaphragm(0).A * MyW.Econc * Emm * Math.Pow((MyW.PileOffset * Lmm / 2), 2)
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increased due to one pile offset according + (% effectiveness) * [Area * (Offset/2)^2] x Econc = " & Math.Round(Temp2, 4) & vbNewLine
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increase= " & MyW.PileOffsetStiffnessFactor & "% * " & Math.Round(MyW.Diaphragm(0).A, 5) & " " & MyI.UnitA & " *(0.5 " & Math.Round(MyW.PileOffset, 5) & " " & MyI.UnitL & " * " & Lmm & ")^2 *" & MyW.Esteel & " * " & Emm & "=" & Math.Round(Temp2, 4) & vbNewLine
						Temp1 = Temp1 + Temp2
						Ixx = Math.Round(Temp1 / (MyW.Econc * Emm), 8)
					End If
				End If

			' Sheet.Ixx is a per-length value, so it is multiplied by S here and divided by S
			' again at the end. For example, 0.0005 per length with S = 2 gives a factor of 0.001,
			' which returns to 0.0005 after the final division.
			Case WallTypeEnum.SheetPileWall
				'Reference Handbook of Steel sheet Piling (SSPC) Design Manual page 543
				'Concrete Effect is not taken into account because corrosion is assumed
				'Corrosion is assumed NOT constant and isundersood
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent Steel Sheet Pile Ixx. x Wall Spacing " & vbCrLf
				Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
				Ixx = Math.Round(MyW.Sheet.Ixx, 5) & " " & MyI.UnitI & "/" & MyI.UnitL & " x " & MyW.S & " " & MyI.UnitL & " = " & Math.Round(MyW.Sheet.Ixx * MyW.S, 3) & UnitSTR2
				Temp1 = MyW.Sheet.Ixx * MyW.Esteel * MyW.S * Emm
			Case WallTypeEnum.SecantPileWall
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent Secant Pile Ixx, "

				If MyW.UseReinforcement = False Then
					'using non reinforced concrete Ixx
					If MyW.Beam.Type <> BeamTypeEnum.CircularPipe Then
						'With assumed Concrete participation
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Steel Beam. Calculate Effective Ixx." & vbCrLf
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Concrete assumed effective at: " & Math.Round(MyW.ConcreteEffectI, 3) & "%" & vbCrLf
						'CONCRETE EFFECT
						kingPileDiam = 0
						' The beam depth is converted with ConvDX and compared with the pile
						' diameter W. The concrete counts only while the steel fits inside the
						' circle.
						ct = MyW.Beam.D * MyI.ConvDX
						If ct < MyW.W Then
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Considers effective Depth of steel beam= " & Math.Round(MyW.Beam.D, 3) & " " & MyI.UnitD & vbCrLf
							'Calculate effective width b
							Rd2 = Math.Acos(ct / MyW.W)
							kingPileDiam = Math.Sin(Rd2) * MyW.W * MyI.ConvLD
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Flange intesects pile diam. at angle of " & Math.Round(Rd2 * 180 / Math.PI, 3) & " deg" & vbCrLf
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Effective width for concrete  " & Math.Round(kingPileDiam, 3) & " " & MyI.UnitD & vbCrLf
						Else
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Concrete Ignored in stiffness calculations, steel flange lies outside concrete." & vbCrLf
							kingPileDiam = 0
						End If

						Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
						' Multiplier doubles only bf and Ixx in the call below. A and tw are
						' passed for a single beam.
						Dim Multiplier As Double = 1
						If MyW.Beam.Type = BeamTypeEnum.L_Channel And MyW.UseDoubleChannel = True Then
							Ixx = Math.Round(MyW.Beam.Ixx * 2, 3) & UnitSTR2
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall uses two channels wall Ixx = 2 x Beam Ixx " & Ixx & vbCrLf
							Multiplier = 2
						End If
						If MyW.Beam.Type = BeamTypeEnum.H And MyW.UseDoubleChannel = True Then
							Ixx = Math.Round(MyW.Beam.Ixx * 2, 3) & UnitSTR2
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall uses two beams wall Ixx = 2 x Beam Ixx " & Ixx & vbCrLf
							Multiplier = 2
						End If
						'update 20160910-the function has been checked for correctness
						ConcreteEffectIeq = Ieff_SecantWall(kingPileDiam, MyW.Beam.D, MyW.Beam.tf, MyW.Beam.bf * Multiplier, MyW.Beam.Ixx * Multiplier, MyW.Beam.A, MyW.Beam.tw, MyW.Beam.E, MyW.Econc, MyW.Fc, 0, MyU, MyW.ConcreteEffectI, MyW.UseCover, MyW.W * MyI.ConvLD)
						Ixx = Math.Round(ConcreteEffectIeq, 3) & UnitSTR2
						'FINAL
						Temp1 = MyW.Esteel * ConcreteEffectIeq * Emm
					Else
						' For a pipe, any concrete is ignored and only the pipe's own Ixx × Esteel
						' is used.
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Steel Pipe, use only pipe Ixx." & vbCrLf
						Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
						Ixx = Math.Round(MyW.Beam.Ixx, 3) & UnitSTR2
						Temp1 = MyW.Beam.Ixx * MyW.Esteel * Emm
					End If
				End If

				If MyW.UseReinforcement = True Then
					If MyW.UsePlainConcrete = False Then
						'Reinforced Concrete
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Concrete & Reinforcement." & vbCrLf
						Ecc = Math.Round(MyW.Econc, 3) & UnitSTR1
						Ixx = Math.Round(MyW.Diaphragm(0).Ixx, 3) & UnitSTR2
						Temp1 = MyW.Econc * MyW.Diaphragm(0).Ixx * Emm
					Else
						'Plain Concrete
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Plain Concrete." & vbCrLf
						Ecc = Math.Round(MyW.Econc, 3) & UnitSTR1
						Ixx = Math.Round(MyW.Diaphragm(0).Ixx, 3) & UnitSTR2
						Temp1 = MyW.Econc * MyW.Diaphragm(0).Ixx * Emm
					End If
				End If

				'adds the design stiffness of a reinforced pile (unlike uns secondary piles must be part of EI)
				If MyW.HasReinforcedSecondaryPile = True Then
					' The secondary-pile stiffness is added after either block, so it applies to
					' both reinforced and unreinforced secant walls.
					If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "*Consider stiffness of reinforced secondary piles at 70% of circular stiffness" & vbCrLf
					Dim index As Integer = MyW.ConcMatIndex 'the concrete material of the secondary pile is the same as of the secant wall
					' UnreinforcedConcMatIndex takes precedence when it is 0 or more. Otherwise
					' ConcMatIndex selects the concrete.
					If MyW.UnreinforcedConcMatIndex >= 0 Then index = MyW.UnreinforcedConcMatIndex
					Dim EE As Double = P3.Concrete(index).E
					' The pile is treated as a solid circle of diameter SecondaryPile.H, taken at
					' 70%. For example, H = 0.6 gives 0.6^4 × π / 64 ≈ 0.00636, and 70% of that is
					' ≈ 0.00445 × E × Emm.
					Dim PileStiff As Double = 0.7 * EE * Math.PI * (Math.Pow(MyW.SecondaryPile.H, 4) / 64) * Emm	'Stiffness of a circular wall at 70%
					If MyW.Secant_MultipleEmptyPiles = True Then
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "*With " & MyW.Secant_NemptyPiles & " secondary piles." & vbCrLf
						' With multiple empty piles, the per-pile stiffness is scaled by their
						' count before it is added to Temp1.
						PileStiff *= MyW.Secant_NemptyPiles	'the wall stiffness of a reinforced pile is always 70% of the gross circular stiffness
					End If
					Temp1 = Temp1 + PileStiff	'add to the existing temp1
				End If

			' The tangent case follows the secant layout, but it caps the concrete width at bf and
			' adds pile-offset terms in both the steel and concrete paths.
			Case WallTypeEnum.TangentPileWall
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent Secant Pile Ixx, "
				kingPileDiam = MyW.S
				ct = MyW.Beam.bf + (2 * MyW.Beam.D)
				kingPileDiam = Math.Min(kingPileDiam, ct)
				If MyW.UseReinforcement = False Then
					'using non reinforced concrete Ixx
					If MyW.Beam.Type <> BeamTypeEnum.CircularPipe Then
						'With assumed Concrete participation
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Steel Beam. Calculate Effective Ixx." & vbCrLf
						Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Steel Beam. Calculate Effective Ixx." & vbCrLf
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Concrete assumed effective at: " & Math.Round(MyW.ConcreteEffectI, 3) & "%" & vbCrLf
						'CONCRETE EFFECT
						kingPileDiam = 0

						' This uses the same chord calculation as the secant case.
						ct = MyW.Beam.D * MyI.ConvDX
						If ct < MyW.W Then
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Considers effective Depth of steel beam= " & Math.Round(MyW.Beam.D, 3) & " " & MyI.UnitD & vbCrLf
							'Calculate effective width b
							Rd2 = Math.Acos(ct / MyW.W)
							kingPileDiam = Math.Sin(Rd2) * MyW.W * MyI.ConvLD
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Flange intesects pile diam. at angle of " & Math.Round(Rd2 * 180 / Math.PI, 3) & " deg" & vbCrLf
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Effective width for concrete = min(" & Math.Round(kingPileDiam, 3) & ",bf= " & Math.Round(MyW.Beam.bf, 3) & ") " & MyI.UnitD & vbCrLf
							' The chord is then capped at the flange width. For example, a chord
							' of 0.8 with bf 0.3 passes 0.3.
							kingPileDiam = Math.Min(MyW.Beam.bf, kingPileDiam)
						Else
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Concrete Ignored in stiffness calculations, steel flange lies outside concrete." & vbCrLf
							kingPileDiam = 0
						End If

						Dim Multiplier As Double = 1
						' Only the double-channel case doubles the values here. A double H beam in
						' a tangent wall keeps Multiplier at 1.
						If MyW.Beam.Type = BeamTypeEnum.L_Channel And MyW.UseDoubleChannel = True Then
							Ixx = Math.Round(MyW.Beam.Ixx * 2, 3) & UnitSTR2
							If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall uses two channels wall Ixx = 2 x Beam Ixx " & Ixx & vbCrLf
							Multiplier = 2
						End If
						ConcreteEffectIeq = Ieff_SecantWall(kingPileDiam, MyW.Beam.D, MyW.Beam.tf, MyW.Beam.bf * Multiplier, MyW.Beam.Ixx * Multiplier, MyW.Beam.A, MyW.Beam.tw, MyW.Beam.E, MyW.Econc, MyW.Fc, 0, MyU, MyW.ConcreteEffectI, MyW.UseCover, MyW.W * MyI.ConvLD)
						Ixx = Math.Round(ConcreteEffectIeq, 3) & UnitSTR2
						Temp1 = MyW.Esteel * ConcreteEffectIeq * Emm
					Else
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Steel Pipe, use pipe Ixx and concrete effective at: " & Math.Round(MyW.ConcreteEffectI, 3) & "%" & vbCrLf
						'If the selected beam is steel pipe then ignore concrete contribution in stiffness
						Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
						Ixx = Math.Round(MyW.Beam.Ixx, 3) & UnitSTR2
						Temp1 = MyW.Beam.Ixx * MyW.Esteel * Emm
					End If
					' The offset term here runs for both the beam and pipe paths and always uses
					' Beam.A and Esteel.
					If MyW.UsePileOffset = True And MyW.PileOffsetRigidBehavior = True Then
						Temp2 = MyW.PileOffsetStiffnessFactor / 100 * MyW.Beam.A * MyW.Esteel * Emm * Math.Pow((MyW.PileOffset * Lmm / 2), 2)
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increased due to one pile offset according + (% effectiveness) * [Area * (Offset/2)^2] x Esteel = " & Math.Round(Temp2, 4) & vbNewLine
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increase= " & MyW.PileOffsetStiffnessFactor & "% * " & Math.Round(MyW.Beam.A, 5) & " " & MyI.UnitA & " *(0.5 " & Math.Round(MyW.PileOffset, 5) & " " & MyI.UnitL & " * " & Lmm & ")^2 *" & MyW.Esteel & " * " & Emm & "=" & Math.Round(Temp2, 4) & vbNewLine
						Temp1 = Temp1 + Temp2
						Ixx = Math.Round(Temp1 / (MyW.Esteel * Emm), 8)
					End If
				End If

				If MyW.UseReinforcement = True Then
					If MyW.UsePlainConcrete = False Then
						'Reinforced Concrete
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Concrete & Reinforcement." & vbCrLf
						Ecc = Math.Round(MyW.Econc, 3) & UnitSTR1
						Ixx = Math.Round(MyW.Diaphragm(0).Ixx, 3) & UnitSTR2
						Temp1 = MyW.Econc * MyW.Diaphragm(0).Ixx * Emm
					Else
						'Plain Concrete
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* with Plain Concrete." & vbCrLf
						Ecc = Math.Round(MyW.Econc, 3) & UnitSTR1
						Ixx = Math.Round(MyW.Diaphragm(0).Ixx, 3) & UnitSTR2
						Temp1 = MyW.Econc * MyW.Diaphragm(0).Ixx * Emm
					End If
					If MyW.UsePileOffset = True And MyW.PileOffsetRigidBehavior = True Then
						Temp2 = MyW.PileOffsetStiffnessFactor / 100 * MyW.Diaphragm(0).A * MyW.Econc * Emm * Math.Pow((MyW.PileOffset * Lmm / 2), 2)
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increased due to one pile offset according + (% effectiveness) * [Area * (Offset/2)^2] x Econc = " & Math.Round(Temp2, 4) & vbNewLine
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Wall stiffness increase= " & MyW.PileOffsetStiffnessFactor & "% * " & Math.Round(MyW.Diaphragm(0).A, 5) & " " & MyI.UnitA & " *(0.5 " & Math.Round(MyW.PileOffset, 5) & " " & MyI.UnitL & " * " & Lmm & ")^2 *" & MyW.Econc & " * " & Emm & "=" & Math.Round(Temp2, 4) & vbNewLine
						Temp1 = Temp1 + Temp2
						Ixx = Math.Round(Temp1 / (MyW.Econc * Emm), 8)
					End If
				End If

			' A diaphragm wall uses Diaphragm(0).Ixx with Econc directly, with no offset or
			' concrete-effect factor.
			Case WallTypeEnum.DiaphragmWall
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent Diaphragm Wall Ixx, " & vbCrLf

				Ecc = Math.Round(MyW.Econc, 3) & UnitSTR1
				Ixx = Math.Round(MyW.Diaphragm(0).Ixx, 3) & UnitSTR2
				Temp1 = MyW.Diaphragm(0).Ixx * MyW.Econc * Emm
			' The SPTC wall adds the beam's EI to a share of a virtual concrete slab W × S, both
			' converted by ConvLD.
			Case WallTypeEnum.SPTC_Wall
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent SPTC Wall Ixx, " & vbCrLf
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = Calcstring1 & "* Concrete assumed effective at: " & Math.Round(MyW.ConcreteEffectI, 3) & "%" & vbCrLf

				Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
				Ixx = Math.Round(MyW.Beam.Ixx, 3) & UnitSTR2
				If MyW.UseDoubleChannel = True Then Ixx = Math.Round(MyW.Beam.Ixx * 2, 3) & UnitSTR2
				'Update Dimensions---create a virtual concret slab for the stiffness effect
				MyW.Diaphragm(0).H = MyW.W * MyI.ConvLD
				MyW.Diaphragm(0).Bf = MyW.S * MyI.ConvLD
				'UPDATE Area
				MyW.Diaphragm(0).A = MyW.Diaphragm(0).H * MyW.Diaphragm(0).Bf

				'Eq. Ieff. for Composite section computation of ncomposite section
				Temp1 = Emm * (MyW.Beam.Ixx * MyW.Esteel + MyW.ConcreteEffectI / 100 * (MyW.Diaphragm(0).Bf * Math.Pow(MyW.Diaphragm(0).H, 3) / 12) * MyW.Econc)
				' A double channel adds a second beam EI but not a second slab.
				If MyW.UseDoubleChannel = True Then Temp1 = Temp1 + Emm * MyW.Beam.Ixx * MyW.Esteel
			Case WallTypeEnum.CombinedStell_Wall
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent for Combined Steel Sheet Pile Ixx. x Wall Spacing " & vbCrLf
				Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
				' CombinedUseKingPiles picks between the combined sheet's per-length Ixx × S and
				' the king-pile beam alone. In this case the trace lines assign rather than
				' append, so only the last one written remains.
				If CombinedUseKingPiles = False Then
					If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Combined Steel Sheet Pile Ixx. x Wall Spacing " & vbCrLf
					Ixx = Math.Round(MyW.CombinedSheet.Ixx, 5) & " " & MyI.UnitI & "/" & MyI.UnitL & " x " & MyW.S & " " & MyI.UnitL & " = " & Math.Round(MyW.CombinedSheet.Ixx * MyW.S, 3) & UnitSTR2
					Temp1 = MyW.CombinedSheet.Ixx * MyW.Esteel * MyW.S * Emm	'does not take concrete into account
					If MyW.WallTypeClassIndex = WallTypeClassEnum.CombinedSheet_Pipe Then
						'update 2020.01.08 added pipe diaphragm stiffness
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Pipe is filled with concrete, add percentage " & MyW.ConcreteEffectI & " of gross EI as defined by user" & vbCrLf
						' The concrete core is taken as a solid circle of diameter Diaphragm(0).H,
						' scaled by ConcreteEffectI% and Econc.
						Temp1 = Temp1 + Math.Pow(MyW.Diaphragm(0).H, 4) * Math.PI / 64 * MyW.Econc * MyW.ConcreteEffectI / 100 * Emm
					End If
				Else
					'in this case of reduced EI, only kng piles are used in the calculations
					'updated on 20190210
					If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Combined sheet pile, section with only king piles Ixx x Wall Spacing " & vbCrLf
					Dim multKingPile As Double = 1
					If MyW.Beam.Type = BeamTypeEnum.H And MyW.UseDoubleChannel = True Then
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Double H king pilse Ixx multiplied by 2." & vbCrLf
						multKingPile = 2
					End If
					Ixx = multKingPile & " x " & Math.Round(MyW.Beam.Ixx, 5) & " " & MyI.UnitI & " = " & Math.Round(MyW.Beam.Ixx * multKingPile, 3) & UnitSTR2
					' The king-pile EI is not multiplied by S, so the final division by S spreads
					' one pile's stiffness over the spacing. For example, S = 2 halves it.
					Temp1 = MyW.Beam.Ixx * multKingPile * MyW.Esteel * Emm	'does not take concrete into account
					If MyW.WallTypeClassIndex = WallTypeClassEnum.CombinedSheet_Pipe Then
						'update 2020.01.08 added pipe diaphragm stiffness
						If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Pipe is filled with concrete, add percentage " & MyW.ConcreteEffectI & " of gross EI as defined by user" & vbCrLf
						Temp1 = Temp1 + Math.Pow(MyW.Diaphragm(0).H, 4) * Math.PI / 64 * MyW.Econc * MyW.ConcreteEffectI / 100 * Emm
					End If
				End If
			Case WallTypeEnum.SteelBoxSheetPileWall
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent Steel Box sheet Pile Ixx. x Wall Spacing " & vbCrLf
				Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
				' The box sheet's equivalent section is per length, so it is multiplied by S like
				' the other sheet cases.
				Ixx = Math.Round(MyW.MyBoxSheet.SheetEquivalent.Ixx, 5) & " " & MyI.UnitI & "/" & MyI.UnitL & " x " & MyW.S & " " & MyI.UnitL & " = " & Math.Round(MyW.MyBoxSheet.SheetEquivalent.Ixx * MyW.S, 3) & UnitSTR2
				Temp1 = MyW.MyBoxSheet.SheetEquivalent.Ixx * MyW.Esteel * MyW.S * Emm

			Case WallTypeEnum.SteelCellularSheetPileWall

				' Class index 48 selects steel. Any other class in this wall type is treated as
				' timber.
				If MyW.WallTypeClassIndex = 48 Then
					'Steel Cellular Sheet Pile Wall
					Ecc = Math.Round(P3.Steel(MyW.SteelMatIndex).E, 3) & UnitSTR1
					' The section is a rectangle S wide and W thick: S × W³ / 12 after conversion
					' by ConvLD. For example, S = 1 and W = 0.5 give 0.125 / 12 ≈ 0.0104.
					Ixx = Math.Round(MyW.S * P3.GeneralInfo.ConvLD * Math.Pow(MyW.W * P3.GeneralInfo.ConvLD, 3) / 12, P3.GeneralInfo.RoundIX) & UnitSTR2
					Temp1 = MyW.S * P3.GeneralInfo.ConvLD * Math.Pow(MyW.W * P3.GeneralInfo.ConvLD, 3) / 12 * P3.Steel(MyW.SteelMatIndex).E * Emm
				Else
					'For timber Cellular Pile Wall
					Ecc = Math.Round(P3.Timber(MyW.TimberMatIndex).E, 3) & UnitSTR1
					Ixx = Math.Round(MyW.S * P3.GeneralInfo.ConvLD * Math.Pow(MyW.W * P3.GeneralInfo.ConvLD, 3) / 12, P3.GeneralInfo.RoundIX) & UnitSTR2
					Temp1 = MyW.S * P3.GeneralInfo.ConvLD * Math.Pow(MyW.W * P3.GeneralInfo.ConvLD, 3) / 12 * P3.Timber(MyW.TimberMatIndex).E * Emm
				End If

			Case WallTypeEnum.VinylSheetPileWall
				'Reference Handbook of Steel sheet Piling (SSPC) Design Manual page 543
				'Concrete Effect is not taken into account because corrosion is assumed
				'Corrosion is assumed NOT constant and isundersood
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent vinyl Sheet Pile Ixx. x Wall Spacing " & vbCrLf
				Ecc = Math.Round(MyW.Esteel, 3) & UnitSTR1
				Ixx = Math.Round(MyW.Sheet.Ixx, 5) & " " & MyI.UnitI & "/" & MyI.UnitL & " x " & MyW.S & " " & MyI.UnitL & " = " & Math.Round(MyW.Sheet.Ixx * MyW.S, 3) & UnitSTR2
				' The numeric EI here uses MyVinylSheet.E, not Esteel.
				Temp1 = MyW.Sheet.Ixx * MyW.MyVinylSheet.E * MyW.S * Emm

			Case WallTypeEnum.CorrugatedSheetPileWall
				'Reference Handbook of Steel sheet Piling (SSPC) Design Manual page 543
				'Concrete Effect is not taken into account because corrosion is assumed
				'Corrosion is assumed NOT constant and isundersood
				If OptionIgnoreParatieCommentsB = False Then Calcstring1 = "*Calculate equivalent Steel Sheet Pile Ixx. x Wall Spacing " & vbCrLf
				Ecc = Math.Round(MyW.CorrugatedSheet.E, 3) & UnitSTR1
				Ixx = Math.Round(MyW.CorrugatedSheet.Ixx, 5) & " " & MyI.UnitI & "/" & MyI.UnitL & " x " & MyW.S & " " & MyI.UnitL & " = " & Math.Round(MyW.CorrugatedSheet.Ixx * MyW.S, 3) & UnitSTR2
				' The corrugated sheet supplies both its own E and its per-length Ixx.
				Temp1 = MyW.CorrugatedSheet.Ixx * MyW.CorrugatedSheet.E * MyW.S * Emm
		End Select
		' Dividing by Ewall × ConvEL turns EI into an inertia that, multiplied back by the
		' reference modulus, reproduces the wall's EI. A zero Ewall gives Infinity or NaN, because
		' this is Double division.
		Temp1 = Temp1 / (Ewall * MyI.ConvEL)

		'norm by F.H.spacing
		Temp1 = Temp1 / MyW.S

		' The trace is finished only when comments are enabled: tempSpace1 is prefixed to the text
		' built above, then summary lines show each factor of the final formula and the rounded
		' result.
		If OptionIgnoreParatieCommentsB = False Then
			Calcstring1 = tempSpace1 & Calcstring1
			Calcstring1 = Calcstring1 & tempSpace1 & "* Ewall= " & Ecc & ", Stiffness Ixx= " & Ixx & vbNewLine
			Calcstring1 = Calcstring1 & tempSpace1 & "* Iequivalent= Ewall x Ixx x ConvEI / (Estandard x ConvEL x Wall Spacing) => " & vbCrLf
			Calcstring1 = Calcstring1 & tempSpace1 & "* Iequivalent= " & Ecc & " x " & Ixx & " x " & Emm & "/ (" & Math.Round(Ewall, 3) & " x " & MyI.ConvEL & " x " & MyW.S & ")= " & Math.Round(Temp1, 5)
			Calcstring1 = Calcstring1 & tempSpace1 & " (" & MyI.UnitL & "^4/" & MyI.UnitL & ")" & vbCrLf
		End If

		PAR_GEN_WALL_I = Temp1

	End Function
#End Region

End Module
