Option Explicit On
Imports HelixPile.MOD_Helical
Imports MathNet.Numerics.Distributions

Partial Module MOD_Helical

	Partial Public Class HelicPlateResults

		Public Sub DrawResult(ByRef MyN As Integer, ByRef g As Graphics, ByRef H As Helical_Pile, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal MyPen As Pen, ByRef SCLR As Double, ByRef RTYPE As Integer, ByRef OptShowInTension As Boolean, ByRef OptPlaceTextAtBottom As Boolean, ByRef MyFont As Font)
			'Draw results
			On Error GoTo L0

			Dim ScaleX As Double = MyG.ScaleX
			Dim ScaleY As Double = MyG.ScaleY
			' Half-extents of the plate on screen, projected by the pile angle. With Angle 0,
			' ScaleX = ScaleY = 10, Pitch 0.25, D 1 and ConvDX 1, rx = 1.25 and ry = 5.
			Dim rx = 0.5 * ScaleY * Pitch * MyI.ConvDX * Math.Cos(H.Angle * Math.PI / 180) + 0.5 * ScaleX * D * MyI.ConvDX * Math.Sin(H.Angle * Math.PI / 180)
			Dim ry = 0.5 * ScaleY * Pitch * MyI.ConvDX * Math.Sin(H.Angle * Math.PI / 180) + 0.5 * ScaleX * D * MyI.ConvDX * Math.Cos(H.Angle * Math.PI / 180)
			Dim rhel = Math.Max(2, ScaleX * T * MyI.ConvDX)
			Dim X1, Y1 As Integer
			' Screen Y grows downward, so depth is measured from MyI.Top. Assigning to Integer
			' rounds to whole pixels.
			X1 = (Xo + (X - MyI.Left) * ScaleX)
			Y1 = (Yo + (MyI.Top - Z) * ScaleY)
			Dim x2 = X1 - rx
			Dim y2 = Y1 - ry
			Dim x3 = X1 + rx
			Dim y3 = Y1 + ry
			Dim MyQ As Double
			Dim N As Integer = 5
			Dim Ns As String
			Dim RAD, LQ As Double
			Select Case RTYPE
				Case 0
					'Vertical
					If Ah > 0 Then
						' Unit pressure is the capacity divided by the plate area. When Ah is 0 or
						' less, the pressure is forced to zero instead of dividing.
						If OptShowInTension = False Then MyQ = CAPGEO(MyN) / Ah Else MyQ = CAPGEO_TENS(MyN) / Ah
					Else
						MyQ = 0.0
					End If
					' Arrow length in pixels. SCLR converts pressure to pixels.
					LQ = MyQ * SCLR
					'arrow
					RAD = -H.Angle * Math.PI / 180 'in Math Pi angles are positive counterclockwise
					'recalculate angles for ScaleY and ScaleX 
					RAD = Math.Atan(Math.Tan(RAD) * MyG.ScaleY / MyG.ScaleX)
					'azimuth
					If H.Angle > 90 Then RAD = RAD + Math.PI
					Dim Rad2 As Double = RAD
					' In tension the arrows are turned half a turn so they point the opposite way.
					If OptShowInTension = True Then Rad2 += Math.PI
					' About one leader every 10 pixels across the plate width. With rx = 25, N =
					' 5: two end leaders plus 4 inner ones. When N is 1 or less, only the end
					' leaders are drawn.
					N = rx * 2 / 10
					MODgraphs.DrawLeader(g, x2, y2, LQ, Rad2, 3, 0, " ", MyPen, MyFont, False)
					For i = 1 To N - 1
						Dim x22 = x2 + ((2 * rx * i) / N)
						Dim y22 = y2 + ((2 * ry * i) / N)
						MODgraphs.DrawLeader(g, x22, y22, LQ, Rad2, 3, 0, " ", MyPen, MyFont, False)
					Next
					MODgraphs.DrawLeader(g, x3, y3, LQ, Rad2, 3, 0, " ", MyPen, MyFont, False)
					' Both ends are moved back by LQ against the arrow direction, so the line is
					' drawn at the arrow length.
					x2 = X1 - rx - LQ * Math.Cos(Rad2)
					y2 = Y1 - ry - LQ * Math.Sin(Rad2)
					x3 = X1 + rx - LQ * Math.Cos(Rad2)
					y3 = Y1 + ry - LQ * Math.Sin(Rad2)
					g.DrawLine(MyPen, CSng(x2), CSng(y2), CSng(x3), CSng(y3))
					If OptShowInTension = False Then
						Ns = "q= " & CStr(Math.Round(MyQ, 2)) & GeneralInfo.UnitS & ", Nq= " & CStr(Math.Round(nQ(MyN), 2)) & ", F= " & CStr(Math.Round(CAPGEO(MyN), GeneralInfo.RoundF)) & GeneralInfo.UnitF
						If OptPlaceTextAtBottom Then
							' Centres the text on X1 using the width measured in MyFont,
							' wrapped at 200 pixels. The text is drawn lower down, by LQ plus 5.
							' The bottom label uses a shorter form without Nq.
							Ns = "qTip= " & CStr(Math.Round(MyQ, 2)) & GeneralInfo.UnitS & ", Ftip= " & CStr(Math.Round(CAPGEO(MyN), GeneralInfo.RoundF)) & GeneralInfo.UnitF
							X1 -= g.MeasureString(Ns, MyFont, 200).Width / 2
							Y1 += 5 + LQ
							g.DrawString(Ns, MyFont, Brushes.Black, X1, Y1)
						Else
							g.DrawString(Ns, MyFont, Brushes.Black, X1 + rx, Y1 + ry)
						End If
					Else
						Ns = "q= " & CStr(Math.Round(MyQ, 2)) & GeneralInfo.UnitS & ", F= " & CStr(Math.Round(CAPGEO_TENS(MyN), GeneralInfo.RoundF)) & GeneralInfo.UnitF
						g.DrawString(Ns, MyFont, Brushes.Black, x3, y3)
					End If
					'arrow
				Case 1
					' Inclined results show the total force, not a pressure. Ah only decides
					' whether the force is shown or zeroed.
					MyQ = CAPGEO(MyN)
					'Inclined loads
					If Ah > 0 Then
						If OptShowInTension = False Then MyQ = CAPGEO(MyN) Else MyQ = CAPGEO_TENS(MyN)
					Else
						MyQ = 0.0
					End If
					LQ = MyQ * SCLR
					'arrow
					RAD = -H.Angle * Math.PI / 180 'in Math Pi angles are positive counterclockwise
					'recalculate angles for ScaleY and ScaleX 
					RAD = Math.Atan(Math.Tan(RAD) * MyG.ScaleY / MyG.ScaleX)
					'azimuth
					If H.Angle > 90 Then RAD = RAD + Math.PI
					If OptShowInTension = True Then RAD += Math.PI
					' Same leader spacing as the vertical case.
					N = rx * 2 / 10
					MODgraphs.DrawLeader(g, x2, y2, LQ, RAD, 3, 0, " ", MyPen, MyFont, False)
					If N > 1 Then
						Dim i As Integer
						For i = 1 To N - 1
							Dim x22 = x2 + ((2 * rx * i) / N)
							Dim y22 = y2 + ((2 * ry * i) / N)
							MODgraphs.DrawLeader(g, x22, y22, LQ, RAD, 3, 0, " ", MyPen, MyFont, False)
						Next
					End If
					MODgraphs.DrawLeader(g, x3, y3, LQ, RAD, 3, 0, " ", MyPen, MyFont, False)
					x2 = X1 - rx - LQ * Math.Cos(RAD)
					y2 = Y1 - ry - LQ * Math.Sin(RAD)
					x3 = X1 + rx - LQ * Math.Cos(RAD)
					y3 = Y1 + ry - LQ * Math.Sin(RAD)
					g.DrawLine(MyPen, CSng(x2), CSng(y2), CSng(x3), CSng(y3))
					Ns = "F= " & CStr(Math.Round(MyQ, GeneralInfo.RoundF)) & GeneralInfo.UnitF
					g.DrawString(Ns, MyFont, Brushes.Red, x3, y3)
					'arrow
			End Select
' Any runtime error, for example MyN outside CAPGEO, jumps here and ends the drawing silently.
' Whatever was already drawn stays.
L0:
		End Sub
		''' <summary>
		''' Uses the same plate geometry as DrawResult, so the two must be changed together. P1 and
		''' P2 are the plate ends before any arrow offset.
		''' </summary>
		Public Sub ReturnDrawCoordinates(ByRef MyN As Integer, ByRef H As Helical_Pile, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal MyPen As Pen, ByRef P1 As PointF, ByRef P2 As PointF)


			Dim ScaleX As Double = MyG.ScaleX
			Dim ScaleY As Double = MyG.ScaleY
			Dim rx = 0.5 * ScaleY * Pitch * MyI.ConvDX * Math.Cos(H.Angle * Math.PI / 180) + 0.5 * ScaleX * D * MyI.ConvDX * Math.Sin(H.Angle * Math.PI / 180)
			Dim ry = 0.5 * ScaleY * Pitch * MyI.ConvDX * Math.Sin(H.Angle * Math.PI / 180) + 0.5 * ScaleX * D * MyI.ConvDX * Math.Cos(H.Angle * Math.PI / 180)
			Dim rhel = Math.Max(2, ScaleX * T * MyI.ConvDX)
			Dim X1, Y1 As Integer
			X1 = (Xo + (X - MyI.Left) * ScaleX)
			Y1 = (Yo + (MyI.Top - Z) * ScaleY)
			Dim x2 = X1 - rx
			Dim y2 = Y1 - ry
			Dim x3 = X1 + rx
			Dim y3 = Y1 + ry
			P1.X = x2
			P1.Y = y2
			P2.X = x3
			P2.Y = y3
		End Sub

		Public Function ReturnNetPastPressure(ByRef MyN As Integer) As Double

			' Net past pressure is max(OCR - 1, 0) * V_SVE * Ah. OCR 3, V_SVE 50 and Ah 0.5 give 2
			' * 50 * 0.5 = 50. An OCR of 1 or less gives 0.
			Return Math.Max(MySL(MyN).OCR - 1, 0) * V_SVE(MyN) * Ah

		End Function
	End Class

	''' <summary>
	''' describes a Torque shear pile
	''' </summary>
	''' <remarks></remarks>
	Partial Public Class Helical_Anchor
		Public Name As String
		Public MAN As String
		Public TEL As String
		Public WEB As String
		Public Dp As Double 'diameter of the pile shaft
		Public Tp As Double 'thickness of the pile shaft in diameter
		Public A As Double 'cross section area
		Public I As Double 'moment of inertia
		Public Sxx, Zxx, Sxy As Double 'AISC properties
		Public r As Double ''radius of gyration
		Public J As Double  'polar moment of inertia
		Public Ty As Double 'torque available at 5% strain (yielding torque)
		Public Tplastic As Double 'torque present a plastic condition (i.e., very large deformation)
		Public UseDifferentPlates As Boolean
		Public MyPlates() As Helical_Plate 'it is assumed that plates are spaced equally
		Public Nhelix As Integer 'number of plates (if MyPlates is not used) if MyPlates is used, then this is not used
		Public InitialOffset As Double 'the distance from the tip of the helix to the first plate or to the valvstep (if any)
		Public Fy As Double 'steel yeld strength
		Public Fu As Double  'steel ultimate strength 
		Public E As Double 'Young modulus  
		Public QuT As Double 'ultimate tip capacity at 25mm penetration
		Public Qshaft As Double 'ultimate shaft capacity
		Public kT As Double 'proportionality factor (depending on soil and pile characteristics) that gives the linear increase of unit skin friction with torque
		Public TorqueRating As Double 'Torque Rating as defined by the commercial producteur, needed to check for performances
		Public SectionType As Integer
		Public Fc As Double 'concrete compressive strength for concre5te piles only
		Public Ec As Double 'Concrete young modulus
		Public HasMechanicalConnection As Boolean
		Public QyMechanical As Double 'capacity of the mechanical connection
		Public PerimeterUser As Double
		Public HasExternalPipe As Boolean 'pipe to be driven with the ss element section
		Public ExternalPipe As Pipe_Properties
		'--------Section type------------------------
		Public Const SectionType_PIPE As Integer = 0
		Public Const SectionType_SS As Integer = 1 'Simple solution https://www.hubbell.com/simplesolution/en/Products/Rebar-Installation/Augered-Foundation-Rebar-Cages
		Public Const SectionType_HollowSquare = 2
		Public HelicalPlateConfigs As New System.Collections.Generic.List(Of HelicalPlateConfiguration)
		Public PlateShape As Integer = 0
		Public HasExternalRC As Boolean = False  'the RC section needs help
		Public RC As New MOD_ConcreteSections.ConcreteSection(1)
		Public DetailedSection As New MOD_ConcreteDetailSection.ConcreteDetailedSection()
		Public DetailedSectionYY As New MOD_ConcreteDetailSection.ConcreteDetailedSection()
		Public HasFins As Boolean
		Public MyFin As New MOD_PileFins.PileFinArrangement

		Public Sub New()
			Name = "Helical"
			MAN = " "
			TEL = " "
			WEB = " "
			Dp = 2.375
			Tp = 0.5
			SectionType = SectionType_PIPE
			' One plate slot always exists, so GetUpperBound on MyPlates works on a new instance.
			ReDim MyPlates(0)
			UseDifferentPlates = False
			Fy = 60.0
			QuT = 40.0
			Qshaft = 50.0 'in steel t/m2
			kT = 10.0 't m/m.m , this value is just a place holder for the user help
			TorqueRating = 4.0 't m
			HasMechanicalConnection = False
			QyMechanical = 0.0
			' Set from the default Dp only. Changing Dp later does not update it.
			PerimeterUser = Dp * Math.PI

			' default datas for a typical simple cast in place with flight auger CIDH
			RC = New MOD_ConcreteSections.ConcreteSection(1)
			RC.H = 24
			RC.A = Math.PI * RC.H ^ 2 / 4
			RC.Ixx = PipeI(RC.H, RC.H / 2, 4)
			RC.Name = "CIDH"
			RC.ConcMatIndex = 0
			RC.RebarMatIndex = 0
			RC.nLbot = 6
			RC.nLtop = 6
			RC.Type = MOD_ConcreteSections.EnumSectionType.Circular
		End Sub
		Public Function GetNumberOfPlates() As Integer
			If UseDifferentPlates Then
				Return MyPlates.GetUpperBound(0) + 1
			Else
				'it is assumed that plates are spaced equally
				Return Nhelix
			End If
		End Function
		Public Function NumberOfHelixPlatesZeroBased() As Integer
			If UseDifferentPlates Then
				Return MyPlates.Count - 1
			Else
				'it is assumed that plates are spaced equally
				Return Nhelix - 1
			End If
		End Function

		Public Function GetSteelBeamForFEM() As MOD_SteelBeams.SteelBeam
			GetSteelBeamForFEM = New MOD_SteelBeams.SteelBeam
			If SectionType = SectionType_PIPE Then
				GetSteelBeamForFEM.Type = 1
				GetSteelBeamForFEM.D = Dp
			ElseIf SectionType = SectionType_SS Then
				GetSteelBeamForFEM.Type = 6
				GetSteelBeamForFEM.D = Dp
			ElseIf SectionType = SectionType_HollowSquare Then
				GetSteelBeamForFEM.Type = 6
				GetSteelBeamForFEM.D = Dp
			End If
		End Function

		Public Function Copy(ByVal H1 As Helical_Anchor, ByRef H2 As Helical_Anchor)
			H2.Name = H1.Name
			H2.MAN = H1.MAN
			H2.TEL = H1.TEL
			H2.WEB = H1.WEB
			H2.Dp = H1.Dp
			H2.Tp = H1.Tp
			H2.A = H1.A
			H2.I = H1.I
			H2.Sxx = H1.Sxx
			H2.Sxy = H1.Sxy
			H2.Zxx = H1.Zxx
			H2.r = H1.r
			H2.J = H1.J
			H2.Ty = H1.Ty
			H2.Tplastic = H1.Tplastic
			H2.UseDifferentPlates = H1.UseDifferentPlates
			H2.Nhelix = H1.Nhelix
			H2.InitialOffset = H1.InitialOffset
			H2.Fy = H1.Fy
			H2.Fu = H1.Fu
			H2.E = H1.E
			H2.QuT = H1.QuT
			H2.Qshaft = H1.Qshaft
			H2.kT = H1.kT
			H2.TorqueRating = H1.TorqueRating
			H2.SectionType = H1.SectionType
			H2.Fc = H1.Fc
			H2.Ec = H1.Ec
			H2.HasMechanicalConnection = H1.HasMechanicalConnection
			H2.QyMechanical = H1.QyMechanical
			H2.PerimeterUser = H1.PerimeterUser
			H2.HasExternalPipe = H1.HasExternalPipe
			H2.ExternalPipe = H1.ExternalPipe
			H2.PlateShape = H1.PlateShape

			Dim i As Integer
			' H2.MyPlates is resized to H1's size. Every slot is then replaced with a new plate,
			' so no plate objects are shared.
			ReDim Preserve H2.MyPlates(H1.MyPlates.GetUpperBound(0))
			For i = 0 To H1.MyPlates.GetUpperBound(0)
				H2.MyPlates(i) = New Helical_Plate
				H1.MyPlates(i).CopyTo(H2.MyPlates(i))
			Next
			' The configuration list is cleared and rebuilt, so H2 ends with exactly H1's entries.
			H2.HelicalPlateConfigs.Clear()
			If H1.HelicalPlateConfigs.Count > 0 Then
				For i = 0 To H1.HelicalPlateConfigs.Count - 1
					Dim m As New HelicalPlateConfiguration(GeneralInfo().unitSystem)
					H1.HelicalPlateConfigs(i).CopyTo(m)
					H2.HelicalPlateConfigs.Add(m)
				Next
			End If
			H2.HasExternalRC = H1.HasExternalRC

			' RC is copied into H2's existing RC object.
			H1.RC.Copy(H2.RC)
			H2.HasFins = H1.HasFins
			H2.MyFin = H1.MyFin.Clone

		End Function
		Public Shared Function Copy(ByRef H1() As Helical_Anchor, ByRef H2() As Helical_Anchor)
			Try
				' A Nothing source array gives a Nothing target.
				If H1 Is Nothing Then H2 = Nothing : Exit Function
				Dim M As Integer
				M = H1.GetUpperBound(0)
				ReDim H2(M)
				Dim i As Integer
				For i = 0 To M
					H2(i) = New Helical_Anchor
					' Any exception is swallowed by the Catch below, which can leave H2 partly
					' filled.
					H1(i).Copy(H1(i), H2(i))
				Next
			Catch ex As Exception
			End Try
		End Function
		Public Function AdjustPlateSTR_ForCorrosionLoss(ByRef myN As Integer, ByRef H As HelicalPileResults, ByRef HPL As Helical_Plate) As Double
			'Adjust the  strength of the plate considering the corrosion lost
			AdjustPlateSTR_ForCorrosionLoss = 1
			' The strength factor is the remaining thickness over the original thickness. Th 0.5
			' with a loss of 0.1 gives 0.8. With no loss the factor stays 1.
			If H.TlossSteel(myN) > 0 Then AdjustPlateSTR_ForCorrosionLoss = (HPL.Th - H.TlossSteel(myN)) / HPL.Th

			' A loss equal to or larger than the plate thickness gives 0, never a negative factor.
			AdjustPlateSTR_ForCorrosionLoss = Math.Max(AdjustPlateSTR_ForCorrosionLoss, 0)
		End Function
		Public Function Estimate_Kt(ByRef Dshaft As Double, ByRef MyU As Integer) As Double
			'estimate the Kt of a screw pile from an empirical correlation with the shaft diameter
			Dim Ds As Double = Dshaft
			Dim F As Double = 1
			' MyU = 1 needs no conversion. Other systems rescale the diameter to the units of
			' UnitConvert(0), and F divides the result by the length ratio.
			If MyU <> 1 Then Ds = Ds * UnitConvert(0).Dx / UnitConvert(MyU - 1).Dx : F = UnitConvert(0).L / UnitConvert(MyU - 1).L
			' Ds = 100 gives 16.243 * 100^-0.561, about 1.23.
			Return 16.243 * ((Ds ^ (-0.561))) * (1 / F) 'correction for the fact that the previous equation was derived using SI units
		End Function
		Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
			' Values are multiplied in place, so each call converts again. ExternalPipe must be
			' set even when HasExternalPipe is False.
			Dp *= U.Dx
			Tp *= U.Dx
			A *= U.A
			Me.I *= U.I
			Sxx *= U.Sx
			Sxy *= U.Sx
			Zxx *= U.Sx
			r *= U.Dx
			J *= U.I
			Ty *= U.M
			Tplastic *= U.M
			InitialOffset *= U.L
			Fy *= U.fc
			Fu *= U.fc
			Fc *= U.fc
			QuT *= U.F
			Qshaft *= U.F
			QyMechanical *= U.F
			E *= U.E
			Ec *= U.E
			' kT is per unit length, so it is divided by the length factor.
			kT *= 1 / U.L
			TorqueRating *= U.M
			PerimeterUser *= U.Dx
			ExternalPipe.Dp *= U.Dx
			ExternalPipe.Tp *= U.Dx
			ExternalPipe.A *= U.A
			ExternalPipe.I *= U.I
			ExternalPipe.Sxx *= U.Sx
			ExternalPipe.Zxx *= U.Sx
			ExternalPipe.r *= U.Dx
			ExternalPipe.J *= U.I
			If DoRound Then
				Dp = Math.Round(Dp, U.rDx)
				Tp = Math.Round(Tp, U.rDx)
				A = Math.Round(A, U.rA)
				' The moments of inertia keep 3 more decimals than U.rI.
				Me.I = Math.Round(Me.I, U.rI + 3)
				Sxx = Math.Round(Sxx, U.rSx)
				Sxy = Math.Round(Sxy, U.rSx)
				Zxx = Math.Round(Zxx, U.rSx)
				r = Math.Round(r, U.rDx)
				J = Math.Round(J, U.rI + 3)
				Ty = Math.Round(Ty, U.rM)
				Tplastic = Math.Round(Tplastic, U.rM)
				InitialOffset = Math.Round(InitialOffset, U.rL)
				Fy = Math.Round(Fy, U.rfc)
				Fc = Math.Round(Fc, U.rfc)
				Fu = Math.Round(Fu, U.rfc)
				QuT = Math.Round(QuT, U.rF)
				Qshaft = Math.Round(Qshaft, U.rF)
				QyMechanical = Math.Round(QyMechanical, U.rF)
				E = Math.Round(E, U.rfc)
				Ec = Math.Round(Ec, U.rfc)
				TorqueRating = Math.Round(TorqueRating, U.rF)
				PerimeterUser = Math.Round(PerimeterUser, U.rDx)
				ExternalPipe.Dp = Math.Round(ExternalPipe.Dp, U.rDx)
				ExternalPipe.Tp = Math.Round(ExternalPipe.Tp, U.rDx)
				ExternalPipe.A = Math.Round(ExternalPipe.A, U.rA)
				ExternalPipe.I = Math.Round(ExternalPipe.I, U.rI)
				ExternalPipe.Sxx = Math.Round(ExternalPipe.Sxx, U.rSx)
				ExternalPipe.Zxx = Math.Round(ExternalPipe.Zxx, U.rSx)
				ExternalPipe.r = Math.Round(ExternalPipe.r, U.rDx)
				ExternalPipe.J = Math.Round(ExternalPipe.J, U.rI)
			End If
			Dim i As Integer
			For i = 0 To MyPlates.GetUpperBound(0)
				MyPlates(i).ModifyUnits(U, DoRound)
			Next
			If HelicalPlateConfigs.Count > 0 Then
				For i = 0 To HelicalPlateConfigs.Count - 1
					HelicalPlateConfigs(i).ModifyUnits(U, DoRound, Project3D.GeneralInfo.unitSystem)
				Next
			End If
			If MyFin IsNot Nothing Then
				' Only the fin start length is converted here.
				MyFin.LSTART *= U.L
				If DoRound Then
					MyFin.LSTART = Math.Round(MyFin.LSTART, U.rL)
				End If
			End If
		End Sub
		''' <summary>
		''' Appends the pile indices of every section that uses helical piles to Iused. Existing
		''' entries are kept. Duplicates and -1 entries are removed only when at least one helical
		''' pile was found.
		''' </summary>
		Public Function UsedHelicals(ByRef DS() As MOD_DesignSection.DesignSection, ByRef Iused() As Integer) As Boolean
			Dim lastDim As Integer = DS.GetUpperBound(0)
			Dim i As Integer
			Dim isused As Boolean
			For i = 0 To DS.GetUpperBound(0)
				If UsedHelicals(DS(i), Iused) Then
					isused = True
				End If
			Next
			If isused Then
				Array_removeDuplicates(Iused)
				' Runs backwards so removing an item does not shift entries that are still to be
				' checked.
				For i = Iused.GetUpperBound(0) To 0 Step -1
					If Iused(i) = -1 Then
						Array_RemoveItem(Iused, i)
					End If
				Next
			End If
			Return isused
		End Function
		Public Function UsedHelicals(ByRef DS As MOD_DesignSection.DesignSection, ByRef Iused() As Integer) As Boolean
			Dim NSTR As Double
			' A section without pile supports returns False.
			If DS.PileSupports Is Nothing Then NSTR = 0 : Exit Function
			Dim M As Integer
			If Iused Is Nothing Then M = -1 Else M = Iused.GetUpperBound(0)
			Dim i As Integer
			For i = 0 To DS.PileSupports.Count - 1
				' Only piles of Type 0 flagged as helical are counted. Iused grows by one per
				' match, and repeats are allowed at this stage.
				If DS.PileSupports(i).MyPile.Type = 0 And DS.PileSupports(i).IsHelical Then
					M += 1
					ReDim Preserve Iused(M)
					Iused(M) = DS.PileSupports(i).MyPile.Index
					NSTR = -1
				End If
			Next
			Return (NSTR <> 0)
		End Function
	End Class


End Module
