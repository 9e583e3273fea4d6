' Builds trial sliding surfaces for the active/passive search in several shapes: a circular arc, a
' straight wedge, a two-segment bilinear line, and a composite line-plus-arc. Each generator
' spaces points evenly between XL and XR and reads ground elevations there. It puts one end on the
' ground and the other at PTbase.Y, choosing which end by the sign of the side argument. It then
' shapes the interior points, keeps them below ground, optionally passes them through
' TensionCrack_AdjustSurface, and builds S with GenerateFromXYvalues. The wrapper functions
' prepare the ground polyline and delegate, and the last function keeps a new automatic surface
' only if its horizontal force beats an existing value.
Imports HelixPile.ModBorings
Imports HelixPile.MODgraphs
Imports HelixPile.MODsingle
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MODsoils
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Striation
Imports HelixPile.MOD_3D_Project
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_SVE
Imports HelixPile.MOD_SlopeStabl
Imports HelixPile.Mod_Statnam
Imports HelixPile.Mod_GlobalSettings
Imports System.Runtime.InteropServices
Partial Module MOD_SlopeActivePassive
	Partial Public Class CriticalFailureSearch
		Inherits SlidingSurface
		''' <summary>
		''' Produces a circular-arc trial surface through nP+1 points, returning True once S is
		''' built; any runtime error jumps to ErrorHandler and leaves the result False.
		''' </summary>
		Function GenerateReasonableTrialSurface(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef S As SurfaceLine, ByRef nP As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep) As Boolean
			Dim Xground(), Zground() As Double
			On Error GoTo ErrorHandler
			GenerateReasonableTrialSurface = False
			Dim XtempS(nP), z3(nP) As Double
			'Define XY points of the sliding surface
			S = New SurfaceLine
			' The ground polyline loaded into Xground/Zground here is what the
			' segment-intersection checks below test against.
			S.SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
			Dim Ygsurf(nP) As Object
			' increment1 holds the spacing for reference; the loop recomputes each X from XL so
			' rounding does not accumulate, and XtempS(nP) is set to XR exactly.
			Dim increment1 As Double = (XR - XL) / nP
			XtempS(0) = XL
			Dim i As Integer
			For i = 1 To nP - 1
				XtempS(i) = XtempS(0) + i * (XR - XL) / nP
			Next i
			XtempS(nP) = XR
			For i = 0 To nP
				Ygsurf(i) = Y_SurfaceGeneral(MyN, XtempS(i), DS, P3)
			Next i
			' DR_Side <= 0 starts the surface on the ground at XL and ends it at the base point;
			' otherwise it starts at the base elevation and exits the ground at XR.
			If DR_Side <= 0 Then
				'Case of right side kickout
				z3(0) = Ygsurf(0)
				z3(nP) = PTbase.Y
			Else
				z3(0) = PTbase.Y
				z3(nP) = Ygsurf(nP)
			End If
			'Model the middle point as the side of a circle
			Dim R As Double = Math.Max(z3(0), z3(nP)) + 0.25 * Math.Abs(z3(0) - z3(nP))
			' circleX comes from requiring equal distance from (circleX, R) to both end points;
			' e.g. XL=0, XR=10, z3(0)=10, z3(nP)=0 gives R=12.5, circleX=(100-(-150))/20=12.5, and
			' circleR=sqrt(12.5²+2.5²)≈12.75.
			Dim circleX As Double = ((XR ^ 2 - 2 * R * z3(nP) + z3(nP) ^ 2) - (XL ^ 2 - 2 * R * z3(0) + z3(0) ^ 2)) /
									(2 * (XR - XL))
			Dim circleR As Double = Math.Sqrt((circleX - XL) ^ 2 + (R - z3(0)) ^ 2)
			Dim temp As Double = Math.Abs(CDbl(Ygsurf(nP) - Ygsurf(0)))
			' Taking R minus the square root gives the lower arc; with the example above, x=10
			' gives 12.5-sqrt(162.5-6.25)=0, reproducing the right end.
			For i = 1 To nP - 1
				z3(i) = R - Math.Sqrt(circleR ^ 2 - (XtempS(i) - circleX) ^ 2)
			Next
			'Now push the middle points below the ground surface
			temp = Math.Max(5, temp)
			For i = 1 To nP - 1
				Do While z3(i) >= Ygsurf(i)
					z3(i) = Ygsurf(i) - temp / nP
				Loop
			Next
			Dim Xinter, Yinter As Double
			' Only segments between interior points (1 to nP-1) are tested; while one crosses the
			' ground, its left point is lowered by temp/nP until the crossing disappears.
			For i = 2 To nP - 1
				Do While Path_Segment_Intersect_Array(Xground, Zground, XtempS(i - 1), z3(i - 1), XtempS(i), z3(i),
														  Xinter, Yinter)
					z3(i - 1) = z3(i - 1) - temp / nP
				Loop
			Next

			'Adjust to allow tension crack to develop on active side if applicable
			If OptAllowTensionCrack Then
				' Called after all ground corrections so that whatever it does to XtempS and z3
				' reaches the final surface.
				Call TensionCrack_AdjustSurface(XtempS, z3, DS, tempUserCode, MyB, MyN, MySoils, SLS, DR_Side,
												  DS.UseCustomLineMode, False, P3)
			End If
			' The point arrays are only turned into the SurfaceLine here; earlier failures never
			' produce a partial surface from them.
			S.GenerateFromXYvalues(XtempS, z3, False, 0.0, 0.0)
			GenerateReasonableTrialSurface = True

ErrorHandler:
		End Function
		''' <summary>
		''' Builds a straight wedge trial via GenerateReasonableTrialSurfaceWedge, then reports
		''' False if the resulting surface is cut by the ground polyline.
		''' </summary>
		Function GenerateReasonableTrialCustomSurfacePassiveWedge(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double,
														   ByRef S As SurfaceLine, ByRef nP As Integer, ByRef My_Side As Integer, ByRef tempUserCode As General_SoilCode,
														   ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean,
														   ByRef P3 As Project3D_Deep) As Boolean
			Dim Xground(), Zground() As Double
			On Error GoTo ErrorHandler
			GenerateReasonableTrialCustomSurfacePassiveWedge = False
			'Define XY points of the sliding surface
			S = New SurfaceLine
			' The ground arrays filled here feed the intersection test after the wedge is built,
			' since the wedge routine creates its own new S.
			S.SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
			'Use the wedge surface
			GenerateReasonableTrialCustomSurfacePassiveWedge = GenerateReasonableTrialSurfaceWedge(MyN, DS, XL, XR, S, nP, My_Side, tempUserCode, MyB, MySoils, SLS, OptAllowTensionCrack, P3)
			'Now make sure the surface is not cut by the ground
			If SlidingSurface.SlidingSurfaceIntersectedByGround(S, Xground, Zground) Then
				' A wedge whose interior points sit below ground can still cross a ridge between
				' points, so this check can reject a surface the wedge routine accepted.
				GenerateReasonableTrialCustomSurfacePassiveWedge = False
			End If

ErrorHandler:
		End Function
		''' <summary>
		''' Places the interior points on the straight chord between the two ends, pushing any point
		''' at or above ground to dx/10 below it.
		''' </summary>
		Function GenerateReasonableTrialSurfaceWedge(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef S As SurfaceLine, ByRef nP As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep) As Boolean
			On Error GoTo ErrorHandler
			GenerateReasonableTrialSurfaceWedge = False
			Dim XtempS(nP), z3(nP) As Double
			'Define XY points of the sliding surface
			S = New SurfaceLine
			' No ground arrays are requested here, because this routine does no
			' segment-intersection test.
			S.SetGroundSurfaceArray(MyN, DS, Nothing, Nothing, True)
			Dim Ygsurf(nP) As Object
			Dim increment1 As Double = (XR - XL) / nP
			XtempS(0) = XL
			Dim i As Integer
			For i = 1 To nP - 1
				XtempS(i) = XtempS(0) + i * (XR - XL) / nP
			Next i
			XtempS(nP) = XR
			For i = 0 To nP
				Ygsurf(i) = Y_SurfaceGeneral(MyN, XtempS(i), DS, P3)
			Next i
			If DR_Side <= 0 Then
				'Case of right side kickout
				z3(0) = Ygsurf(0)
				z3(nP) = PTbase.Y
			Else
				z3(0) = PTbase.Y
				z3(nP) = Ygsurf(nP)
			End If
			' Slope of the end-to-end chord; e.g. XL=0, XR=20, z3(0)=10, z3(nP)=0 gives m=-0.5 and
			' dx=20.
			Dim m As Double = (z3(nP) - z3(0)) / (XtempS(nP) - XtempS(0))
			Dim dx As Double = XtempS(nP) - XtempS(0)
			For i = 1 To nP - 1
				XtempS(i) = XtempS(0) + dx * i / nP
				z3(i) = z3(0) + m * (XtempS(i) - XtempS(0))
				' With dx=20 a point above ground is reset to 2 below the ground at that X, which
				' makes the surface no longer straight there.
				If z3(i) >= Ygsurf(i) Then
					z3(i) = Ygsurf(i) - dx / 10
				End If
			Next
			S.GenerateFromXYvalues(XtempS, z3, False, 0.0, 0.0)
			GenerateReasonableTrialSurfaceWedge = True

ErrorHandler:
		End Function
		''' <summary>
		''' Builds a three-point bilinear surface whose middle vertex is set by Xratio and Yratio,
		''' and returns True on every path that reaches GenerateFromXYvalues.
		''' </summary>
		Function GenerateReasonableTrialSurfaceActiveBilinear(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef Xratio As Double, ByRef Yratio As Double, ByRef S As SurfaceLine, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep) As Boolean
			Dim Xground(), Zground() As Double
			Dim Xtest, Ytest As Double
			On Error GoTo ErrorHandler
			GenerateReasonableTrialSurfaceActiveBilinear = False
			' nP is fixed at 2, so XtempS and z3 hold exactly the two ends and one break point.
			Dim nP As Integer = 2
			Dim XtempS(nP), z3(nP) As Double
			S = New SurfaceLine
			S.SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
			Dim Ygsurf(nP) As Object
			XtempS(0) = XL
			Ygsurf(0) = Y_SurfaceGeneral(MyN, XtempS(0), DS, P3)
			XtempS(nP) = XR
			Ygsurf(nP) = Y_SurfaceGeneral(MyN, XtempS(nP), DS, P3)
			If DR_Side <= 0 Then
				'Case of right side kickout
				z3(0) = Ygsurf(0)
				z3(nP) = PTbase.Y
				' For right-side kickout the break rises from the base by (1-Yratio) of the ground
				' height at XR; e.g. base 0, ground 10, Yratio 0.8 gives z3(1)=2, and Xratio 0.5
				' on XL=0, XR=10 gives XtempS(1)=5.
				z3(1) = z3(nP) + (Ygsurf(nP) - z3(nP)) * (1 - Yratio)
				XtempS(1) = XtempS(nP) - (XR - XL) * Xratio
			Else
				z3(0) = PTbase.Y
				z3(nP) = Ygsurf(nP)
				' Mirror of the other case: the break sits above the left-end base elevation and
				' is measured from XL.
				z3(1) = z3(0) + (Ygsurf(0) - z3(0)) * (1 - Yratio)
				XtempS(1) = XtempS(0) + (XR - XL) * Xratio
			End If
			Dim j1, j2 As Integer
			'Now test the intersection point
			j1 = 0
			j2 = 1
			' The first segment is accepted without tension-crack adjustment when the reported
			' ground intersection lies at its own start X, compared to six decimals.
			If Path_Segment_Intersect_Array(Xground, Zground, XtempS(j1), z3(j1), XtempS(j2), z3(j2), Xtest,
										Ytest) AndAlso Math.Round(Xtest, 6) = Math.Round(XtempS(0), 6) Then
				GenerateReasonableTrialSurfaceActiveBilinear = True
				S.GenerateFromXYvalues(XtempS, z3, False, 0.0, 0.0)
			Else
				j1 = 1
				j2 = 2
				' Likewise the second segment is accepted as-is when the reported intersection
				' lies at its end X.
				If Path_Segment_Intersect_Array(Xground, Zground, XtempS(j1), z3(j1), XtempS(j2), z3(j2), Xtest,
											Ytest) AndAlso Math.Round(Xtest, 6) = Math.Round(XtempS(2), 6) Then
					GenerateReasonableTrialSurfaceActiveBilinear = True
					S.GenerateFromXYvalues(XtempS, z3, False, 0.0, 0.0)
				Else
					' Only when neither simple case holds is the tension-crack adjustment applied,
					' and the surface is still built and reported as True.
					If OptAllowTensionCrack Then
						Call TensionCrack_AdjustSurface(XtempS, z3, DS, tempUserCode, MyB, MyN, MySoils, SLS, DR_Side,
														  DS.UseCustomLineMode, False, P3)
					End If
					S.GenerateFromXYvalues(XtempS, z3, False, 0.0, 0.0)
					GenerateReasonableTrialSurfaceActiveBilinear = True
				End If
			End If

ErrorHandler:
		End Function
		''' <summary>
		''' Builds the ground polyline and delegates to GenerateReasonableTrialCompositeSurfaceCore,
		''' which creates its own S; linearFraction defaults to 0.7.
		''' </summary>
		Function GenerateReasonableTrialCompositeSurface(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef S As SurfaceLine, ByRef nP As Integer, ByRef My_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep,
														   Optional ByRef linearFraction As Double = 0.7) As Boolean
			Dim Xground(), Zground() As Double
			On Error GoTo ErrorHandler
			GenerateReasonableTrialCompositeSurface = False
			S = New SurfaceLine
			S.SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
			GenerateReasonableTrialCompositeSurface = GenerateReasonableTrialCompositeSurfaceCore(MyN, DS, XL, XR, S,
																						  nP, My_Side, tempUserCode,
																						  MyB, MySoils,
																						  SLS, OptAllowTensionCrack,
																						  P3, linearFraction)
ErrorHandler:
		End Function
		''' <summary>
		''' Like the circular generator, but the first linearside interior points lie on a straight
		''' line that meets the arc, so the surface is straight near XL and curved near XR.
		''' </summary>
		Function GenerateReasonableTrialCompositeSurfaceCore(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef S As SurfaceLine, ByRef nP As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep,
														   Optional ByRef linearFraction As Double = 0.7) As Boolean
			Dim Xground(), Zground() As Double
			On Error GoTo ErrorHandler
			GenerateReasonableTrialCompositeSurfaceCore = False
			Dim XtempS(nP), z3(nP) As Double
			'Define XY points of the sliding surface
			S = New SurfaceLine
			S.SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
			Dim Ygsurf(nP) As Object
			Dim increment1 As Double = (XR - XL) / nP
			XtempS(0) = XL
			Dim i As Integer
			For i = 1 To nP - 1
				XtempS(i) = XtempS(0) + i * (XR - XL) / nP
			Next i
			XtempS(nP) = XR
			For i = 0 To nP
				Ygsurf(i) = Y_SurfaceGeneral(MyN, XtempS(i), DS, P3)
			Next i
			If DR_Side <= 0 Then
				'Case of right side kickout
				z3(0) = Ygsurf(0)
				z3(nP) = PTbase.Y
			Else
				z3(0) = PTbase.Y
				z3(nP) = Ygsurf(nP)
			End If
			'Model the middle point as the side of a circle
			Dim R As Double = Math.Max(z3(0), z3(nP)) + 0.25 * Math.Abs(z3(0) - z3(nP))
			Dim circleX As Double = ((XR ^ 2 - 2 * R * z3(nP) + z3(nP) ^ 2) - (XL ^ 2 - 2 * R * z3(0) + z3(0) ^ 2)) /
									(2 * (XR - XL))
			Dim circleR As Double = Math.Sqrt((circleX - XL) ^ 2 + (R - z3(0)) ^ 2)
			' CInt rounds half to even, so nP=10 gives 7, but nP=5 with 0.7 gives 3.5 rounded to
			' 4; the clamp then keeps the value between 1 and nP-1.
			Dim linearside As Integer = CInt(nP * linearFraction)
			linearside = Math.Max(1, Math.Min(linearside, nP - 1))
			Dim LinearZ As Double
			' This fails only when nP is 1, where no interior points exist and LinearZ falls back
			' to the mean end height.
			If linearside > 0 And linearside < nP Then
				' LinearZ is the arc height at the junction, so the straight part ends exactly on
				' the circle.
				LinearZ = R - Math.Sqrt(circleR ^ 2 - (XtempS(linearside) - circleX) ^ 2)
			Else
				LinearZ = (z3(0) + z3(nP)) / 2
			End If
			Dim temp As Double = Math.Abs(CDbl(Ygsurf(nP) - Ygsurf(0)))
			Dim lineFraction As Double
			For i = 1 To nP - 1
				If i <= linearside Then
					' Fraction along the straight part measured in point counts; e.g. linearside=7
					' puts point 3 at 3/7 of the way from z3(0) to LinearZ.
					lineFraction = i / linearside
					z3(i) = z3(0) + lineFraction * (LinearZ - z3(0))
				Else
					z3(i) = R - Math.Sqrt(circleR ^ 2 - (XtempS(i) - circleX) ^ 2)
				End If
			Next
			If linearside > 0 And linearside < nP Then
				z3(linearside) = LinearZ
			End If
			'Now push the middle points below the ground surface
			temp = Math.Max(5, temp)
			' The same below-ground push and intersection lowering as the circular generator,
			' applied after the line and arc are joined.
			For i = 1 To nP - 1
				Do While z3(i) >= Ygsurf(i)
					z3(i) = Ygsurf(i) - temp / nP
				Loop
			Next
			Dim Xinter, Yinter As Double
			For i = 2 To nP - 1
				Do While Path_Segment_Intersect_Array(Xground, Zground, XtempS(i - 1), z3(i - 1), XtempS(i), z3(i),
														  Xinter, Yinter)
					z3(i - 1) = z3(i - 1) - temp / nP
				Loop
			Next
			'Adjust to allow tension crack to develop on the active side if applicable
			If OptAllowTensionCrack Then
				Call TensionCrack_AdjustSurface(XtempS, z3, DS, tempUserCode, MyB, MyN, MySoils, SLS, DR_Side,
												  DS.UseCustomLineMode, False, P3)
			End If
			S.GenerateFromXYvalues(XtempS, z3, False, 0.0, 0.0)
			GenerateReasonableTrialCompositeSurfaceCore = True

ErrorHandler:
		End Function
		''' <summary>
		''' Finds where CustomSL2 crosses the ground between its own points, lets the surface adjust
		''' itself for those points, then resizes the caller's step arrays to the new point count.
		''' </summary>
		Function ExamineSurfaceInteresections(ByRef CustomSL2 As SurfaceLine, ByRef Xground() As Double,
												ByRef Zground() As Double, ByRef nP1 As Integer, ByRef DXi() As Double,
												ByRef DYi() As Double, ByRef RS_Side As Integer, ByRef iP As Integer) As Object
			Dim IPTs As New List(Of Dpoint)
			Dim LineIndex As New List(Of Integer)
			IPTs = CustomSL2.InternalPointsIntersect(Xground, Zground, LineIndex)
			If IPTs.Count > 0 Then
				' The adjustment can change the number of points in CustomSL2.PT, so every
				' size-dependent value is refreshed afterwards.
				CustomSL2.AdjustLineForInternalIntersectionPoints(IPTs, LineIndex, RS_Side, DXi, DYi)
				nP1 = CustomSL2.PT.GetUpperBound(0)
				' iP is clamped into 0..nP1 so a caller's index into the resized arrays stays in
				' range.
				iP = Math.Max(iP, 0)
				iP = Math.Min(iP, nP1)
				' ReDim Preserve keeps the existing DXi/DYi entries, truncating or zero-padding to
				' nP1+1 elements; results reach the caller through the ByRef arguments.
				ReDim Preserve DXi(nP1)
				ReDim Preserve DYi(nP1)
			End If
		End Function
		''' <summary>
		''' Generates a fresh automatic trial between xsl1 and xsr1 and replaces CustomSL1 with it
		''' only when its horizontal force exceeds tempFS1.
		''' </summary>
		Function ExamineSlidingSurfaceToExistingAutoActive(ByRef MyN As Integer, ByRef tempFS1 As Double,
															 ByRef CustomSL1 As SurfaceLine,
															 ByRef xsl1 As Double, ByRef xsr1 As Double,
															 ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode,
															 ByRef DR_Side As Integer, ByRef MyB As Boring,
															 ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch,
															 ByRef Windex As Integer, ByRef UserSoilCase1 As Integer,
															 ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double,
															 ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean,
															 ByRef y3Dmin As Double, ByRef y3Dmax As Double,
															 ByRef SLPt As SlopePoint,
															 ByRef rc As Double, ByRef PwedgeLT As Dpoint,
															 ByRef PwedgeRT As Dpoint, ByRef AngleACT As Double,
															 ByRef AnglePAS As Double, ByRef NailsAreIntersectedB As Boolean,
															 ByRef RPTL As Dpoint, ByRef UseRPTL As Boolean,
															 ByRef ForceIsOnLeftB As Boolean, ByRef tempFX2 As Double,
															 ByRef OptUseEQK As Boolean, ByRef OptUseBilinearInitial As Boolean,
															 ByRef OptIncludeWaterOnSidesB As Boolean, ByRef OptIs3D As Boolean, ByRef MyWidth3D As Double,
															 ByRef P3 As Project3D_Deep) As Boolean
			ExamineSlidingSurfaceToExistingAutoActive = False
			'Generate a failure surface
			Dim myS As New SurfaceLine
			Dim NewX As Double
			Dim tempFS2 As Double
			' The force calculation below is given the complement 1 - RC_Side rather than RC_Side
			' itself.
			Dim myRC_Side As Double = 1 - RC_Side
			tempFS2 = tempFS1
			'Generate a new auto surface and see if it gives a larger horizontal force

			Dim foundagoodtrial As Boolean = False
			' Either a custom trial or a bilinear one with Xratio 0.5 and Yratio 0.8 is used; both
			' are asked for without tension-crack adjustment.
			If Not OptUseBilinearInitial Then
				foundagoodtrial = GenerateReasonableTrialCustomSurface(MyN, DS, xsl1, xsr1, myS, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, False, P3)
			Else
				foundagoodtrial = GenerateReasonableTrialSurfaceActiveBilinear(MyN, DS, xsl1, xsr1, 0.5, 0.8, myS, DR_Side, tempUserCode, MyB, MySoils, SL, False, P3)
			End If

			If foundagoodtrial Then
				NewX = CustomSurface_HorizontalForce(ForceIsOnLeftB, True, 0.0, MyN, DS, tempUserCode, MyB, MySoils, SL,
													 SLPt, rc, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, myS,
													 UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, OptIncludeWaterOnSidesB, True, OptIs3D, MyWidth3D, UseSVE3DLimit, SVE3Dmax, myRC_Side, IncludeNailsInRes, P3)

				' tempFX2 receives the new force whether or not it wins, so the caller sees the
				' trial's value either way.
				tempFX2 = NewX
				' tempFS1 is the force to beat; equal values keep the existing surface and return
				' False.
				If NewX > tempFS2 Then
					ExamineSlidingSurfaceToExistingAutoActive = True
					' myS is passed to Copy together with CustomSL1 so the caller's surface can
					' take on the winning trial.
					myS.Copy(myS, CustomSL1)
				End If
			End If

		End Function

	End Class
End Module
