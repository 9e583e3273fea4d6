' Sets up water pressures, vertical stresses and springs for each construction stage of one wall,
' and handles stepped walls, where one wall stands higher than its neighbour. For stepped walls,
' an impact factor is found from the two walls' spacing, retained heights and embedments. The soil
' resistance in front of the upper wall is then spread as a triangular pressure onto the lower
' wall, scaled by that factor. SteppedWalls_ImpactFactor runs first and sets the factor and which
' side is loaded. Either SetImpactStresses_MyWToW2 overload then uses the factor: one adds it to
' W2's spring reactions for stage MyN, the other returns the load shape through its ByRef
' arguments.
Option Strict Off
Partial Module MOD_DeepCalculator
	Partial Public Class DeepCalculatorSimple
		
		'MHATCH + WATER-PRESSURE DISTRIBUTION FOR EACH STAGE
		
		Public Shared Sub CalculateLEM_WaterPressuresAndVerticalStressesAllStages(ByRef MyW As MOD_WallResults.WallResults, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef Windex As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

			' ********************************************************
			' SPRING STIFFNESSES SPEEDUP
			'*  These modifications speed up the code 10 fold
			'   1. SV_SetUpLookup tables (S.s IS IGNORED HERE, must be set before)
			'   2. s(,) values get pre-calculated before calling p-y; returns value already counted for cohesion if any
			'   3. SetUp_SuSVE ONLY once at element j=0, not j=1
			'   4. Add_to_p doesn't loop through all applicable soils, only nested ones
			'   5. Add_to_p doesn't add components s(,) etc.
			'*  Optional = the user has an option to exclude them
			SetUp_SoilSpringStandardProperties(MyB, MyW, MyST, MyGWT, MySoils, DS, True, Windex, UseCustomLineMode, Winst, MyScratch, P3)
			' ********************************************************



			For i = 0 To DS.GetNumberOfStages
				' The loop bound is inclusive, so MyST must hold GetNumberOfStages + 1 stages, run
				' in order from 0. The spring property setup above runs once before the loop,
				' since the per-stage routines depend on its lookup tables. The clay strengths
				' below run once, after every stage has been calculated.
				CalculateLEM_WaterPressuresAndVerticalStresses(i, MyW, DS, MyST(i), MyGWT, MyB, MySoils, tempUserCode, UseCustomLineMode, Windex, MyI, Winst, MyScratch, P3)
			Next i

			' CLAY STRENGTHS
			SetUp_SuSVE_ClayStrengthsAllStages(0, MyW, MySoils, MyST, tempUserCode, DS.UpdateSuAtEveryStage, DS.ProjectInfo)
		End Sub


		''' <summary>
		''' Runs one stage in a fixed order: reset the transient water surface, then water
		''' pressures, wave pressures, effective vertical stresses, optional flood loads, and
		''' finally the elastic springs for this stage.
		''' </summary>
		Public Shared Sub CalculateLEM_WaterPressuresAndVerticalStresses(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWater, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef Windex As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

			' Initialize
			MyST.Water.TransientSurfaceIsCalculated = False
			' Clears any transient surface left from an earlier call; the False flag tells later
			' water code that the surface still has to be calculated.
			MyST.Water.TransientSurface = New ModBorings.SurfaceLine

			' Always calculate active

			'************************************************
			' WATER PRESSURES ***************************
			'************************************************
			If Not DS.UseRightWall Then
				' The single-wall water calculation runs here only when the design section does
				' not use a right wall.
				Calculate_WaterPressures(MyN, MyW, MyST, MyST.Water, MyB, MyI, MySoils, tempUserCode, DS, UseCustomLineMode, MyWinst, True, MyScratch, P3)
			End If

			'*** WATER PRESSURES TO DEAL WITH "SEMI-EQUALIZED" BASIN WALLS
			If DS.GetNumberOfWalls > 0 Then
				' Default treatment
				Dim CalculateSideBbyAssuming50pc As Boolean = False
				' The two-wall 50% treatment applies only to the first wall (Windex 0), and only
				' in the two per-wall water modes.
				If Windex = 0 AndAlso (MyST.Water.Mode = WaterMode.PerWallInterpolate Or MyST.Water.Mode = WaterMode.PerWallAdjust2) Then
					CalculateSideBbyAssuming50pc = True
				End If


				' QUASI-3D CONTRIBUTION FROM ACTIVE FACE TO PASSIVE FACE
				If CalculateSideBbyAssuming50pc Then
					' Reads the stages and water of walls 0 and 1, so DS.Staging must have at
					' least two entries on this path. The result is written into the results of
					' wall Windex.
					Calculate_WaterPressures_2WALLS(MyN, DS.Staging(Windex).Wres, DS.Staging(0).S(MyN), DS.Staging(1).S(MyN), DS.Water(0, MyN), DS.Water(1, MyN), MyB, Windex, DS.ProjectInfo, MySoils, tempUserCode, DS, UseCustomLineMode, True, MyScratch, P3)
					' Copies the flow-net flag from wall 0's stage, so this wall's stage reports
					' the same flow-net state as the wall the pressures came from.
					DS.Staging(Windex).S(MyN).FlowNetIsCalculated = DS.Staging(0).S(MyN).FlowNetIsCalculated

				ElseIf MyST.Water.Mode <> WaterMode.PerWallInterpolate And MyST.Water.Mode <> WaterMode.PerWallAdjust2 Then
					' For other water modes the standard single-wall calculation runs here. If
					' UseRightWall is False it has already run once above. When Windex > 0 and the
					' mode is per-wall, neither branch runs in this block.
					Calculate_WaterPressures(MyN, MyW, MyST, MyST.Water, MyB, MyI, MySoils, tempUserCode, DS, UseCustomLineMode, MyWinst, True, MyScratch, P3)
				End If
			End If


			'************************************************
			' WAVE PRESSURES (NONEQUALIZED ONLY) *************
			'************************************************
			Dim UseLeftSoil As Boolean = False
			' Wave pressures are always requested, with the left-soil flag False and fixed
			' trailing arguments.
			MyST.WaveSettings.CalculateWavePressures(MyN, DS, Windex, MyST.MyXML, MyW, P3, UseLeftSoil, tempUserCode, False, 1)

			'***********************************************
			' STANDARD EFFECTIVE VERTICAL STRESSES ON SOIL
			'***********************************************
			Calculate_VerticalStresses_Soil(MyN, MyWinst, MyB, MyST, MyGWT, MyI.UnitSystem, MySoils, DS.ProjectInfo, DS, Windex, UseCustomLineMode, tempUserCode, True, MyST.MyXML, MyW, P3)

			' Flood pressures are added only when the stage's flood calculation mode is positive;
			' zero or negative skips them.
			If MyST.FloodSettings.CalculationMode > 0 Then
				'****************************************
				' FLOOD EFFECTS (OPTIONAL)
				' If on the passive side, sets water pressures just like ground water +they cancel
				'****************************************
				MOD_FloodLoads.FloodLoadCalculatorASCE7.CalculateFloodPressuresOnWallSide(DS, MyN, Windex, MyW, tempUserCode.S(0), P3.WallSections, False, 1, False, True, MyST.MyXML)
			End If


			' ***************************************************
			' 7 SIMPLIFIED WALL SPRING STIFFNESSES (ELASTIC)
			' Each time method is called, set up elastic spring stiffnesses in terms of KN/M and KNm
			' ***************************************************
			Activate_Springs(MyN, MyW, MyST, DS, Windex, MyWinst)
			' Springs are activated for stage MyN first, then passed to SV_Springs for the same
			' stage.
			SV_Springs(MyN, MyW)

		End Sub


		''' <summary>
		''' Returns the stepped-wall impact factor, and sets LoadRightB to tell which wall is lower.
		''' It returns 0 in four cases: either stage has no active wall, the surface geometry
		''' matches no stepped case, the wall spacing reaches the overlap distance, or any exception
		''' occurs. Text is appended to tempECHO along the way.
		''' </summary>
		Public Shared Function SteppedWalls_ImpactFactor(ByRef MyN As Integer, ByRef W1 As MOD_WallResults.WallInstance, ByRef W2 As MOD_WallResults.WallInstance, ByRef STL As MOD_StageClass.Stage, ByRef STR As MOD_StageClass.Stage, ByRef LoadRightB As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

			' Nothing converts to 0 for a Double, so every early exit below returns 0.
			SteppedWalls_ImpactFactor = Nothing

			If STR.AnyWallIsActive AndAlso STL.AnyWallIsActive Then
				Try
					Dim dXleft, dXright, a1, b1, a2, b2, distX, Xc, Ilocal, excY, excX As Double
					Dim iL, iR As Integer
					Dim NdR As Integer

					' ******************************************************************************************
					' * FIND EMBEDMENT/RETAINED HEIGHT OF LEFT/RIGHT WALLS GIVEN EXCAVATION CONDITION  *********
					iL = STL.SurfaceL.GetUpperBound(0)
					iR = STL.SurfaceR.GetUpperBound(0)
					NdR = STR.SurfaceL.GetUpperBound(0)

					' dH = retained height used to compute impact
					dXright = Math.Max(STL.SurfaceR(0).Y, STL.SurfaceL(STL.SurfaceL.GetUpperBound(0)).Y)
					' For the left stage, a1 is the height from the lower of its two surface
					' points up to the higher one, and b1 runs from that lower point down to the
					' wall bottom. Example: surfaces at 10 and 6 with the bottom at 0 give a1 = 4
					' and b1 = 6.
					excY = Math.Min(STL.SurfaceR(0).Y, STL.SurfaceL(STL.SurfaceL.GetUpperBound(0)).Y)
					a1 = dXright - excY
					b1 = excY - STL.WallBottomActive
					' dD = embedment used to compute impact

					dXleft = Math.Max(STR.SurfaceR(0).Y, STR.SurfaceL(STR.SurfaceL.GetUpperBound(0)).Y)
					' The same split for the right stage gives a2 (retained height) and b2
					' (embedment).
					excX = Math.Min(STR.SurfaceR(0).Y, STR.SurfaceL(STR.SurfaceL.GetUpperBound(0)).Y)
					a2 = dXleft - excX
					b2 = excX - STR.WallBottomActive

					' DEF: upper wall is on the left, lower wall is on the right
					' ***************************************************************


					' ******************************************************************************************
					If STL.SurfaceL(iL).Y <= STL.SurfaceR(0).Y And STL.SurfaceR(iR).Y < STR.SurfaceR(0).Y Then
						' The left wall is lower when the end of STL's left surface is at or below
						' the start of its right surface, and its right surface ends below STR's
						' right start. The swaps then make a2/b2 describe the lower wall and a1/b1
						' the upper one, as the output labels expect.
						tempECHO = tempECHO & MySpaceS & "* Stepped wall condition encountered, left wall is below right wall for stage " & MyN & vbNewLine
						If OptRecordXML Then MyXML.Add_SimpleText("Stepped wall condition encountered, left wall is below right wall.")
						Call SwapValues(a2, a1)
						Call SwapValues(b2, b1)
						LoadRightB = False

					ElseIf STL.SurfaceL(iL).Y < STL.SurfaceR(0).Y And STL.SurfaceR(iR).Y = STR.SurfaceR(0).Y And STL.SurfaceL(iL).Y < STL.SurfaceR(iR).Y Then
						tempECHO = tempECHO & MySpaceS & "* Stepped wall condition encountered, left wall is below right wall for stage " & MyN & vbNewLine
						If OptRecordXML Then MyXML.Add_SimpleText("Stepped wall condition encountered, left wall is below right wall.")
						Call SwapValues(a2, a1)
						Call SwapValues(b2, b1)
						LoadRightB = False

					ElseIf STL.SurfaceL(iL).Y > STL.SurfaceR(0).Y And STL.SurfaceR(iR).Y >= STR.SurfaceR(0).Y Then
						tempECHO = tempECHO & MySpaceS & "* Stepped wall condition encountered, right wall is below left wall for stage " & MyN & vbNewLine
						If OptRecordXML Then MyXML.Add_SimpleText("Stepped wall condition encountered, right wall is below left wall.")
						LoadRightB = True
					ElseIf STL.SurfaceR(iR).Y > STR.SurfaceR(0).Y And STL.SurfaceL(iL).Y = STL.SurfaceR(0).Y And STL.SurfaceR(0).Y > STR.SurfaceR(0).Y Then
						tempECHO = tempECHO & MySpaceS & "* Stepped wall condition encountered, right wall is below left wall for stage " & MyN & vbNewLine
						If OptRecordXML Then MyXML.Add_SimpleText("Stepped wall condition encountered, right wall is below left wall.")
						LoadRightB = True

					Else
						' Any other geometry leaves LoadRightB and tempECHO untouched and returns
						' 0.
						Exit Function
					End If


					' ******************************************************************************************
					' ****************************************************************
					' * CALCULATE IMPACT FACTOR AND OVERLAP DISTANCE ******************
					distX = W2.X - STL.SurfaceR(0).X
					Xc = 0.6 * (b2 + a2) + 1.7 * b1
					Ilocal = Math.Max(1 - (distX / Xc), 0)

					tempECHO = tempECHO & MySpaceS & "*     Distance between two walls           X  = " & Math.Round(distX, 3) & MyI.UnitL & vbNewLine
					tempECHO = tempECHO & MySpaceS & "*     Excavation height lower wall        H2  = " & Math.Round(a2, 3) & MyI.UnitL & vbNewLine
					tempECHO = tempECHO & MySpaceS & "*     Embedment depth of lower wall       D2  = " & Math.Round(b2, 3) & MyI.UnitL & vbNewLine
					tempECHO = tempECHO & MySpaceS & "*     Embedment depth of upper wall       H1  = " & Math.Round(a1, 3) & MyI.UnitL & vbNewLine
					tempECHO = tempECHO & MySpaceS & "*     Overlap distance Xc= 0.6(H2+D2)+ 1.7 D1 = " & Math.Round(Xc, 3) & MyI.UnitL & vbNewLine
					tempECHO = tempECHO & MySpaceS & "*     Impact factor for stepped wall       I  = 1 - X/Xc = " & Math.Round(Ilocal, 3) & vbNewLine
					' ****************************************************************


					' ****************************************************************
					' * RECORD IN XML
					If OptRecordXML Then
						With MyXML
							.Add_SimpleEqual("x", "d", Math.Round(distX, 3), MyI.UnitL & " (distance between walls)")
							.Add_SimpleEqual("H", "2", Math.Round(a2, 3), MyI.UnitL & " (excavation height for lower wall)")
							.Add_SimpleEqual("D", "2", Math.Round(b2, 3), MyI.UnitL & " (wall embedment depth for lower wall)")
							.Add_SimpleEqual("H", "1", Math.Round(a1, 3), MyI.UnitL & " (excavation height for upper wall)")
							.Add_SimpleEqual("D", "1", Math.Round(b1, 3), MyI.UnitL & " (wall embedment for upper wall)")

							.Add_ThreeParameterMerge("X", "c", "0.6(H", "2", "", "+", "", "D", "2", "", ") + ", "1.7 D", "1", "", "", Math.Round(Xc, 3), MyI.UnitL & " (overlap distance)")
							.Add_OneParameterMergeTwoParameterFraction("I", "f", "1", "", "-", "X", "d", "X", "c", Math.Round(Ilocal, 3), " (impact factor for stepped wall)")
						End With

					End If


					' ****************************************************************
					' * END 1D, 2D 3D CHECK ********************************************
					If STL.UsePassiveInteractionFactor Then
						Ilocal = Ilocal * STL.DeadManInteractionFactor
						tempECHO = tempECHO & MySpaceS & "*     Impact factor x user factor  I * " & Math.Round(STL.DeadManInteractionFactor, 3) & " = " & Math.Round(Ilocal, 3) & vbNewLine
					End If

					If OptRecordXML Then
						With MyXML
							.Add_TwoParameterMultiply("User adjusted I=", "f", "I", "f", Math.Round(STL.DeadManInteractionFactor, 3), " ", Math.Round(Ilocal, 3), " ")
						End With
					End If

					SteppedWalls_ImpactFactor = Ilocal

				Catch ex As Exception
					' The echo text and LoadRightB may already have been changed before the
					' exception.
					SteppedWalls_ImpactFactor = 0
				End Try
			End If
		End Function


		''' <summary>
		''' Integrates the spring reactions in front of the upper wall MyW, from the excavation
		''' index down to ST1's wall bottom, into a force F1. It then adds a triangular pressure to
		''' W2's springs for stage MyN: zero at TopElev1, growing linearly over depth D1. If DR_SIDE
		''' is neither 1 nor −1, F1 stays 0 and nothing changes.
		''' </summary>
		Public Shared Sub SetImpactStresses_MyWToW2(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef W2 As MOD_WallResults.WallResults, ByRef ST1 As MOD_StageClass.Stage, ByRef ST As MOD_StageClass.Stage, ByRef DR_SIDE As Integer, ByRef ImpactF As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)

			'Calculates the moment load due to the deadman and transposes it to W2
			Try
				Dim i As Integer
				Dim PassiveStress, Lembed1, DPassMax, DPass As Double
				' Sum resisiting force
				Dim PassiveForce As Double
				' Elevation on the passive side
				Dim ExcElDeadmanPass As Double
				' Top elev. This is different from ExcEl when it's a stacked dead-man in the basement
				Dim TopElev1 As Double
				Dim DeadmanSTG As Integer
				Dim DIST, ForceperDist As Double

				' i is the element index at the upper wall's bottom, which bounds the integration
				' range.
				i = Find_iAtEL(MyW, ST1.WallBottomActive)

				Dim ResistingForceLoadFactor As Double
				Dim ElevFactor As Double

				Dim k1 As Integer

				If DR_SIDE = 1 Then
					' STAGE OF MY W
					'*******************************************
					' ***** LOADING ON RIGHT SIDE *************
					' Sum resisiting force on left side below the excavation level and above the deadman
					For k1 = MyW.RES.iExc(MyN) To i - 1
						' Trapezoidal rule, assuming elevations fall as the index rises. Example:
						' reactions of 10 and 14 over a 0.5 element give (10 + 14) × 0.5 / 2 = 6.
						' Loading on the right means the resistance is read from the left springs.
						PassiveForce += (MyW.SpLJ(k1).R(MyN) + MyW.SpLI(k1 + 1).R(MyN)) * (MyW.RES.EL(k1) - MyW.RES.EL(k1 + 1)) / 2
					Next
				End If

				If DR_SIDE = -1 Then
					' STAGE OF MY W
					'*******************************************
					' ****** LOADING ON LEFT SIDE *************
					For k1 = MyW.RES.iExc(MyN) To i - 1
						PassiveForce += (MyW.SpRJ(k1).R(MyN) + MyW.SpRI(k1 + 1).R(MyN)) * (MyW.RES.EL(k1) - MyW.RES.EL(k1 + 1)) / 2
					Next
				End If

				'*******************************************
				' " AT ELEVATION El"
				ExcElDeadmanPass = Math.Max(ST.GetSurfaceELleft, ST.GetSurfaceELright)
				' The reference elevation is the higher of ST's two surface elevations, capped at
				' the active wall top.
				ExcElDeadmanPass = Math.Min(ExcElDeadmanPass, ST.WallTopActive)
				' With no resisting force there is nothing to transfer, and nothing is echoed.
				If PassiveForce <> 0 Then
					'**********************************************
					' MAXIMUM PASSIVE PRESSURE SHOULD NOT EXTEND MORE THAN (H1-D1)
					DPassMax = ExcElDeadmanPass - ST1.WallBottomActive
					' The 0.1 floor keeps the divisions below finite and positive when the bottom
					' is at or above the surface.
					DPassMax = Math.Max(DPassMax, 0.1)
					Lembed1 = DPassMax
					' The peak 2·I·F1/D1 makes the triangle's area equal I·F1. Example: F1 = 50,
					' D1 = 5 and I = 0.5 give a peak of 10, and ½ × 10 × 5 = 25.
					PassiveStress = (2 * PassiveForce / Lembed1) * ImpactF
					' ElevFactor is the stress gained per unit depth, so the stress at depth z
					' below TopElev1 is ElevFactor·z.
					ElevFactor = PassiveStress / Lembed1
					' Right-side loading starts at the first right surface point, left-side
					' loading at the last left surface point; both are capped at the wall top.
					TopElev1 = If(DR_SIDE = 1, Math.Min(ST.WallTopActive, ST.SurfaceR(0).Y), Math.Min(ST.WallTopActive, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y))

					tempECHO = tempECHO & vbNewLine & MySpaceS & "* Embedment depth For upper wall      D1= " & Math.Round(DPassMax, 3) & MyI.UnitL & vbNewLine
					tempECHO = tempECHO & MySpaceS & "* Total resisting force On upper wall F1= " & Math.Round(PassiveForce, 3) & MyI.UnitF & "/" & MyI.UnitL & vbNewLine

					tempECHO = tempECHO & MySpaceS & "* Max impact stress at lower wall, qT = 2 x Impact factor x F1/ D1 = 2 x " & Math.Round(ImpactF, 3) & " x " & Math.Round(PassiveForce, 3) & "/" & Math.Round(Lembed1, 3) & " = " & Math.Round(PassiveStress, 3) & MyI.UnitS & vbNewLine
					tempECHO = tempECHO & MySpaceS & "* Applied at elevation: " & Math.Round(Math.Max(TopElev1 - Lembed1, ST.WallBottomActive), 3) & MyI.UnitL & ", zero pressure at top. " & vbNewLine

					If OptRecordXML Then
						With MyXML
							.Add_SimpleText(" ")
							.Add_SimpleEqual("F", "res.u", Math.Round(PassiveForce, 3), MyI.UnitF & " per " & MyI.UnitL & " of wall (resisting soil force on passive side)")
							.Add_FractionTwoByOne("q", "t", "2 I", "f", "", "F", "res.u", "", "D", "1", "", Math.Round(PassiveStress, 3), MyI.UnitS & " (maximum impact stress at lower wall)")
							.Add_TwoParameterSubtract("Maximum impact stress applied at elevation El", "max.Impact", "EL", "surface", "D", "1", Math.Round(Math.Max(TopElev1 - Lembed1, ST.WallBottomActive), 3), MyI.UnitL & " (but above wall bottom El.)")
						End With
					End If

					' Transfer to other DS
					Select Case DR_SIDE

						Case -1
							' Scans W2 from the element at TopElev1 down to the element at ST's
							' wall bottom.
							i = Find_iAtEL(W2, ST.WallBottomActive)
							Dim i0 As Integer = Find_iAtEL(W2, TopElev1)
							For k1 = i0 To i
								If k1 = i Then
									If W2.RES.EL(k1) >= (TopElev1 - (Lembed1)) Then
										DIST = ElevFactor * (TopElev1 - W2.RES.EL(k1))
										W2.SpLI(k1).R(MyN) += DIST

									End If

								Else
									' When the next node is still within the triangle, both nodes
									' of element k1 receive the stress evaluated at EL(k1),
									' provided that elevation lies inside the loaded band.
									If k1 < i And W2.RES.EL(k1 + 1) >= (TopElev1 - (Lembed1)) Then
										DIST = ElevFactor * (TopElev1 - W2.RES.EL(k1))
										If W2.RES.EL(k1) <= TopElev1 And W2.RES.EL(k1) > (TopElev1 - (Lembed1)) Then
											W2.SpLI(k1).R(MyN) += DIST
											W2.SpLJ(k1).R(MyN) += DIST
										End If

									ElseIf W2.RES.EL(k1) = (TopElev1 - Lembed1) Then
										DIST = ElevFactor * (TopElev1 - W2.RES.EL(k1))
										W2.SpLI(k1).R(MyN) += DIST

									ElseIf k1 < i And W2.RES.EL(k1) >= (TopElev1 - (Lembed1)) And W2.RES.EL(k1 + 1) < (TopElev1 - (Lembed1)) Then
										DIST = ElevFactor * (TopElev1 - W2.RES.EL(k1))
										W2.SpLI(k1).R(MyN) += DIST
										Exit For
									End If
									' Stops once a node reaches the base, so nothing below the
									' triangle is loaded.
									If W2.RES.EL(k1) <= (TopElev1 - (Lembed1)) Then Exit For
								End If
							Next


						Case 1
							i = Find_iAtEL(W2, ST.WallBottomActive)
							Dim i0 As Integer = Find_iAtEL(W2, TopElev1)
							' Mirrors the left case on W2's right springs.
							For k1 = i0 To i
								If k1 = i Then
									If W2.RES.EL(k1) >= (TopElev1 - (Lembed1)) Then
										DIST = ElevFactor * (TopElev1 - W2.RES.EL(k1))
										'********************************************
										' LOADING IS ON RIGHT SIDE, SO ONLY SPR(0) CONTAINS R CORRESPONDING TO LOAD
										W2.SpRI(k1).R(MyN) += DIST
									End If

								Else
									If k1 < i And W2.RES.EL(k1 + 1) >= (TopElev1 - (Lembed1)) Then
										If W2.RES.EL(k1) <= TopElev1 And W2.RES.EL(k1) > (TopElev1 - (Lembed1)) Then
											DIST = ElevFactor * (TopElev1 - W2.RES.EL(k1))
											'********************************************
											' LOADING IS ON RIGHT SIDE, SO ONLY SPR(0) CONTAINS R CORRESPONDING TO LOAD
											W2.SpRI(k1).R(MyN) += DIST
											W2.SpRJ(k1).R(MyN) += DIST
										End If
									ElseIf W2.RES.EL(k1) = (TopElev1 - Lembed1) Then
										DIST = ElevFactor * (TopElev1 - W2.RES.EL(k1))
										'********************************************
										' LOADING IS ON RIGHT SIDE, SO ONLY SPR(0) CONTAINS R CORRESPONDING TO LOAD
										W2.SpRI(k1).R(MyN) += DIST

									ElseIf k1 < i And W2.RES.EL(k1) >= (TopElev1 - (Lembed1)) And W2.RES.EL(k1 + 1) < (TopElev1 - (Lembed1)) Then
										DIST = ElevFactor * (TopElev1 - W2.RES.EL(k1))
										'********************************************
										' LOADING IS ON RIGHT SIDE, SO ONLY SPR(0) CONTAINS R CORRESPONDING TO LOAD
										W2.SpRI(k1).R(MyN) += DIST
										Exit For
									End If
									If W2.RES.EL(k1) <= (TopElev1 - (Lembed1)) Then Exit For
								End If
							Next
					End Select

				End If



			Catch ex As Exception
			End Try
		End Sub

		''' <summary>
		''' Overload for the 3D model. It leaves W2 unchanged and returns the triangular load shape
		''' through Ztop, Zbot and Pbot (its signed peak), plus the net base stress qBaseNet at
		''' xBase. The resisting force is summed from the excavation index to the last element, not
		''' to the wall bottom. If an exception occurs, outputs keep whatever values they had
		''' already received.
		''' </summary>
		Public Shared Sub SetImpactStresses_MyWToW2(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef W2 As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef DR_SIDE As Integer, ByRef ImpactF As Double, ByRef Ztop As Double, ByRef Zbot As Double, ByRef Pbot As Double, ByRef qBaseNet As Double, ByRef xBase As Double, ByRef Winst As MOD_WallResults.WallInstance, ByRef STageLoaded As MOD_StageClass.Stage)

			'Calculates load properties of impacted wall to transfer to 3D model
			Try
				Dim PassiveStress, Lembed1, DPassMax, DPass As Double
				Dim PassiveForce As Double ' Sum resisting force
				Dim ExcElDeadmanPass As Double
				Dim TopElev1 As Double
				Dim DeadmanSTG As Integer
				Dim DIST, ForceperDist As Double

				Dim ResistingForceLoadFactor As Double

				Dim k As Integer

				If DR_SIDE = 1 Then
					' ***** LOADING ON RIGHT SIDE *************
					' Sum resisting force on left side below the excavation level and above the deadman
					For k = MyW.RES.iExc(MyN) To MyW.SpLI.GetUpperBound(0) - 1
						PassiveForce += (MyW.SpLJ(k).R(MyN) + MyW.SpLI(k + 1).R(MyN)) * (MyW.RES.EL(k) - MyW.RES.EL(k + 1)) / 2
					Next
					Try
						' The vertical stress at the excavation index comes from the right-side
						' array. If indexing fails, qBaseNet becomes 0, but xBase may keep its
						' previous value.
						qBaseNet = MyW.SvR(MyW.RES.iExc(MyN), MyN)
						xBase = MyW.RES.x + Winst.W
					Catch ex As Exception
						qBaseNet = 0
					End Try
				End If

				If DR_SIDE = -1 Then
					' ****** LOADING ON LEFT SIDE *************
					For k = MyW.RES.iExc(MyN) To MyW.SpRJ.GetUpperBound(0) - 1
						PassiveForce += (MyW.SpRJ(k).R(MyN) + MyW.SpRI(k + 1).R(MyN)) * (MyW.RES.EL(k) - MyW.RES.EL(k + 1)) / 2
					Next
					Try
						qBaseNet = MyW.SvL(MyW.RES.iExc(MyN), MyN)
						xBase = Winst.W
					Catch ex As Exception
						qBaseNet = 0
					End Try
				End If
				k = Find_iExc(MyW, ST)
				' HYBRID 3D LOAD TRANSFER
				Dim kex As Integer

				' Clamps the excavation index to 0..Nd, so the elevation lookup stays in range.
				kex = Math.Max(k, 0)
				kex = Math.Min(kex, MyW.Nd)
				Lembed1 = Math.Max(MyW.RES.EL(kex) - ST.WallBottomActive, 0.1)

				' The same peak rule as the other overload: 2·I·F/D, giving a triangle of area
				' I·F.
				PassiveStress = (2 * PassiveForce / Lembed1) * ImpactF
				DPass = PassiveStress / Lembed1

				Select Case DR_SIDE
					Case -1
						' The loaded stage supplies the top elevation, and the triangle extends
						' from there down by Lembed1.
						TopElev1 = Math.Min(STageLoaded.WallTopActive, STageLoaded.GetSurfaceELleft)
						Ztop = TopElev1
						Zbot = TopElev1 - Lembed1
						Pbot = PassiveStress
					Case 1
						TopElev1 = Math.Min(STageLoaded.WallTopActive, STageLoaded.GetSurfaceELright)
						Ztop = TopElev1
						Zbot = TopElev1 - Lembed1
						' The sign of Pbot carries the load direction: negative for right-side
						' loading, positive for left. Any other DR_SIDE leaves Ztop, Zbot and Pbot
						' unset.
						Pbot = -PassiveStress
				End Select

			Catch ex As Exception
			End Try

		End Sub



	End Class
End Module
