' Extends the slope slice with the moment of its seismic forces about a point, drawing of its base
' stresses, base and side water pressures and top wave pressures, and per-elevation soil data
' along each vertical side. The three drawing routines share one mapping from model coordinates to
' pixels through a GraphSetting. Side data is sampled into caller arrays by SetSideSoilProperties
' and handed between neighbouring slices by PassSideParameters. SideSliceSetTribDX gives each side
' elevation a tributary width, and IntegrateSideResistance_OLD integrates the stored side values
' from top to bottom.
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_HoekBrown

Partial Module MOD_SlopeStabl

	Partial Public Class SlopeSlice
		'this is the hydrostatic (vertical compenent) of the wave pressure Pw = uwaveT * Sin(alfa)

		Public Function MX_SeismicAboutPT(ByRef PTrot As Dpoint, ByRef DR_SIDE As Integer) As Double 'ABOUT GIVEN CENTER OF ROTATION
			' Sums two lever-arm moments, with the sign set by DR_SIDE. The horizontal force FEQ_X
			' acts at height Zcw, so its arm is Zcw - PTrot.Y. The vertical force FEQ_Y acts at
			' the mid-width of the base, so its arm is PTrot.X minus the mean of Xs1 and Xs2.
			' Example: DR_SIDE = 1, FEQ_X = 10, Zcw = 5, PTrot.Y = 2 and FEQ_Y = 0 give -30.
			MX_SeismicAboutPT = 0

			'For an OverTurningForce Acting Toward Valley Side use DR_SIDE = -1
			'For an OverTurningForce Acting Toward Mountain Side use DR_SIDE = 1

			'For an CounterActing Seismic Horizontal Force
			MX_SeismicAboutPT = MX_SeismicAboutPT + (-1 * DR_SIDE * Me.FEQ_X * (Me.Zcw - PTrot.Y))

			'For a CounterActing Seismic Vertical Force
			MX_SeismicAboutPT = MX_SeismicAboutPT + (-1 * DR_SIDE * Me.FEQ_Y * (PTrot.X - (0.5 * (Me.Xs1 + Me.Xs2))))

			'The total MX of seismic forces is
			' the sum of these two terms 
		End Function

		''' <summary>
		''' Each selected diagram is drawn as arrows ending on the base, with tails set off by the
		''' stress times SCL in pixels. The two end arrows carry the value rounded to 3 places when
		''' ShowValB is set, and a line joining the tails forms the envelope.
		''' </summary>
		Public Sub DrawBaseStresses(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef IncludeNormalB As Boolean, ByRef IncludeShearB As Boolean, ByRef IncludeWaterB As Boolean, ByRef SCL As Double, ByRef ShowValB As Boolean, ByRef DXPIXELS As Integer, ByRef MyFontT As Font, ByRef MyBR As Brush, ByRef OPT_ShowLeftWaterB As Boolean, ByRef OPT_ShowRightWaterB As Boolean)
			Dim myP As New Pen(Color.Black, 1)

			Dim X1 As Integer
			Dim Y1 As Integer
			Dim X2 As Integer
			Dim Y2 As Integer


			Dim DL As Integer
			Dim dxL As Integer
			Dim dyL As Integer
			Dim i As Integer
			Dim XX As Integer
			Dim YY As Integer
			Dim foldXX As Integer
			Dim foldYY As Integer
			Dim dxSTEP As Integer
			Dim dySTEP As Integer

			Dim ang As Double
			ang = Me.an
			' x grows to the right from Xmin, while z is flipped so that Ymax sits at Yo.
			' Assigning to Integer rounds to whole pixels.
			X1 = Xo + (Me.Xs1 - MyG.Xmin) * MyG.ScaleX
			Y1 = Yo + (MyG.Ymax - Me.Zs1) * MyG.ScaleY
			X2 = Xo + (Me.Xs2 - MyG.Xmin) * MyG.ScaleX
			Y2 = Yo + (MyG.Ymax - Me.Zs2) * MyG.ScaleY

			DL = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
			' Counts the spacings for intermediate arrows, about one per DXPIXELS along the base.
			' Example: a 100-pixel base with DXPIXELS = 25 gives 4, so arrows sit at 1/4, 2/4 and
			' 3/4 plus the two end arrows. When this is 0 or 1, only the end arrows are drawn.
			Dim isteps As Integer = Int(DL / DXPIXELS)
			dxL = X2 - X1
			dyL = Y2 - Y1
			If IncludeNormalB Then
				'%%%%%%%%%%%%DRAW NORMAL STRESSES
				Dim L1 As Integer
				Dim L2 As Integer
				Dim N1 As Integer
				Dim N2 As Integer
				Dim PN1 As Integer
				Dim PN2 As Integer
				L1 = Nsigma1 * SCL  'the normal stress at LEFT
				L2 = Nsigma2 * SCL  'the normal stress at RIGHT
				' The tail is set off perpendicular to the base at angle ang, in radians. For a
				' flat base it lies L1 pixels below the base on screen, so the arrows point up
				' onto it. A negative stress puts the tail on the other side.
				N1 = X1 - L1 * Math.Sin(ang)
				PN1 = Y1 + L1 * Math.Cos(ang)
				N2 = X2 - L2 * Math.Sin(ang)
				PN2 = Y2 + L2 * Math.Cos(ang)
				Dim DLn As Integer = Math.Sqrt((N2 - N1) ^ 2 + (PN2 - PN1) ^ 2)
				If isteps > 1 Then
					dxSTEP = N2 - N1
					dySTEP = PN2 - PN1
					For i = 1 To isteps - 1
						' Tails are interpolated linearly between the two end tails and heads
						' between the base end points, so the envelope is a straight line.
						XX = N1 + dxSTEP * i / isteps
						YY = PN1 + dySTEP * i / isteps
						foldXX = X1 + dxL * i / isteps
						foldYY = Y1 + dyL * i / isteps
						Call Draw_Arrow_FromTo(g, XX, YY, foldXX, foldYY, 0, False, Color.Black, MyFontT, MyBR)
					Next i
				End If
				Call Draw_Arrow_FromTo(g, N1, PN1, X1, Y1, Math.Round(Nsigma1, 3), ShowValB, Color.Black, MyFontT, MyBR)
				Call Draw_Arrow_FromTo(g, N2, PN2, X2, Y2, Math.Round(Nsigma2, 3), ShowValB, Color.Black, MyFontT, MyBR)
				g.DrawLine(myP, N1, PN1, N2, PN2)
			End If

			If IncludeWaterB Then
				'*********DRAW_WATER_FORCES
				Dim L1 As Integer
				Dim L2 As Integer
				Dim N1 As Integer
				Dim N2 As Integer
				Dim PN1 As Integer
				Dim PN2 As Integer
				' Base pore pressures use the same perpendicular construction, drawn in blue.
				L1 = Me.ubL * SCL  'the water pressure at LEFT
				L2 = Me.ubR * SCL  'the water pressure at RIGHT
				N1 = X1 - L1 * Math.Sin(ang)
				PN1 = Y1 + L1 * Math.Cos(ang)
				N2 = X2 - L2 * Math.Sin(ang)
				PN2 = Y2 + L2 * Math.Cos(ang)
				Dim DLn As Integer = Math.Sqrt((N2 - N1) ^ 2 + (PN2 - PN1) ^ 2)
				Dim numI As Integer
				If isteps > 1 Then
					dxSTEP = N2 - N1
					dySTEP = PN2 - PN1
					For i = 1 To isteps - 1
						XX = N1 + dxSTEP * i / isteps
						YY = PN1 + dySTEP * i / isteps
						foldXX = X1 + dxL * i / isteps
						foldYY = Y1 + dyL * i / isteps
						Call Draw_Arrow_FromTo(g, XX, YY, foldXX, foldYY, 0, False, Color.Blue, MyFontT, MyBR)
					Next i
				End If

				Call Draw_Arrow_FromTo(g, N1, PN1, X1, Y1, Math.Round(Me.ubL, 3), ShowValB, Color.Blue, MyFontT, MyBR)
				Call Draw_Arrow_FromTo(g, N2, PN2, X2, Y2, Math.Round(Me.ubR, 3), ShowValB, Color.Blue, MyFontT, MyBR)
				' The pen stays blue for the side-water lines drawn below as well.
				myP.Color = Color.Blue
				g.DrawLine(myP, N1, PN1, N2, PN2)

				If OPT_ShowLeftWaterB = True Then
					If Me.ULF > 0 Then
						' When the left side has a side water force and utL is not positive, the
						' diagram becomes a horizontal triangle. It is zero at the water elevation
						' YWL_EL and reaches ubL*SCL to the left at the base corner.
						If Me.utL <= 0 Then
							L1 = 0
							L2 = Me.ubL * SCL
							N1 = X1 - L1
							PN1 = Y1 - (Me.YWL_EL - Me.Zs1) * MyG.ScaleY
							N2 = X1 - L2
							PN2 = Y1
						End If
						' The arrow count comes from the vertical pixel height of the triangle.
						' The loop runs up to numI, so the last arrow lands at the base corner,
						' and every head ends on the side line x = X1.
						numI = Int((PN2 - PN1) / DXPIXELS)
						If numI > 1 Then
							dxSTEP = N2 - N1
							dySTEP = PN2 - PN1
							For i = 1 To numI
								XX = N1 + dxSTEP * i / numI
								YY = PN1 + dySTEP * i / numI
								foldXX = X1
								foldYY = YY
								Call Draw_Arrow_FromTo(g, XX, YY, foldXX, foldYY, 0, False, Color.Blue, MyFontT, MyBR)
							Next i
						End If
						g.DrawLine(myP, N1, PN1, N2, PN2)
					End If
				End If

				If OPT_ShowRightWaterB = True Then
					If Me.URF > 0 Then
						' Mirrors the left case: the triangle extends to the right of X2, from
						' YWR_EL down to the base corner.
						If Me.utR <= 0 Then
							L1 = 0
							L2 = Me.ubR * SCL
							N1 = X2 + L1
							PN1 = Y2 - (Me.YWR_EL - Me.Zs2) * MyG.ScaleY
							N2 = X2 + L2
							PN2 = Y2
						End If
						numI = Int((PN2 - PN1) / DXPIXELS)
						If numI > 1 Then
							dxSTEP = N2 - N1
							dySTEP = PN2 - PN1
							For i = 1 To numI
								XX = X2 + dxSTEP * i / numI
								YY = PN1 + dySTEP * i / numI
								foldXX = X2
								foldYY = YY
								Call Draw_Arrow_FromTo(g, XX, YY, foldXX, foldYY, 0, False, Color.Blue, MyFontT, MyBR)
							Next i
						End If
						g.DrawLine(myP, N1, PN1, N2, PN2)
					End If
				End If
			End If

			If IncludeShearB Then
				'*****DRAW_TBASE
				Dim L1 As Integer
				Dim L2 As Integer
				Dim N1 As Integer
				Dim N2 As Integer
				Dim PN1 As Integer
				Dim PN2 As Integer
				' Base shear uses the same perpendicular offset as the normal stress, so its
				' diagram lies on the same side of the base, drawn in orange red.
				L1 = tBase1 * SCL  'the base shear stress at LEFT
				L2 = tBase2 * SCL  'the base shear stress at RIGHT
				N1 = X1 - L1 * Math.Sin(ang)
				PN1 = Y1 + L1 * Math.Cos(ang)
				N2 = X2 - L2 * Math.Sin(ang)
				PN2 = Y2 + L2 * Math.Cos(ang)
				Dim DLn As Integer = Math.Sqrt((N2 - N1) ^ 2 + (PN2 - PN1) ^ 2)
				If isteps > 1 Then
					dxSTEP = N2 - N1
					dySTEP = PN2 - PN1
					For i = 1 To isteps - 1
						XX = N1 + dxSTEP * i / isteps
						YY = PN1 + dySTEP * i / isteps
						foldXX = X1 + dxL * i / isteps
						foldYY = Y1 + dyL * i / isteps
						Call Draw_Arrow_FromTo(g, XX, YY, foldXX, foldYY, 0, False, Color.OrangeRed, MyFontT, MyBR)
					Next i
				End If
				Call Draw_Arrow_FromTo(g, N1, PN1, X1, Y1, Math.Round(tBase1, 3), ShowValB, Color.OrangeRed, MyFontT, MyBR)
				Call Draw_Arrow_FromTo(g, N2, PN2, X2, Y2, Math.Round(tBase2, 3), ShowValB, Color.OrangeRed, MyFontT, MyBR)
				myP.Color = Color.OrangeRed
				g.DrawLine(myP, N1, PN1, N2, PN2)

			End If
			' Only the pen is created here, so only the pen is disposed; the caller's Graphics,
			' font and brush are left untouched.
			myP.Dispose()


		End Sub

		''' <summary>
		''' Applies the same arrow-and-envelope drawing to the top surface (ZT1, ZT2, angle aT),
		''' with the spacing fixed at 25 pixels.
		''' </summary>
		Sub Draw_WavePressuresOnTop(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef SCL As Double, ByRef ShowValB As Boolean, ByRef MyFontT As Font, ByRef MyBR As Brush)
			Dim L1 As Integer = Me.uWaveTL * SCL
			Dim L2 As Integer = Me.uWaveTR * SCL
			Dim N1 As Integer
			Dim N2 As Integer
			Dim PN1 As Integer
			Dim PN2 As Integer
			Dim X1 As Integer
			Dim i As Integer
			Dim foldXX As Integer
			Dim foldYY As Integer
			Dim Y1 As Integer
			Dim XX As Integer
			Dim YY As Integer
			Dim X2 As Integer
			Dim Y2 As Integer
			Dim DL As Integer
			Dim dxL As Integer
			Dim dyL As Integer
			Dim dxSTEP As Integer
			Dim dySTEP As Integer
			Dim myP As New Pen(Color.Black, 1)
			Dim DXPIXELS As Integer = 25

			Dim ang As Double
			ang = Me.aT

			X1 = Xo + (Me.Xs1 - MyG.Xmin) * MyG.ScaleX
			Y1 = Yo + (MyG.Ymax - Me.ZT1) * MyG.ScaleY
			X2 = Xo + (Me.Xs2 - MyG.Xmin) * MyG.ScaleX
			Y2 = Yo + (MyG.Ymax - Me.ZT2) * MyG.ScaleY

			' The offset has the opposite sign from the base diagrams, so for a flat top the tails
			' sit above the surface and the arrows point down onto it.
			N1 = X1 + (L1 * Math.Sin(ang))
			PN1 = Y1 - (L1 * Math.Cos(ang))
			N2 = X2 + (L2 * Math.Sin(ang))
			PN2 = Y2 - (L2 * Math.Cos(ang))

			DL = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
			Dim isteps As Integer = Int(DL / DXPIXELS)
			dxL = X2 - X1
			dyL = Y2 - Y1
			If isteps > 1 Then
				dxSTEP = N2 - N1
				dySTEP = PN2 - PN1
				For i = 1 To isteps - 1
					XX = N1 + dxSTEP * i / isteps
					YY = PN1 + dySTEP * i / isteps
					foldXX = X1 + dxL * i / isteps
					foldYY = Y1 + dyL * i / isteps
					Call Draw_Arrow_FromTo(g, XX, YY, foldXX, foldYY, 0, False, Color.Blue, MyFontT, MyBR)
				Next i
			End If

			Call Draw_Arrow_FromTo(g, N1, PN1, X1, Y1, Math.Round(Me.uWaveTL, 3), ShowValB, Color.Blue, MyFontT, MyBR)

			Call Draw_Arrow_FromTo(g, N2, PN2, X2, Y2, Math.Round(Me.uWaveTR, 3), ShowValB, Color.Blue, MyFontT, MyBR)
			myP.Color = Color.Blue
			g.DrawLine(myP, N1, PN1, N2, PN2)
			myP.Dispose()
		End Sub

		''' <summary>
		''' ReDim without Preserve gives all six arrays of the chosen side the upper bound n (n + 1
		''' entries) and clears their contents, the DX array included.
		''' </summary>
		Public Sub RedimSideParameters(ByRef LeftSide As Boolean, ByRef n As Integer)
			If LeftSide Then
				ReDim Me.SideL_c(n)
				ReDim Me.SideL_FR(n)
				ReDim Me.SideL_Ko(n)
				ReDim Me.SideL_SVE(n)
				ReDim Me.SideL_Z(n)
				ReDim Me.SideL_DX(n)
			Else
				ReDim Me.SideR_c(n)
				ReDim Me.SideR_FR(n)
				ReDim Me.SideR_Ko(n)
				ReDim Me.SideR_SVE(n)
				ReDim Me.SideR_Z(n)
				ReDim Me.SideR_DX(n)
			End If
		End Sub

		''' <summary>
		''' Each ReDim replaces the passed array, so the results go into the caller's arrays,
		''' sampled from the side top down to its base. The slice's own SideL and SideR arrays are
		''' not written here.
		''' </summary>
		Public Sub SetSideSoilProperties(ByRef LeftSide As Boolean, ByRef DIV As Double, ByRef FRT() As Double, ByRef CT() As Double, ByRef EL1() As Double, ByRef SVE1() As Double, ByRef MyKo() As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MySoils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)

			Dim NUM_STEPS As Integer
			Dim i As Integer
			Dim H As Double
			Dim ZT As Double
			Dim Zs As Double
			Dim YWL_EL As Double
			Dim EL As Double
			Dim fT As MODsoils.Soil

			If LeftSide Then
				ZT = Me.ZT1
				Zs = Me.Zs1
				YWL_EL = Me.YWL_EL
				EL = Me.Xs1
			Else
				ZT = Me.ZT2
				Zs = Me.Zs2
				YWL_EL = Me.YWR_EL
				EL = Me.Xs2
			End If

			Const CAP As Integer = 1
			' Converting to Integer rounds. Example: ZT = 10, Zs = 4, DIV = 2.5 gives 2.4, so 2
			' steps at elevations 10, 7 and 4. A side shorter than DIV/2 still gets one step
			' through CAP. DIV = 0 makes the division infinite and the Integer conversion
			' overflow.
			NUM_STEPS = ((ZT - Zs) / DIV) 'left side steps
			If ZT > Zs Then NUM_STEPS = Math.Max(NUM_STEPS, CAP)
			H = ZT - Zs 'the max height
			ReDim FRT(NUM_STEPS)
			ReDim CT(NUM_STEPS)
			ReDim EL1(NUM_STEPS)
			ReDim SVE1(NUM_STEPS)
			ReDim MyKo(NUM_STEPS)
			' The end points are set exactly, so the interior interpolation cannot shift the top
			' or the base.
			EL1(0) = ZT
			EL1(NUM_STEPS) = Zs
			If Zs < ZT And NUM_STEPS > 0 Then
				For i = 1 To NUM_STEPS - 1
					EL1(i) = EL1(0) - H * i / NUM_STEPS
				Next i
			End If
			For i = 0 To NUM_STEPS
				fT = SoilAt_XYZ_DS(MyN, EL, EL1(i), DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
				FRT(i) = fT.FR

				' Ko is taken as 1 - sin(phi), with phi in radians; for example, 30 degrees gives
				' 0.5.
				MyKo(i) = 1 - Math.Sin(FRT(i))
				CT(i) = fT.c * DS.ProjectInfo.ConvC
				' Water pressure at this elevation is zero above the water level. Below it, the
				' pressure is the depth times the first stage's water unit weight and ConvG, and
				' it is passed to SVE.
				Dim hX As Double = Math.Max(0, (YWL_EL - EL1(i))) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
				SVE1(i) = SVE(P3.Slabs, MyN, EL, EL1(i), YWL_EL, hX, MyB, False, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)
				If fT.SoilType = Soil.enumSoilType.ROCK Then
					' Rock using the Hoek-Brown model, or any later enum value, takes its strength
					' at confining stress SVE1 * Ko. That strength moves entirely into CT and
					' friction is set to zero, so later tan(FR) terms drop out.
					If fT.RockStrengthModel >= Soil.enumRockStrengthModel.HoekBrownMOD Then
						Dim qs As Double = SVE1(i) * MyKo(i)
						CT(i) = MOD_HoekBrown.HoekBrownConverter.ReturnShearStrength(fT, qs) / tempUserCode.S(0).F_Su 'must be divided by the F.o.S (its unfactored soil strength)
						FRT(i) = 0
					End If
				End If

			Next i
		End Sub

		''' <summary>
		''' A side whose Z array is Nothing is skipped. Any exception is caught and discarded, which
		''' can leave a DX array partly filled without any signal to the caller.
		''' </summary>
		Public Sub SideSliceSetTribDX()
			Try

				If Me.SideL_Z IsNot Nothing Then
					ReDim Me.SideL_DX(Me.SideL_Z.GetUpperBound(0))
					For i As Integer = 0 To Me.SideL_Z.GetUpperBound(0)
						Me.SideL_DX(i) = Me.SideSliceTribDX(Me.SideL_Z(i), True)
					Next
				End If

				If Me.SideR_Z IsNot Nothing Then
					ReDim Me.SideR_DX(Me.SideR_Z.GetUpperBound(0))
					For i As Integer = 0 To Me.SideR_Z.GetUpperBound(0)
						Me.SideR_DX(i) = Me.SideSliceTribDX(Me.SideR_Z(i), False)
					Next
				End If

			Catch ex As Exception
				ex.ToString()
			End Try

		End Sub

		Private Function SideSliceTribDX(ByRef MyEL As Double, ByRef IsLeft As Boolean) As Double
			' A side elevation gets DX/2 inside the band covered by both sides, from the higher
			' base up to the lower top. Outside that band its width ramps linearly across the part
			' that only one side covers.
			Dim hb As Double = Me.DX * (1 / 2) 'half b
			Dim ELt As Double = Math.Min(Me.ZT1, Me.ZT2)
			Dim ELs As Double = Math.Max(Me.Zs1, Me.Zs2)

			SideSliceTribDX = hb

			' Rounding to 6 places keeps an elevation that equals a band limit inside the band
			' despite floating-point error.
			If Not (System.Math.Round(MyEL, 6) <= ELt And System.Math.Round(MyEL, 6) >= ELs) Then

				If IsLeft Then
					If MyEL < ELs Then
						'below ground surface
						SideSliceTribDX = 0
						' Example: DX = 2, Zs1 = 3, Zs2 = 5 and MyEL = 4 give 2 * 1 / 2 = 1. MyEL
						' must lie strictly between Zs1 and ELs, so the case ELs = Zs1 never
						' reaches the division.
						If MyEL > Me.Zs1 Then
							SideSliceTribDX = Me.DX * (MyEL - Me.Zs1) / (ELs - Me.Zs1)
						End If
					ElseIf MyEL > ELt Then
						SideSliceTribDX = 0
						' The top ramp mirrors the base one: zero at ZT1, rising as MyEL drops
						' toward ELt. The strict test also rules out ZT1 = ELt.
						If MyEL < Me.ZT1 Then
							SideSliceTribDX = Me.DX * (Me.ZT1 - MyEL) / (Me.ZT1 - ELt)
						End If
					End If
				Else
					If MyEL < ELs Then
						'below ground surface
						SideSliceTribDX = 0
						If MyEL > Me.Zs2 Then
							SideSliceTribDX = Me.DX * (MyEL - Me.Zs2) / (ELs - Me.Zs2)
						End If
					ElseIf MyEL > ELt Then
						SideSliceTribDX = 0
						If MyEL < Me.ZT2 Then
							SideSliceTribDX = Me.DX * (Me.ZT2 - MyEL) / (Me.ZT2 - ELt)
						End If
					End If
				End If
			End If
		End Function

		''' <summary>
		''' Copies strength, Ko, the SVE value and elevation from one side of S1 onto the opposite
		''' side of S2; Me is not used. The ReDim resets S2's DX array to zeros, so its widths need
		''' recomputing. S1's source arrays must reach at least the bound of its Z array.
		''' </summary>
		Public Sub PassSideParameters(ByRef S1 As SlopeSlice, ByRef S2 As SlopeSlice, ByVal optionPassR As Boolean)
			Dim ni As Integer
			Dim i As Integer
			If optionPassR Then
				'S2 is copied from S1's Right side to S2's Left side
				ni = S1.SideR_Z.GetUpperBound(0)
				S2.RedimSideParameters(True, ni)
				For i = 0 To ni
					S2.SideL_c(i) = S1.SideR_c(i)
					S2.SideL_FR(i) = S1.SideR_FR(i)
					S2.SideL_Ko(i) = S1.SideR_Ko(i)
					S2.SideL_SVE(i) = S1.SideR_SVE(i)
					S2.SideL_Z(i) = S1.SideR_Z(i)
				Next i
			Else
				'S2 receives the parameters from S1 but in S2's right side
				ni = S1.SideL_Z.GetUpperBound(0)
				S2.RedimSideParameters(False, ni)
				For i = 0 To ni
					S2.SideR_c(i) = S1.SideL_c(i)
					S2.SideR_FR(i) = S1.SideL_FR(i)
					S2.SideR_Ko(i) = S1.SideL_Ko(i)
					S2.SideR_SVE(i) = S1.SideL_SVE(i)
					S2.SideR_Z(i) = S1.SideL_Z(i)
				Next i
			End If
		End Sub

		''' <summary>
		''' Applies a trapezoidal sum down each side, with elevations ordered top to bottom so each
		''' dz is positive. UseSVmax = -1 (the value of True) caps both SVE values at SVmax. Results
		''' come back through SUMFT and SUMFC and as their total.
		''' </summary>
		Public Function IntegrateSideResistance_OLD(ByRef UseSVmax As Double, ByRef SVmax As Double, ByRef Cred As Double, ByRef SUMFT As Double, ByRef SUMFC As Double) As Double
			Dim Zs1 As Double = Me.Zs1
			Dim Zs2 As Double = Me.Zs2
			Dim ZT1 As Double = Me.ZT1
			Dim ZT2 As Double = Me.ZT2
			Dim ns As Integer
			Dim nT As Integer
			Dim i As Integer
			Dim sv1 As Double
			Dim sv2 As Double

			SUMFT = 0 'reset sum
			SUMFC = 0 'reset sum
			'Now add the left ground side between Zs1 and ZT1

			nT = Me.SideL_Z.GetUpperBound(0)
			' A side with a single point (bound 0) adds nothing, and a Nothing Z array throws at
			' GetUpperBound.
			If nT > 0 Then

				For i = 0 To nT - 1
					ns = i + 1
					sv1 = Me.SideL_SVE(i)
					sv2 = Me.SideL_SVE(ns)
					If UseSVmax = -1 Then 'apply stress limit
						sv1 = Math.Min(sv1, SVmax)
						sv2 = Math.Min(sv2, SVmax)
					End If
					'SUM(Fr dE) force resistance on LEFT
					SUMFT = SUMFT + (Me.SideL_Z(i) - Me.SideL_Z(ns)) * (Me.SideL_Ko(i) * sv1 * System.Math.Tan(Me.SideL_FR(i)) + Me.SideL_Ko(ns) * sv2 * System.Math.Tan(Me.SideL_FR(ns)))

					'SUM(C dE)  force resistance on LEFT
					SUMFC = SUMFC + (Me.SideL_Z(i) - Me.SideL_Z(ns)) * (Me.SideL_c(i) + Me.SideL_c(ns))
				Next i
			End If

			'add resistance on RIGHT SIDE
			nT = Me.SideR_Z.GetUpperBound(0)
			If nT > 0 Then

				For i = 0 To nT - 1
					ns = i + 1
					sv1 = Me.SideR_SVE(i)
					sv2 = Me.SideR_SVE(ns)
					If UseSVmax = -1 Then 'apply stress limit
						sv1 = Math.Min(sv1, SVmax)
						sv2 = Math.Min(sv2, SVmax)
					End If
					'SUM(Fr dE) force resistance on RIGHT
					SUMFT = SUMFT + (Me.SideR_Z(i) - Me.SideR_Z(ns)) * (Me.SideR_Ko(i) * sv1 * System.Math.Tan(Me.SideR_FR(i)) + Me.SideR_Ko(ns) * sv2 * System.Math.Tan(Me.SideR_FR(ns)))

					'SUM(C dE)  force resistance on RIGHT
					SUMFC = SUMFC + (Me.SideR_Z(i) - Me.SideR_Z(ns)) * (Me.SideR_c(i) + Me.SideR_c(ns))
				Next i

			End If

			' Each segment sum holds twice its trapezoid. Friction therefore ends as DX times the
			' integral of Ko*SVE*tan(FR), and cohesion as Cred*DX/2 times the integral of c.
			' Example: a segment from 10 to 8 with Ko 0.5, SVE 20 and 40, tan 0.5, c 5, DX 2 and
			' Cred 1 gives SUMFT 30, SUMFC 10 and a total of 40.
			SUMFT = SUMFT * (Me.DX / 2)
			SUMFC = SUMFC * (Me.DX / 4 * Cred)

			IntegrateSideResistance_OLD = SUMFT + SUMFC

		End Function


	End Class

End Module
