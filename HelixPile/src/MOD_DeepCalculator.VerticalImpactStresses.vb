Imports DEEPEX.MODbjerrum

Imports MathNet.Numerics.Distributions

Imports System.Data.OleDb
Imports HelixPile.MOD_XmlResults

Partial Module MOD_DeepCalculator
	Partial Public Class DeepCalculatorSimple

		''' <summary>
		''' The envelopes cover the whole section, so the first pile row (type 7) triggers a single
		''' calculation.
		''' </summary>
		Public Shared Sub CalculateNonHelicalPileEnvelopes(ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)

			Dim MinimumM() As Double
			Dim MaximumM() As Double

			If DS.Supports.Count > 0 Then
				For Each support In DS.Supports
					If support.Type = 7 Then 'it is a pile row
						'calculate the MN envelopes for the pile rows
						PileAnalysisCalculator.CalculateNHsectionMNenvelopes(DS, MinimumM, MaximumM, P3, False)
						Exit For
					End If
				Next
			End If

		End Sub

		Public Function CheckFM(ByRef DS As MOD_DesignSection.DesignSection) As Boolean
			Dim C1 As Boolean
			' Returns True only when FE was requested without FEM enabled. The section is switched
			' to conventional as a side effect.
			If Enable_FEM = False Then 'fix it to conventional
				If DS.UseFE = True Then
					DS.UseConventional = True
					DS.UseFEM_DeepEX = False
					C1 = True
				End If
			End If
			Return C1
		End Function

		''' <summary>
		''' True when any RT wall has piles and pile abutments are not enabled.
		''' </summary>
		Public Function CheckABT(ByRef DS As MOD_DesignSection.DesignSection) As Boolean

			Dim C1 As Boolean
			Dim C2 As Boolean
			Dim i As Integer
			For i = 0 To DS.GetNumberOfWalls
				If DS.UseRT_Wall(i) = True Then
					If DS.Staging(i).RT_Wal.Piles.Count > 0 Then
						C2 = True : Exit For
					End If
				End If
			Next
			If C2 = True Then
				If Enable_PILE_ABUTMENTS = False Then
					C1 = True
				End If
			End If
			Return C1
		End Function


		''' <summary>
		''' True when any RT wall has no piles and RT walls are not enabled.
		''' </summary>
		Public Function CheckGRV(ByRef DS As MOD_DesignSection.DesignSection) As Boolean

			Dim C1 As Boolean
			Dim C2 As Boolean
			Dim i As Integer
			For i = 0 To DS.GetNumberOfWalls
				If DS.UseRT_Wall(i) = True Then
					If DS.Staging(i).RT_Wal.Piles.Count = 0 Then
						C2 = True : Exit For
					End If
				End If
			Next
			If C2 = True Then
				If Enable_RT_Wall = False Then
					C1 = True
				End If
			End If
			Return C1
		End Function

		Public Function CheckQuayModule(ByRef DS As MOD_DesignSection.DesignSection) As Boolean

			Dim C1 As Boolean

			Dim C2 As Boolean
			Dim C3 As Boolean
			Dim i, j As Integer

			For i = 0 To DS.GetNumberOfWalls
				If DS.UseRT_Wall(i) = True Then
					' True also when any stage uses a wave design method, without an RT wall.
					If DS.Staging(i).RT_Wal.GeneralType = 3 Or DS.Staging(i).RT_Wal.GeneralType = 4 Then ' sheet pile quay wall
						C2 = True : Exit For
					End If
				End If
			Next
			For i = 0 To DS.GetNumberOfWalls
				For j = 0 To DS.GetNumberOfStages
					If DS.Staging(i).S(j).WaveSettings.DesignMethod > 0 Then
						' Exit For leaves only the stage loop, and C3 then ends the wall loop.
						C2 = True : C3 = True : Exit For
					End If
				Next
				If C3 = True Then Exit For
			Next

			If C2 = True Then
				If EnableQuayModule = False Then
					C1 = True
				End If
			End If

			Return C1

		End Function

		Public Function CheckEXTR(ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean

			'has extruded structures but has no disabled FEM
			If P3.ExtrudedStructures.Count > 0 Then
				If Enable_HOLO = False Then
					Return True
				End If
			End If

			Return False

		End Function



		Public Function CheckMSER(ByRef DS As MOD_DesignSection.DesignSection) As Boolean

			Dim C1 As Boolean
			Dim C2 As Boolean

			' Soil reinforcements are only looked at when the section has at least one support.
			If DS.Supports.Count > 0 Then
				'is there an MSER?
				For i As Integer = 0 To DS.Supports.Count - 1
					If DS.Supports(i).Type = SupportTypes.Nailed_Wall Or
					DS.Supports(i).Type = SupportTypes.External_Reinforced_Soil Or
					DS.Supports(i).Type = SupportTypes.Reinforced_Fill_Mass Then
						'nothing to change to Springs - it is or should be already Springs; else needs to be changed to conventional
						C2 = True
						Exit For
					End If
				Next
				If DS.SoilReinforcements.Count > 0 Then
					C2 = True
				End If
				If C2 = True Then
					If EnableMSE = False Then
						C1 = True
						Return C1
					End If
				End If
			End If

			Return False

		End Function


		''' <summary>
		''' Steps run in order: LEM pressures (conventional only), spring strengths, RT wall
		''' placement, soil changes, stage-0 at-rest springs, then each stage.
		''' </summary>
		Public Shared Sub AnalyzeLEMspecificWall(ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer,
										   ByRef tempSoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef nCurrentCode As Integer,
										   ByRef DSindex As Integer, ByRef tempInfo As MODprojectInfo.ProjectInformation, ByRef TXT_Up As TextBox,
										   ByRef TXT_Msg As TextBox, ByRef PBAR As ProgressBar, ByRef PBARbase As Integer, ByRef MyFRM As FormMainNew, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)


			'***********************************************************************************
			'Running Macro to MATCH ####start####
			If DS.UseConventional = True Then
				CalculateLEM_WaterPressuresAndVerticalStressesAllStages(DS.Staging(Windex).Wres, DS, DS.Staging(Windex).S, DS.Staging(Windex).Water, P3.Borings(DS.BoringIndex), tempSoils, tempUserCode, DS.UseCustomLineMode, Windex, tempInfo, DS.Staging(Windex).MyWall, MyScratch, P3)
			End If
			'***********************************************************************************
			'NEW - NOV 2018

			'This cannot go with LEM-match since it actually produces the springs
			SetUp_SoilSpringStrengthsDeepEX(P3.Borings(DS.BoringIndex), DS.Staging(Windex).Wres, DS.Staging(Windex).S, DS.Staging(Windex).Water, tempSoils, tempUserCode, DS, True, Windex, DS.UseCustomLineMode, True, DS.Staging(Windex).MyWall, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)
			'***********************************************************************************
			'rt wall set and solved along with soil springs

			If DS.Staging(Windex).MyWall.UseRT_Wall = True Then
				MOD_RT_WALL.Place_RT_Wal_SoilP(0, P3.Borings(DS.BoringIndex), DS.Staging(Windex).S(0), DS.Staging(Windex).MyWall, DS.Staging(Windex).RT_Wal, tempSoils, tempUserCode, DS.ProjectInfo.UnitSystem, DS, DS.UseCustomLineMode, P3)
			End If

			' A failure while applying soil changes is swallowed, and the analysis goes on with
			' unchanged springs.
			Try
				If DS.Soil_Changes.Count - 1 >= 0 Then
					Calc_Message = ("Updating wall " & Windex & " change soil property commands")
					If MyScratch IsNot Nothing Then
						MyScratch.WriteMSG("    Updating right wall change soil property commands")
					End If
					Update_TXTbox(TXT_Up, Calc_Message)
					'Apply Soil Property Changes
					MODIFY_WALLsprings_Change(Windex, DS.Staging(Windex).Wres, DS.Soil_Changes, DS.Staging(Windex).S, DS.ProjectInfo.UnitSystem, tempSoils, DS.ProjectInfo, P3.Soils)
				End If
			Catch ex As Exception
			End Try

			' Comes after the soil property changes, so stage 0 starts from the changed
			' properties.
			SetUp_SoilSprings_AtRest(0, DS.Staging(Windex).Wres)
			Reset_SoilSprings(0, DS.Staging(Windex).Wres)
			'reset for current array

			For j As Integer = 0 To DS.GetNumberOfStages
				'*******************************************************
				If DS.UseConventional Then
					If MyScratch IsNot Nothing Then
						MyScratch.WriteMSG("    2.1.B." & j & " CONVENTIONAL ANALYSIS FOR WALL " & Windex & " (stage " & j & ") .", j, P3)
					End If

					' Clears the flag so CalculateStage treats this stage's springs as not yet
					' calculated.
					DS.Staging(Windex).S(j).SpringIsCalculated = False
					'if lem match is on this run anyway. note we already did 1st time on lem match
					CalculateStage(j, DS.Staging(Windex).Wres, DS.Staging(Windex).S(j), DS.Supports, DS.Staging(Windex).S(j).Water, P3.Borings(DS.BoringIndex), tempInfo, Windex, tempSoils, tempUserCode, DS, TXT_Up, -1, DSindex, TXT_Msg, PBAR, PBARbase, DS.UseCustomLineMode, MyFRM, False, DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)

				End If

				' When springs and conventional are both on, springs wins and sets 0.0.
				If DS.Staging(Windex).S(j).UseMultipleCodes = True Then
					If DS.UseSprings = True Then 'used springs is true
						DS.Staging(Windex).S(j).Mult_CodesIsIncludedSet(nCurrentCode, 0.0)
					ElseIf DS.UseConventional = True Then
						DS.Staging(Windex).S(j).Mult_CodesIsIncludedSet(nCurrentCode, -1.0)

					End If
				End If


			Next

		End Sub

		Public Shared Sub AnalyzeAllFootingsWithPiles(ByRef DS As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef F As List(Of MOD_Footings.Footing), ByRef MySoils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)

			'performs footing calculations within sections
			If F.Count = 0 Then Exit Sub
			' The list position i is passed on as the footing index for results, and footings
			' without piles are skipped.
			For i As Integer = 0 To F.Count - 1
				If F(i).Piles.Count > 0 Then
					AnalyzeFootingsWithPiles(DS, DSindex, F(i), i, MySoils, P3)
				End If
			Next


		End Sub

		Public Shared Sub AnalyzeFootingsWithPiles(ByRef DS As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef F As MOD_Footings.Footing, ByRef FTindex As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)
			'does not account for soil springs yet

			If DS.FootingIsApplicableToDS(F) = True Then
				Dim FC As New FootingCalculator
				Dim nP As Integer = F.Piles.Count - 1
				' nP is the upper pile index, one less than the pile count.
				DS.Results.AddFooting(nP, FTindex)
				Dim lR As Integer = DS.Results.FootPileRes.Count - 1

			End If
		End Sub

		Public Shared Sub AnalyzeAllFootingsWithPilesForSOEimpact(ByRef DS As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef F As List(Of MOD_Footings.Footing), ByRef MySoils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)

			'AnalyzeAllFootingsWithPilesForSOEimpact(DS,F,MYSOILS) is called from UpDate_PileHeadRestraint_after_foot_Analysis1 and UpDate_PileHeadRestraint_after_foot_Analysis(RESULTS AND DS)
			'in both calls only if DS.use_springs_b

			'performs footing calculations within sections
			'which are used in piles-footing analysis
			If DS.UseSprings = True Then
				If F.Count = 0 Then Exit Sub
				For i As Integer = 0 To F.Count - 1
					If F(i).Piles.Count > 0 Then
						AnalyzeSOEimpactOnPiles(DS, DSindex, F(i), i, MySoils, P3)
					End If
				Next
			End If


		End Sub

		Public Shared Sub AnalyzeSOEimpactOnPiles(ByRef DS As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef F As MOD_Footings.Footing, ByRef FTindex As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)

			If DS.FootingIsApplicableToDS(F) = True Then
				Dim FC As New FootingCalculator
				Dim NP As Integer = F.Piles.Count - 1
				'does not set it up for piles
				Dim lastR As Integer
				' The result index is only looked up when footing results exist; otherwise it
				' stays 0.
				If DS.Results.FootPileRes.Count <> 0 Then
					lastR = DS.Results.GetFootingResultIndex(FTindex)
				End If

			End If
		End Sub

		''' <summary>
		''' Adds to wall Windex the vertical stress from the surfaces of the walls beside it, as
		''' strip surcharges sitting at the nearest neighbour's active bottom. DR_Side &gt; 0 looks
		''' at walls to the right, otherwise at walls to the left.
		''' </summary>
		Public Shared Sub CalculateVerticalImpactStresses(ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyWi As MOD_WallResults.WallInstance, ByRef MyB As MOD_BoringClass.Boring, ByRef OptUseDistributionApproach As Integer, OptionAddToSoilPressures As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

			'OptUseDistributionApproach<0 OFF
			'disabled assessment
			'optusedistributionapproach=1 distribution and no surcharge
			'optusedistributionapproach=2 distribution and surcharge

			'optusdistributionapproach
			'CoefficientaddedtoStage2.WallSettings.UseSurcharge


			'first check if we are to use distribution approach at all
			'and if it is not right or left wall
			'and if it is does it contain a wall below
			If OptUseDistributionApproach < 0 Then Exit Sub 'do not assess distribution for GE31
			' The first wall has nothing to its left and the last wall nothing to its right, so
			' those cases return before any list is built.
			If Windex = 0 And DR_Side <= 0 Then Exit Sub 'we do not ask right of left wall
			If Windex = DS.GetNumberOfWalls And DR_Side > 0 Then Exit Sub 'we do not ask left of right wall

			'if no wall below then we do not ask for the impact on 
			'regardless whether it exceeds the slip surface
			'but in practice we are only left with the condition of the wall being underlaied

			'define the base width if any
			Dim BaseSpan As Double
			Dim refY As Double 'actually tales elevation =yval.value
			'finds refY sf the slope all along

			refY = ST.SurfaceL(0).Y
			Dim ActualYbase As Double = refY
			Dim Xincrement As Double
			If DR_Side > 0 Then
				' The stress reference elevation is the first left-surface point for the left
				' side, or the last right-surface point for the right side.
				refY = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).Y
			End If


			Dim SurcharSurfID As New List(Of Dpoint)
			Dim Xsurf As Dpoint
			Dim istart, iend, iincrement, j As Integer
			Dim i As Integer
			Xincrement = 1.0
			'now finding the base span
			'working for one surcharge and then duplicating it

			Dim I1 As Integer
			Dim I2 As Integer

			' The left case collects walls 0 to Windex-1, and the strip depth comes from wall
			' Windex-1, the one next to Windex.
			If DR_Side <= 0 Then

				istart = 0
				iend = Windex - 1
				BaseSpan = DS.ReturnActiveWallBottom(iend)
				ActualYbase = BaseSpan

				I1 = istart
				I2 = iend
				' The Double 1.0 is stored in an Integer, so the loop steps by 1.
				iincrement = Xincrement
				'add the folling to the surcharge ID check
				For I1 = istart To I2 Step iincrement
					For j = 0 To DS.Staging(I1).S(MyN).SurfaceL.GetUpperBound(0)
						Xsurf.X = DS.Staging(I1).S(MyN).SurfaceL(j).X
						Xsurf.Y = DS.Staging(I1).S(MyN).SurfaceL(j).Y
						SurcharSurfID.Add(Xsurf)
					Next
				Next
				' Only the neighbouring wall iend is checked on this side.
				If DS.Staging(iend).MyWall.UseRT_Wall = True Then
					If DS.Staging(iend).S(MyN).BaseWallIsActive = True Then
						Dim pindex As Integer
						' Trims trailing points whose X lies past the base's first x. It stops at
						' the first point that does not, so an earlier point past x(0) is kept.
						Do
							pindex = SurcharSurfID.Count - 1
							If SurcharSurfID(pindex).X > DS.Staging(iend).RT_Wal.x(0) Then 'you set the base below the slope
								SurcharSurfID.RemoveAt(pindex)
							Else
								Exit Do
							End If
						Loop

						pindex = SurcharSurfID.Count - 1
						' Closes the surface exactly at the base edge with a point on the general
						' surface. Nothing is added when the last point already sits at x(0).
						If DS.Staging(iend).RT_Wal.x(0) > SurcharSurfID(pindex).X Then
							Dim ynew As Double
							Xsurf.X = DS.Staging(iend).RT_Wal.x(0)
							ynew = Y_SurfaceGeneral(MyN, Xsurf.X, DS, P3)
							Xsurf.Y = ynew
							SurcharSurfID.Add(Xsurf)
						End If

					End If
				End If

			Else


				istart = Windex + 1
				iend = DS.GetNumberOfWalls
				' The right case collects walls Windex+1 to the last, and the depth comes from
				' wall Windex+1.
				BaseSpan = DS.ReturnActiveWallBottom(istart)
				ActualYbase = BaseSpan

				I1 = istart
				I2 = iend
				iincrement = Xincrement
				'add the folling to the surcharge ID check
				For I1 = istart To I2 Step iincrement
					For j = 0 To DS.Staging(I1).S(MyN).SurfaceR.GetUpperBound(0)
						Xsurf.X = DS.Staging(I1).S(MyN).SurfaceR(j).X
						Xsurf.Y = DS.Staging(I1).S(MyN).SurfaceR(j).Y
						SurcharSurfID.Add(Xsurf)
					Next
				Next

			End If


			Dim STRIP(), SURCH As Surcharge
			Dim Ns As Integer = -1

			Dim newsurchID As New List(Of Surcharge)
			' N points give N-1 strips, and fewer than two points give none. Both ends of every
			' strip lie at depth BaseSpan.
			For i2ii As Integer = 0 To SurcharSurfID.Count - 2
				SURCH = New Surcharge
				' Q is indexed by stage, so it must be sized before Q(MyN) is set.
				Redim_SurchargeNstages(SURCH, MyN)
				SURCH.IsSurface = True
				SURCH.Q(MyN).IsActive = True
				SURCH.X1 = SurcharSurfID(i2ii).X
				SURCH.X2 = SurcharSurfID(i2ii + 1).X
				SURCH.Q(MyN).Z1 = BaseSpan
				SURCH.Q(MyN).Z2 = BaseSpan

				SURCH.Q(MyN).qZ1 = DS.SVE_DS(MyN, SURCH.x(0), refY, MyB, True, MySoils, DS, True, tempUserCode, False, P3.Slabs, P3, 0.0)
				SURCH.Q(MyN).qZ2 = DS.SVE_DS(MyN, SURCH.x(1), refY, MyB, True, MySoils, DS, True, tempUserCode, False, P3.Slabs, P3, 0.0)

				SURCH.Type = 0 'add surface area strip surcharges
				SURCH.WallIndexList = New List(Of Integer)
				SURCH.WallIndexList.Add(Windex)
				newsurchID.Add(SURCH)

			Next

			Dim ValuesX As New MyXML_Result
			Dim PRESnoSURCH As MOD_SoilCodes.General_SoilCode


			' Pressures are saved and the strips are applied against a reset soil code. The change
			' is then moved from the pressures onto the springs, and the pressures are restored.
			If OptionAddToSoilPressures = True Then
				Call Reset_SoilCode(PRESnoSURCH)
				Dim PNOSI(MyW.Nd), PNOSJ(MyW.Nd), Prestep, Pstartstep As Double
				For i = 0 To MyW.Nd
					PNOSI(i) = MyW.QpresI(i, MyN)
					PNOSJ(i) = MyW.QpresJ(i, MyN)
				Next

				For i = 0 To newsurchID.Count - 1
					' Strips with zero intensity at both ends add nothing and are skipped.
					If newsurchID(i).qZ(0, MyN) <> 0 Or newsurchID(i).qZ(1, MyN) <> 0 Then
						Call Calculate_StripSurcharge(MyN, MyW, ST, Windex, DS, PRESnoSURCH, 0, EchoString, DR_Side, UseStandardFactorB, StandardFactor, False, False, False, False, ValuesX, OptUseDistributionApproach, MyB, MySoils, DS.Staging(Windex).MyWall, newsurchID(i), i, 1.0, MyScratch, P3)
					End If
				Next

				Dim DPLY(MyW.Nd), DPRY(MyW.Nd) As Double

				For i = 0 To MyW.Nd
					DPLY(i) = MyW.QpresI(i, MyN) - PNOSI(i)
					DPRY(i) = MyW.QpresJ(i, MyN) - PNOSJ(i)
					MyW.QpresI(i, MyN) = PNOSI(i)
					MyW.QpresJ(i, MyN) = PNOSJ(i)
				Next

				' A positive change goes to the left spring and a negative one to the right spring
				' as a magnitude. For example, if QpresI goes from 12 to 15, SpLI gets +3; if it
				' goes from 12 to 10, SpRI gets +2.
				For i = 0 To MyW.Nd
					If DPLY(i) > 0.0 Then
						MyW.SpLI(i).R(MyN) += DPLY(i)
					End If
					If DPLY(i) < 0.0 Then
						MyW.SpRI(i).R(MyN) += -DPLY(i)
					End If
					If DPRY(i) > 0.0 Then
						MyW.SpLJ(i).R(MyN) += DPRY(i)
					End If
					If DPRY(i) < 0.0 Then
						MyW.SpRJ(i).R(MyN) += -DPRY(i)
					End If
				Next
				' The J-side springs of the bottom node get no share.
				MyW.SpLJ(MyW.Nd).R(MyN) = 0.0
				MyW.SpRJ(MyW.Nd).R(MyN) = 0.0

			Else

				For i = 0 To newsurchID.Count - 1
					If newsurchID(i).qZ(0, MyN) <> 0 Or newsurchID(i).qZ(1, MyN) <> 0 Then
						' Without that option the strips change the pressures directly, using the
						' given code and soil case.
						Call Calculate_StripSurcharge(MyN, MyW, ST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, False, False, False, False, ValuesX, OptUseDistributionApproach, MyB, MySoils, DS.Staging(Windex).MyWall, newsurchID(i), i, 1.0, MyScratch, P3)
					End If
				Next


			End If
		End Sub

		Public Shared Sub CalculateVerticalImpactStressesWithLogic(ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyWi As MOD_WallResults.WallInstance, ByRef MyB As MOD_BoringClass.Boring, ByRef OptUseDistributionApproach As Integer, OptionAddToSoilPressures As Boolean, ByRef WedgeSolutionUsedB As Boolean, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

			'GE22

			'for conv and springs
			'uses calculate_vertical_impact_stress on distribution angle criteria for optusedistributionapproach=2 
			'not used for optusedistributionapproach=1 or strip surcharge approach
			'we set computational effort on springs so that we dont touch anything

			'this is the one used in active pressure that is applied to springs in calculating and envelopes and just AT rest pressures fortag_wall_sp_RWG

			Dim proceed As Boolean = True
			' Skipped only for a type 1 wedge analysis that used the wedge solution with the
			' active distribution angle off.
			If WedgeSolutionUsedB = True And ST.WedgeSettings.UseDistributionAngleActive = False Then
				If ST.WedgeSettings.WedgeAnalysisType = 1 Then
					proceed = False
				End If
			End If
			Dim EchoText As String
			If proceed = True Then
				' The Catch is empty, so a failure here does not stop the stage analysis.
				Try 'this should be one that is modified by springs
					' Walls are indexed 0 to GetNumberOfWalls, so this needs at least two walls.
					If DS.GetNumberOfWalls > 0 Then

						' The section's LEM SVE-impact option is passed instead of
						' OptUseDistributionApproach, and the result always goes onto the springs
						' with a factor of 1.
						CalculateVerticalImpactStresses(MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoText, DR_Side, False, 1.0, Windex, MySoils, MyWinst, MyB, DS.OptUseDistributionSVEImpactApproachLEM, True, MyScratch, P3)

					End If

				Catch ex As Exception
				End Try


			End If
		End Sub

		''' <summary>
		''' Returns the first node at or below the lower of the surface heights at the wall's two x
		''' edges. For example, with EL = 10, 9, 8 and a lower height of 8.5, it returns 2. It
		''' returns Nd when the surface is below the bottom node.
		''' </summary>
		Public Shared Function Find_iExc(ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage) As Integer

			Dim NL As Integer = MyST.SurfaceL.GetUpperBound(0)
			Dim i As Integer
			Dim iexc As Integer = 0
			Dim ytop As Double = Y_Surface(MyW.RES.x, MyST)
			Dim ybot As Double = Y_Surface(MyW.RES.x + MyW.RES.W, MyST)


			If ytop >= ybot Then
				'surf sloping or horizontal
				If ybot < MyW.RES.EL(MyW.Nd) Then
					iexc = MyW.Nd
				Else
					For i = 0 To MyW.Nd
						If MyW.RES.EL(i) <= ybot Then
							iexc = i
							Exit For
						End If
					Next
				End If
			End If
			'facing up
			If ytop < ybot Then
				'find iexc based on surface range
				If ytop < MyW.RES.EL(MyW.Nd) Then
					iexc = MyW.Nd
				Else
					For i = 0 To MyW.Nd
						If MyW.RES.EL(i) <= ytop Then
							iexc = i
							Exit For
						End If
					Next
				End If
			End If

			Return iexc
		End Function

	End Class


End Module
