' Builds and edits the geometry of a design section and works out the stiffness of its supports.
' Inclined soil zones are laid as parallel dipping bands, from a start X to the right edge,
' between the ground surface and the project bottom. Tag lookups and the first-active-stage and
' date-to-stage queries read the section's lists and stage data. MoveDX shifts every horizontal
' coordinate the section holds by the same amount. The strut, raker, tieback and soil-nail methods
' turn section properties into EI or EA through one pipeline: material lookup, doubling, an
' out-of-plane cosine, a user percentage, division by spacing and unit factors.
Imports HelixPile.MOD_MeshMaker
Imports DeepEx.Ui
Imports MODGeometry
Imports MODGeometryTools
Imports MODGeotools
Imports Phreatic_Tools


Partial Module MOD_DesignSection
	Partial Public Class DesignSection
#Region "CurrentCalculationPhases"


#End Region





    ''' <summary>
    ''' ATTENTION: THE NEXT PROPERTY MUST BE DEFINED TO A character string INDEX array.ofa LIST 
    ''' FOR HANDLING ALL LOADS IN EACH STAGE
    ''' </summary>
    ''' <remarks></remarks>


    Public Sub GenerateInclinedSoilZones(ByRef thick As Double, ByRef angleDipDeg As Double,
                                         ByRef space1 As Double, ByRef SoilIndx1 As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        ' Ground elevation is read from the first wall's first stage only.
        Dim Yg As Double = Me.Staging(0).S(0).SurfaceL(0).Y
        Dim b2 As Double = Me.ProjectInfo.Bottom
        Dim angleDIP As Double = RAD(angleDipDeg)
        ' Shifts the start left by the horizontal run a dipping line needs to fall from ground to
        ' bottom, so the first band reaches the bottom at the left edge; e.g. Yg=10, bottom=-20,
        ' dip 45° gives X0 = Left-30.
        Dim X0 As Double = Me.ProjectInfo.Left - (Yg - b2) / Math.Abs(Math.Tan(angleDIP))
        GenerateInclinedSoilZones(thick, angleDipDeg, space1, SoilIndx1, P3, X0)
		
	End Sub

	Public Sub GenerateInclinedSoilZones(ByRef thick As Double, ByRef angleDipDeg As Double,
										 ByRef space1 As Double, ByRef SoilIndx1 As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef xI As Double)

		Dim angleDIP As Double = RAD(angleDipDeg)
		Dim b2 As Double = Me.ProjectInfo.Bottom
		' The two parallel edges of a band are offset horizontally by thick/tan(dip), which is a
		' vertical offset of exactly thick; e.g. thick=2 at 45° gives base=2.
		Dim base As Double = thick / Math.Tan(angleDIP)
		' Horizontal step between band starts; e.g. space1=5 at 60° (cos 0.5) gives a step of 10.
		Dim STEP1 As Double = space1 / Math.Cos(angleDIP)
		Dim Yu(3) As Double
		Dim Xyu(3) As Double
		Dim aSec As Double = -Math.Tan(angleDIP)
		Dim YcolS(), XcolS(), nSup, nInf As Double

		'Surface
		Call SetGroundSurfaceArray(0, YcolS, XcolS, True)
		Dim NumberOfStages As Integer = Me.GetNumberOfStages()

		' Each start point lies on the ground; no band starts within space1 of the right edge.
		For i As Double = xI To Me.ProjectInfo.Right - space1 Step STEP1
			Xyu(0) = i
			Yu(0) = MOD_SVE.Y_SurfaceGeneral(0, i, Me, P3)

			Yu(1) = b2
			' The top-left vertex is carried down at slope -tan(dip) to the bottom.
			Xyu(1) = i + (Yu(0) - b2) / Math.Tan(angleDIP)
			Yu(2) = b2
			Xyu(2) = Xyu(1) + base

			' The right edge rises from the bottom-right vertex at the same slope until it meets
			' the ground, which gives the fourth vertex.
			Call Find_Line_SurfaceIntersectionFromPoint(Xyu(2), Yu(2), aSec, Xyu(3), Yu(3), YcolS, XcolS, True, nSup, nInf)

			Dim asl As New SoilZone
			' The four vertices (ground-left, bottom-left, bottom-right, ground-right) form the
			' zone, with stage bounds 0 and NumberOfStages and soil index SoilIndx1.
			Call asl.SetFromLine(Xyu, Yu, 0, NumberOfStages, SoilIndx1)
			'A list to store different strati
			SoilZones.Add(asl)
		Next



	End Sub


    ''' <summary>
    ''' Linear search that returns the first support whose Tag matches, so with duplicate tags the
    ''' later ones are never found; gives Nothing when the list is Nothing or nothing matches.
    ''' </summary>
    Public Function GetSupportByTag(ByRef MyTagToMatch As String) As Support
        If Supports Is Nothing Then Return Nothing
        For Each MSP In Supports
            If MSP.Tag = MyTagToMatch Then
                Return MSP
            End If
        Next
        Return Nothing

    End Function

	''' <summary>
	''' Same first-match search over tunnel instances.
	''' </summary>
	Public Function GetTunnelInstanceByTag(ByRef MyTagToMatch As String) As TunnelInstance
		If TunnelInstances Is Nothing Then Return Nothing
		For Each MTU In TunnelInstances
			If MTU.Tag = MyTagToMatch Then
				Return MTU
			End If
		Next
		Return Nothing
	End Function
    ''' <summary>
    ''' Same first-match search over support elements.
    ''' </summary>
    Public Function GetSupportElementByTag(ByRef MyTagToMatch As String) As SupportElement
        If SupportElements Is Nothing Then Return Nothing
        For Each MSPE In SupportElements
            If MSPE.Tag = MyTagToMatch Then
                Return MSPE
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' GetNumberOfWalls and GetNumberOfStages serve as inclusive upper indexes in these loops.
    ''' </summary>
    Public Sub MoveDX(ByRef DX As Double)

        'Wall xc
        For iw As Integer = 0 To Me.GetNumberOfWalls
            Me.Staging(iw).MyWall.X += DX
            For j As Integer = 0 To Me.GetNumberOfStages()
                Staging(iw).S(j).MoveDX(DX)
			Next

		Next
		For Each Wall As WallElement In WallElements
			Wall.Move(DX, 0)
		Next
		'each begin of load
		For Each ml In LineLoads
			ml.X += DX
		Next

		For Each sc In Surcharges
			' Both ends of each surcharge move, so its width is kept.
			sc.X1 += DX
			sc.X2 += DX
		Next
		For Each mm In MomentLoads
			mm.x += DX
		Next
		For Each mspe In SupportElements
			' Only the pile position nested in each support element is shifted.
			mspe.MyPile.MyPile.MyPile.X += DX
		Next

		For Each msp In Supports
			msp.x += DX
		Next
		For Each mtu In Me.TunnelInstances
			mtu.x += DX
		Next
		For Each MTR In Me.Trains
			MTR.x += DX
		Next

		' Both bounds of each info block move together, so the section width does not change.
		Me.ProjectInfo.Left += DX
		Me.ProjectInfo.Right += DX
		Me.MyInfo.Left += DX
		Me.MyInfo.Right += DX
	End Sub

    Public Sub SetSoilZoneSettings()
        Dim NumberOfStages As Integer = Me.GetNumberOfStages
        For Each sz In SoilZones
            ' Sizes each zone's per-stage soil indexes to the current stage count.
            Call sz.SetSoilIndexesForAllStages(NumberOfStages)
        Next
    End Sub

    Public Function GetStageNumberOnDate(ByRef MyDate As DateTime) As Integer

        Dim dbl As Double = MyDate.ToOADate
        ' Scans from the last stage back, so the latest stage that has started by MyDate wins;
        ' e.g. stage starts on days 1, 10, 20 and a date of day 15 give stage 1. Stage dates come
        ' from the first wall only.
        For i = Me.Staging(0).S.Count - 1 To 0 Step -1

            If Me.Staging(0).S(i).Stage_StartDate.ToOADate <= dbl Then
                Return i
            End If

        Next
        ' A date before every stage start falls back to stage 0.
        Return 0
    End Function


    Public Sub SetStoneColumnSettings()
        Dim NumberOfStages As Integer = Me.GetNumberOfStages
        For Each sc In StoneColumns
            Call sc.MyZone.SetSoilIndexesForAllStages(NumberOfStages)
        Next
    End Sub
    Public Shared Function ListOfLinkedDS(ByRef DS() As DesignSection, ByRef nDES As Integer) As List(Of Integer)
        Dim L As New List(Of Integer)
        ' The parent index comes first in the list, followed by every section linked to that
        ' parent.
        Dim M As Integer = MOD_DesignSection.GetMyDSparent(DS, nDES)
        L.Add(M)
        For i = 0 To DS.GetUpperBound(0)
            If DS(i).LinkToDesignSection And DS(i).LinkIndex = M Then
                L.Add(i)

            End If
        Next

        Return L
    End Function

	Public Sub PassToDS_WallSec_Mat(ByRef MSTL() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MCON() As StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep)

		'set rebar material of tiebacks
		Dim NREB As Integer
		' Any exception while setting tieback materials is swallowed, and the wall copy below
		' still runs.
		Try
			NREB = P3.RebarSteel.GetUpperBound(0)
			Dim TieNIndx As Integer = P3.Tiebacks.GetUpperBound(0)
			Dim tbI As Integer = 0
			Do While tbI <= TieNIndx
				' Clamps each tieback's rebar index to the last rebar steel entry before it is
				' used to read Ft(0) as Fy.
				P3.Tiebacks(tbI).RebarMatIndex = Math.Min(P3.Tiebacks(tbI).RebarMatIndex, NREB)
				P3.Tiebacks(tbI).Fy = P3.RebarSteel(P3.Tiebacks(tbI).RebarMatIndex).Ft(0)
				tbI += 1
			Loop

		Catch ex As Exception

		End Try

		Dim MyIndx As Integer

		For i2 As Integer = 0 To Me.GetNumberOfWalls
			' Only walls flagged to use an RT wall get the project section copied in and their
			' path set.
			If Me.UseRT_Wall(i2) Then
				MyIndx = Me.MyRT_WallIndex(i2)
				MOD_RT_WALL.Copy_RT_Wall(P3.RT_WallSections(MyIndx), Me.Staging(i2).RT_Wal)
				MOD_RT_WALL.Set_RT_WallPath(Me.Staging(i2).RT_Wal, Me.Staging(i2).MyWall, Me.ProjectInfo, P3)
			End If
		Next


	End Sub

	Public Function GetStrutRakerEI(ByRef SP As Support, ByRef OptCalculateOnSpacing As Boolean, ByRef Struts() As MOD_Struts.Strut, ByRef Steel() As MOD_Materials.StructuralMaterial) As Double


		Dim IndxS As Boolean = False
		' A circular section shape turns on the out-of-plane cosine reduction in the overload
		' below.
		If Me.ShapeType = MOD_ShapeBiaxial.STR_SectionShape.Circle Then IndxS = True
		' Support indexes past the end of the strut array are clamped to the last strut.
		Dim SB As Integer = Math.Min(SP.Index, Struts.GetUpperBound(0))

		Return GetStrutRakerEI(SP, Struts(SB), OptCalculateOnSpacing, IndxS, Steel)

	End Function
	''' <summary>
	''' EI is built from Ixx, doubled for double members, times |cos(AnglePlane)| when the option is
	''' set, times StiffAdjustPercent/100 when AdjustStiffness is on, divided by spacing S when
	''' asked, then times E·ConvFY·ConvDX². E.g. Ixx=1000, double, 60°, 80%, S=2: 2000→1000→800→400.
	''' S=0 gives infinity.
	''' </summary>
	Public Function GetStrutRakerEI(ByRef SP As Support, ByRef SB As MOD_Struts.Strut, ByRef OptCalculateOnSpacing As Boolean, ByRef OptConsiderOutOfPlaneB As Boolean, ByRef Steel() As MOD_Materials.StructuralMaterial) As Double
		'calculates for each how many structure there are. 
		Dim SteelIndex As Integer = SB.SteelMatIndex
		' Clamps the steel index so an out-of-range strut material uses the last steel entry.
		SteelIndex = Math.Min(SteelIndex, Steel.GetUpperBound(0))
		Dim E As Double = Steel(SteelIndex).E 'in MPa
		Dim Index As Integer = Me.ProjectInfo.UnitSystem
		Dim generalFact1 As Double = 1
		If Me.ProjectInfo.UnitSystem > STR_UnitsSystem.International_SI_T_M Then
			'convert ekpa to kn/m2
			generalFact1 = 1 / (Me.ProjectInfo.ConvDX ^ 4)
		End If

		Dim MI As Double = SB.BM.Ixx
		If SB.IsDoubleMember Then MI = MI * 2


		Dim CosPhiPlane As Double = 1
		'if the X position (east) of waler has an angle, multuply by cos( )in order to use the full length of horizontal
		'deflaction
		If OptConsiderOutOfPlaneB Then
			CosPhiPlane = Math.Abs(Math.Cos(SP.AnglePlane * Math.PI / 180))
			'By reducing but the cosAngle Horizontal deflection effect is reduced
			MI = MI * CosPhiPlane
			Dim sText As String = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
			sText = " cos(" & GREEK_BETA & ") "

		End If
		'Perform User adjustment
		Dim PercAdjust As Double
		PercAdjust = SP.StiffAdjustPercent / 100
		If SP.AdjustStiffness = False Then PercAdjust = 1

		MI = MI * PercAdjust
		'CONVERT EI TO RATIO OF A DX
		If OptCalculateOnSpacing Then
			MI = MI * (1.0# / SP.S)

		End If

		Return MI * E * ProjectInfo.ConvFY * ((ProjectInfo.ConvDX) ^ 2)
	End Function


	''' <summary>
	''' Same wrapper as the EI version, clamping the strut index and using the circular shape as the
	''' cosine option.
	''' </summary>
	Public Function GetStrutRakerEA(ByRef SP As Support, ByRef OptCalculateOnSpacing As Boolean, ByRef Struts() As MOD_Struts.Strut, ByRef Steel() As MOD_Materials.StructuralMaterial) As Double


		Dim IndxS As Boolean = False
		If Me.ShapeType = MOD_ShapeBiaxial.STR_SectionShape.Circle Then IndxS = True
		Dim SB As Integer = Math.Min(SP.Index, Struts.GetUpperBound(0))

		Return GetStrutRakerEA(SP, Struts(SB), OptCalculateOnSpacing, IndxS, Steel)

	End Function
	''' <summary>
	''' Follows the EI pipeline with area A in place of Ixx; the final factor is E·ConvFY only,
	''' without ConvDX².
	''' </summary>
	Public Function GetStrutRakerEA(ByRef SP As Support, ByRef SB As MOD_Struts.Strut, ByRef OptCalculateOnSpacing As Boolean, ByRef OptConsiderOutOfPlaneB As Boolean, ByRef Steel() As MOD_Materials.StructuralMaterial) As Double
		'calculates for each how many structure there are. 
		Dim SteelIndex As Integer = SB.SteelMatIndex
		SteelIndex = Math.Min(SteelIndex, Steel.GetUpperBound(0))
		Dim E As Double = Steel(SteelIndex).E 'in MPa
		Dim Index As Integer = Me.ProjectInfo.UnitSystem
		Dim generalFact1 As Double = 1
		If Me.ProjectInfo.UnitSystem > STR_UnitsSystem.International_SI_T_M Then
			'convert ekpa to kn/m2
			generalFact1 = 1 / (Me.ProjectInfo.ConvDX ^ 2)
		End If


		Dim MI As Double = SB.BM.A
		If SB.IsDoubleMember Then MI = MI * 2


		Dim CosPhiPlane As Double = 1
		'if the X position (east) of waler has an angle, multuply by cos( )in order to use the full length of horizontal
		'deflaction
		If OptConsiderOutOfPlaneB Then
			CosPhiPlane = Math.Abs(Math.Cos(SP.AnglePlane * Math.PI / 180))
			'By reducing but the cosAngle Horizontal deflection effect is reduced
			MI = MI * CosPhiPlane
			Dim sText As String = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
			sText = " cos(" & GREEK_BETA & ") "

		End If
		'Perform User adjustment
		Dim PercAdjust As Double
		PercAdjust = SP.StiffAdjustPercent / 100
		If SP.AdjustStiffness = False Then PercAdjust = 1

		MI = MI * PercAdjust
		'CONVERT EI TO RATIO OF A DX
		If OptCalculateOnSpacing Then
			MI = MI * (1.0# / SP.S)
		End If

		Return MI * E * ProjectInfo.ConvFY

	End Function

	''' <summary>
	''' Uses the free length area Afree and the rebar modulus. RebarMatIndex is used here without
	''' clamping; PassToDS_WallSec_Mat is the method in this class that clamps it.
	''' </summary>
	Public Function GetTiebackEA(ByRef SP As Support, ByRef OptCalculateOnSpacing As Boolean, ByRef Tiebacks() As MOD_Tiebacks.Tieback, ByRef RebarSteel() As StructuralMaterial)

		Dim IndxS As Boolean = False
		If Me.ShapeType = MOD_ShapeBiaxial.STR_SectionShape.Circle Then IndxS = True
		Dim TB As Integer = Math.Min(SP.Index, Tiebacks.GetUpperBound(0))

		Dim PercAdjust As Double = SP.StiffAdjustPercent / 100
		Dim MA As Double = Tiebacks(TB).Afree
		Dim RebarMaterialIndex As Integer = Tiebacks(TB).RebarMatIndex

		Dim E As Double = RebarSteel(RebarMaterialIndex).E 'in MPa

		Dim Index As Integer = Me.ProjectInfo.UnitSystem
		Dim generalFact1 As Double = 1
		If Me.ProjectInfo.UnitSystem > STR_UnitsSystem.International_SI_T_M Then
			'convert ekpa to kn/m2
			generalFact1 = 1 / (Me.ProjectInfo.ConvDX ^ 2)
		End If
		MA = Tiebacks(TB).Afree
		Dim CosPhiPlane As Double = 1
		'if the X position (east) of waler has an agnle, multuply cos() by the same angle
		If IndxS Then
			CosPhiPlane = Math.Abs(Math.Cos(SP.AnglePlane * Math.PI / 180))
			'By reducing
			MA = MA * CosPhiPlane
			Dim sText As String = " cos(" & GREEK_BETA & "= " & Math.Round(SP.AnglePlane, 2) & ") "
			sText = " cos(" & GREEK_BETA & ") "
		End If
		'Perform User adjustment
		If SP.AdjustStiffness = False Then PercAdjust = 1

		MA = MA * PercAdjust
		'CONVERT EI TO RATIO OF A DX
		If OptCalculateOnSpacing Then
			MA = MA * (1.0# / SP.S)

		End If

		Return MA * E * ProjectInfo.ConvFY

	End Function

	''' <summary>
	''' Soil nails use the linked tieback's Afree and rebar modulus with no angle reduction or user
	''' percentage; only division by spacing applies.
	''' </summary>
	Public Function GetSoilNailEA(ByRef SP As MOD_SlopeStabl.SoilNail, ByRef OptCalculateOnSpacing As Boolean, ByRef Tiebacks() As MOD_Tiebacks.Tieback, ByRef RebarSteel() As StructuralMaterial)

		Dim IndxS As Integer = Me.ShapeType
		Dim TB As Integer = Math.Min(SP.TiebackIndex, Tiebacks.GetUpperBound(0))

		Dim PercAdjust As Double = 1
		Dim MA As Double = Tiebacks(TB).Afree
		Dim RebarMaterialIndex As Integer = Tiebacks(TB).RebarMatIndex

		Dim E As Double = RebarSteel(RebarMaterialIndex).E 'in MPa

		Dim Index As Integer = Me.ProjectInfo.UnitSystem
		Dim generalFact1 As Double = 1
		If Me.ProjectInfo.UnitSystem > STR_UnitsSystem.International_SI_T_M Then
			'convert ekpa to kn/m2
			generalFact1 = 1 / (Me.ProjectInfo.ConvDX ^ 2)
		End If
		MA = Tiebacks(TB).Afree
		Dim CosPhiPlane As Double = 1


		MA = MA * PercAdjust
		'CONVERT EI TO RATIO OF A DX
		If OptCalculateOnSpacing Then
			MA = MA * (1.0# / SP.S)

		End If

		Return MA * E * ProjectInfo.ConvFY

	End Function
	''' <summary>
	''' Returns its results through E and A: the grout area from the fixed-length diameter and a
	''' concrete modulus in matching units. Spacing divides only A.
	''' </summary>
	Public Sub GetTiebackEAgrout(ByRef SP As Support, ByRef E As Double, ByRef A As Double, ByRef OptCalculateOnSpacing As Boolean, ByRef Tiebacks() As MOD_Tiebacks.Tieback, ByRef Concrete() As StructuralMaterial)

		Dim TB As Integer = Math.Min(SP.Index, Tiebacks.GetUpperBound(0))

		'ATTENSION CONVERT D TO CM,CM2

		A = Math.PI * (Tiebacks(TB).Dfix ^ 2) / 4
		A = A * (ProjectInfo.ConvDX ^ 2)

		' SI kN-m, or a diameter unit of mm, divides the concrete E by ConvDX²; every other case
		' multiplies it by ConvE.
		If (ProjectInfo.UnitSystem = STR_UnitsSystem.International_SI_KN_M) Or ProjectInfo.UnitD = ProjectInfo.UnitMM Then
			'Need to set E in lbs 
			E = Concrete(Tiebacks(TB).ConcMatIndex).E / (ProjectInfo.ConvDX ^ 2)
		Else
			'Need to set E in MPa instead of t/m2 
			'' [ t/m2 ]  <-->  [ MPa ]
			'' [1 / (ProjectInfo.ConvE) * E ]  <-->  [1 / (ProjectInfo.ConvFYr)]
			E = Concrete(Tiebacks(TB).ConcMatIndex).E * (ProjectInfo.ConvE)

		End If


		If OptCalculateOnSpacing Then
			A = A * (1.0# / SP.S)

		End If


	End Sub
	''' <summary>
	''' Same grout area and modulus as for tiebacks, with the tieback chosen by the nail's
	''' TiebackIndex.
	''' </summary>
	Public Sub GetsoilnailEAgrout(ByRef SP As MOD_SlopeStabl.SoilNail, ByRef E As Double, ByRef A As Double, ByRef OptCalculateOnSpacing As Boolean, ByRef Tiebacks() As MOD_Tiebacks.Tieback, ByRef Concrete() As StructuralMaterial)

		Dim TB As Integer = Math.Min(SP.TiebackIndex, Tiebacks.GetUpperBound(0))

		'ATTENSION CONVERT D TO CM,CM2

		A = Math.PI * (Tiebacks(TB).Dfix ^ 2) / 4
		A = A * (ProjectInfo.ConvDX ^ 2)

		If (ProjectInfo.UnitSystem = STR_UnitsSystem.International_SI_KN_M) Or ProjectInfo.UnitD = ProjectInfo.UnitMM Then
			'Need to set E in lbs 
			E = Concrete(Tiebacks(TB).ConcMatIndex).E / (ProjectInfo.ConvDX ^ 2)
		Else
			'Need to set E in MPa instead of t/m2 
			'' [ t/m2 ]  <-->  [ MPa ]
			'' [1 / (ProjectInfo.ConvE) * E ]  <-->  [1 / (ProjectInfo.ConvFYr)]
			E = Concrete(Tiebacks(TB).ConcMatIndex).E * (ProjectInfo.ConvE)

		End If


		If OptCalculateOnSpacing Then
			A = A * (1.0# / SP.S)

		End If


	End Sub


	''' <summary>
	''' The calculated flag is read from the first wall's stages, so every wall is processed for the
	''' same stages.
	''' </summary>
	Public Sub PlaceNetWaterPressures()
		For i2 = 0 To Me.GetNumberOfWalls
			For i1 = 0 To Me.GetNumberOfStages
				If Me.Staging(0).S(i1).IsCalculated Then
					' Net water pressures are placed into Wres first, because the gradient
					' calculation on the next line reads them.
					Call Place_NetWaterPressuresToWall(i1, Me.Staging(i2).Wres, Me.Staging(i2).S(i1).DR_Side, 1, 1, True)
					' The gradient uses each wall's own MyWall.
					HydraulicGradient_Calculate(Me.Staging(i2).Wres, i1, Me.Staging(i2).S(i1).Water, ProjectInfo, Me.Staging(i2).MyWall, Me.Staging(i2).S(i1), Me)
				End If
			Next
		Next
	End Sub

    ''' <summary>
    ''' Returns the first stage in which the support is active, or -1 if it is active in none.
    ''' </summary>
    Public Function GetSupportFirstStage(ByRef S As Support) As Integer
        For i = 0 To S.IsActive.GetUpperBound(0)
            If S.IsActive(i) Then Return i
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Creates a copy used for actions
    ''' </summary>
    ''' <param name="P3"></param>
    ''' <returns></returns>
    ''' <remarks>Model alterations (e.g. moving)should be performed to the ORIGINAL model in the PROJECT structure</remarks>
    Public Function Clone(ByRef P3 As MOD_3D_Project.Project3D_Deep) As DesignSection
		Dim DS As New DesignSection
		' Every copy flag is True except the eleventh.
		Call Me.Copy_DesignSection(DS, True, True, True, True, True, True, True, True, True, True, False, True, True, P3)

        Return DS
    End Function
End Class
End Module
