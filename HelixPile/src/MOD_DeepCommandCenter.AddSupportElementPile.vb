Imports DevExpress
Imports DevExpress.Utils.Layout
Imports DevExpress.XtraPrinting.Native
Imports dxSectionTriangulator
Imports GeometryLibNet
Imports netDxf
Imports netDxf.Entities
Imports OpenTK
Imports OpenTK.Graphics.OpenGL
Imports Triangle
Partial Module MOD_DeepCommandCenter

	Partial Class DeepCommandCenters

#Region "COMMANDS NEW (version 12)"

#Region "ADD COMMAND"
		'Adds a pile support element 
		'x(0), y(0) top coordinates
		'x(1), y(1) bottom coordinates
		'MyN: the position of the support on the stage data
		''' <summary>
		''' Adds a pile support element from the top of the pile (defined by point x(0),y(0)) to a point x(1),y(1) longitudinally
		''' </summary>
		''' <param name="P3"></param>
		''' <param name="MySP"></param>
		''' <param name="x">and x(1)</param>
		''' <param name="y">y(1)</param>
		''' <param name="MyN"></param>
		''' <param name="DS"></param>
		''' <param name="ItemTagConnectList"></param>
		''' <param name="OptAskMakeVertical"></param>
		Public Sub AddSupportElementPile(ByRef P3 As Project3D_Deep, ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef ItemTagConnectList As List(Of String), ByVal OptAskMakeVertical As Boolean)

			' An empty connection list adds nothing.
			If ItemTagConnectList.Count > 0 Then
				' Only the first tag decides the connection, and -1 means no connection.
				Select Case DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList(0))
					Case -1
						' no connection: the pile starts at the picked point
						Dim SE As New SupportElement
						SE.ConnectionTypeStart = -1
						SE.ConnectStartItemTag = ""
						SE.Type = SupportElement.Types.Pile
						SE.StartNode.X = x(0)
						SE.StartNode.Z = y(0)
						SE.LOff1 = 0

						SE.EndNode.Z = y(1)
						If OptAskMakeVertical = True Then
							Dim ans As Integer
							ans = MsgBox("Would you like to make the pile element vertical?", MsgBoxStyle.YesNo, ModMain.MyProgName + ":  Option")
							If ans = MsgBoxResult.Yes Then
								SE.EndNode.X = x(0)
							End If
							SE.Angle = 90
						Else
							SE.EndNode.X = x(1)
							' The end node is passed first, and the result is turned from radians
							' into degrees and shifted by 180.
							SE.Angle = FindAnglefromX(SE.x2, SE.z2, SE.x1, SE.z1) * 180 / Math.PI - 180
						End If
						SE.S = 8
						SE.MyPile = New FootingPile
						' The count is read before the add, so with 3 elements in MySP the new
						' pile is named "P4". Slabs in the list count too.
						Dim NPiles As Integer = MySP.Count
						SE.MyPile.MyPile.MyPile.Name = "P" & NPiles + 1
						SE.MyPile.MyPile.MyPile.Type = Pile.PileType.BearingOnly
						SE.MyPile.MyPile.MyPile.GeneralType = Pile.PileGeneralType.Vertical
						SE.MyPile.MyPile.MyPile.Angle = SE.Angle
						SE.MyPile.MyPile.MyPile.X = SE.x1
						SE.MyPile.MyPile.MyPile.Z = SE.z1
						SE.MyPile.MyPile.MyPile.Angle = SE.Angle
						SE.Type = 4
						SE.LOff1 = 0
						' This is the straight-line pile length; for example, nodes 3 apart in X
						' and 4 in Z give 5.
						Dim Lm As Double = Math.Sqrt((SE.x2 - SE.x1) ^ 2 + (SE.z2 - SE.z1) ^ 2)
						Dim Lay As Lsection = New Lsection(Lm, 0)
						'normally it requires that the pile has the same number of load-settlement data as the DS stages
						SE.MyPile.MyPile.MyPile.Lfree = 2
						If DS.ProjectInfo.UnitSystem > 1 Then
							SE.MyPile.MyPile.MyPile.Lfree = 0.5
						End If

						SE.MyPile.MyPile.MyPile.Lfix = Lm - SE.MyPile.MyPile.Lfree
						SE.Lfree = SE.MyPile.MyPile.Lfree
						SE.Lfix = SE.MyPile.MyPile.Lfix
						SE.MyPile.MyPile.MyPile.Li.Add(Lay)

						SE.MyPile.ResetDetailedSection(P3)

						SE.SetStages(DS.GetNumberOfStages)
						SE.SetActive(MyN, DS.GetNumberOfStages, True)
						' S ends as 8, or as 2 when UnitSystem is above 1; only this final value
						' reaches SetSupport.
						If DS.ProjectInfo.UnitSystem > 1 Then
							SE.S = 2
						End If
						SE.SetSupport()
						' Exit Sub keeps execution from running on into the labelled blocks below.
						MySP.Add(SE)
						Exit Sub
					Case DesignSectionTagManager.ItemTypes.Support
						GoTo BeginSupportConnections
					Case DesignSectionTagManager.ItemTypes.SupportElement
						GoTo BeginSupportElementConnections
					Case DesignSectionTagManager.ItemTypes.SoilRegion
						Dim SE As New SupportElement
						SE.ConnectionTypeStart = DesignSectionTagManager.ItemTypes.SoilRegion
						SE.ConnectStartItemTag = ItemTagConnectList(0)
						SE.Type = SupportElement.Types.Pile
						SE.StartNode.X = x(0)
						SE.StartNode.Z = y(0)
						SE.LOff1 = 0

						SE.EndNode.Z = y(1)
						If OptAskMakeVertical = True Then
							Dim ans As Integer
							ans = MsgBox("Would you like to make the pile element vertical?", MsgBoxStyle.YesNo, ModMain.MyProgName + ":  Option")
							If ans = MsgBoxResult.Yes Then
								SE.EndNode.X = x(0)
							End If
							SE.Angle = 90
						Else
							SE.EndNode.X = x(1)
							SE.Angle = FindAnglefromX(SE.x2, SE.z2, SE.x1, SE.z1) * 180 / Math.PI - 180
						End If
						SE.S = 8
						SE.MyPile = New FootingPile
						Dim NPiles As Integer = MySP.Count
						SE.MyPile.MyPile.MyPile.Name = "P" & NPiles + 1
						SE.MyPile.MyPile.MyPile.Type = Pile.PileType.BearingOnly
						SE.MyPile.MyPile.MyPile.GeneralType = Pile.PileGeneralType.Vertical
						SE.MyPile.MyPile.MyPile.Angle = SE.Angle
						SE.MyPile.MyPile.MyPile.X = SE.x1
						SE.MyPile.MyPile.MyPile.Z = SE.z1
						SE.MyPile.MyPile.MyPile.Angle = SE.Angle
						SE.Type = 4
						SE.LOff1 = 0
						Dim Lm As Double = Math.Sqrt((SE.x2 - SE.x1) ^ 2 + (SE.z2 - SE.z1) ^ 2)
						Dim Lay As Lsection = New Lsection(Lm, 0)
						'normally it requires that the pile has the same number of load-settlement data as the DS stages
						SE.MyPile.MyPile.MyPile.Lfree = 2
						If DS.ProjectInfo.UnitSystem > 1 Then
							SE.MyPile.MyPile.MyPile.Lfree = 0.5
						End If

						SE.MyPile.MyPile.MyPile.Lfix = Lm - SE.MyPile.MyPile.Lfree
						SE.Lfree = SE.MyPile.MyPile.Lfree
						SE.Lfix = SE.MyPile.MyPile.Lfix
						SE.MyPile.MyPile.MyPile.Li.Add(Lay)

						SE.MyPile.ResetDetailedSection(P3)

						SE.SetStages(DS.GetNumberOfStages)
						SE.SetActive(MyN, DS.GetNumberOfStages, True)
						If DS.ProjectInfo.UnitSystem > 1 Then
							SE.S = 2
						End If
						SE.SetSupport()
						MySP.Add(SE)
						Exit Sub
					' Any other item type adds nothing.
					Case Else
						Exit Sub
				End Select

BeginSupportConnections:
				Dim MyIST As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList(0))

				If MyIST IsNot Nothing Then
					' Only pile-head supports take a pile. Any other support, or a tag that finds
					' none, reaches EndNE and adds nothing.
					If MyIST.Type = Support.Types.Pile_Head Or MyIST.Type = Support.Types.Soil_Bearing_Pile_Head Then
						' A connection pile head more often uses the following
						Dim ST As SupportElement
						ST = New SupportElement
						' This branch takes a new element tag, while the unconnected and
						' soil-region branches leave Tag as the constructor set it.
						ST.Tag = DS.TagManager.ReturnSetNextSupportElementTag()
						Dim L1 As Double = Math.Abs(MyIST.X - x(0))
						ST.ConnectionTypeStart = DesignSectionTagManager.ItemTypes.Support
						ST.ConnectStartItemTag = ItemTagConnectList(0)
						ST.Type = SupportElement.Types.Pile
						ST.StartNode.X = x(0)
						' The start elevation snaps to the pile head's Z, and y(0) is not used in
						' this branch.
						ST.StartNode.Z = MyIST.Z
						ST.LOff1 = L1
						ST.EndNode.Z = y(1)
						If OptAskMakeVertical = True Then
							Dim ans As Integer
							ans = MsgBox("Would you like to make the pile element vertical?", MsgBoxStyle.YesNo, ModMain.MyProgName + ":  Option")
							If ans = MsgBoxResult.Yes Then
								ST.EndNode.X = x(0)
							End If
							ST.Angle = 90
						Else
							ST.EndNode.X = x(1)
							ST.Angle = FindAnglefromX(ST.x2, ST.z2, ST.x1, ST.z1) * 180 / Math.PI - 180
						End If

						ST.S = 8

						ST.MyPile = New FootingPile
						Dim NPiles As Integer = MySP.Count
						ST.MyPile.MyPile.MyPile.Name = "P" & NPiles + 1
						ST.MyPile.MyPile.MyPile.Type = Pile.PileType.BearingOnly
						ST.MyPile.MyPile.MyPile.GeneralType = Pile.PileGeneralType.Vertical
						ST.MyPile.MyPile.MyPile.Angle = ST.Angle
						ST.MyPile.MyPile.MyPile.X = ST.x1
						ST.MyPile.MyPile.MyPile.Z = ST.z1
						'normally it requires that the pile has the same number of load-settlement data as the DS stages
						ST.MyPile.MyPile.MyPile.Angle = ST.Angle
						ST.Type = 4
						' This replaces the LOff1 assigned from L1 above, so only this value
						' reaches SetSupport.
						ST.LOff1 = Math.Abs((ST.x1 - MyIST.X) / Math.Cos(RAD(MyIST.Angle)))
						Dim Lm As Double = Math.Sqrt((ST.x2 - ST.x1) ^ 2 + (ST.z2 - ST.z1) ^ 2)
						Dim Lay As Lsection = New Lsection(Lm, 0)

						'normally it requires that the pile has the same number of load-settlement data as the DS stages
						ST.MyPile.MyPile.MyPile.Lfree = 2
						If DS.ProjectInfo.UnitSystem > 1 Then
							ST.MyPile.MyPile.MyPile.Lfree = 0.5
						End If

						ST.MyPile.MyPile.MyPile.Lfix = Lm - ST.MyPile.MyPile.Lfree
						ST.Lfree = ST.MyPile.MyPile.Lfree
						ST.Lfix = ST.MyPile.MyPile.Lfix
						ST.MyPile.MyPile.MyPile.Li.Add(Lay)
						ST.MyPile.ResetDetailedSection(P3)

						ST.SetStages(DS.GetNumberOfStages)
						ST.SetActive(MyN, DS.GetNumberOfStages, True)
						If DS.ProjectInfo.UnitSystem > 1 Then
							ST.S = 2
						End If
						ST.SetSupport()
						MySP.Add(ST)
						Exit Sub
					End If
				End If

				GoTo EndNE

BeginSupportElementConnections:
				Dim MyISE As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, ItemTagConnectList(0))
				If MyISE IsNot Nothing Then
					' Only a slab can host a connected pile; other elements add nothing.
					If MyISE.Type = SupportElement.Types.Slab Then
						Dim ST As SupportElement
						ST = New SupportElement
						ST.Tag = DS.TagManager.ReturnSetNextSupportElementTag()
						' L1 is the straight-line distance from the slab start to the picked
						' point; for example, points 3 and 4 apart give 5.
						Dim L1 As Double = Math.Sqrt((MyISE.x1 - x(0)) ^ 2 + (MyISE.z1 - y(0)) ^ 2)
						ST.ConnectionTypeStart = DesignSectionTagManager.ItemTypes.SupportElement
						ST.ConnectStartItemTag = ItemTagConnectList(0)
						ST.Type = SupportElement.Types.Pile
						ST.StartNode.X = x(0)
						ST.StartNode.Z = y(0)
						ST.LOff1 = L1
						ST.EndNode.Z = y(1)
						If OptAskMakeVertical = True Then
							Dim ans As Integer
							ans = MsgBox("Would you like to make the pile element vertical?", MsgBoxStyle.YesNo, ModMain.MyProgName + ":  Option")
							If ans = MsgBoxResult.Yes Then
								ST.EndNode.X = x(0)
							End If
							ST.Angle = 90
						Else
							ST.EndNode.X = x(1)
							ST.Angle = FindAnglefromX(ST.x2, ST.z2, ST.x1, ST.z1) * 180 / Math.PI - 180
						End If

						ST.S = 8

						ST.MyPile = New FootingPile
						Dim NPiles As Integer = MySP.Count
						ST.MyPile.MyPile.MyPile.Name = "P" & NPiles + 1
						ST.MyPile.MyPile.MyPile.Type = Pile.PileType.BearingOnly
						ST.MyPile.MyPile.MyPile.GeneralType = Pile.PileGeneralType.Vertical
						ST.MyPile.MyPile.MyPile.Angle = ST.Angle
						ST.MyPile.MyPile.MyPile.X = ST.x1
						ST.MyPile.MyPile.MyPile.Z = ST.z1
						'normally it requires that the pile has the same number of load-settlement data as the DS stages
						ST.MyPile.MyPile.MyPile.Angle = ST.Angle
						ST.Type = 4
						Dim Lm As Double = Math.Sqrt((ST.x2 - ST.x1) ^ 2 + (ST.z2 - ST.z1) ^ 2)
						Dim Lay As Lsection = New Lsection(Lm, 0)
						'normally it requires that the pile has the same number of load-settlement data as the DS stages
						ST.MyPile.MyPile.MyPile.Lfree = 2
						If DS.ProjectInfo.UnitSystem > 1 Then
							ST.MyPile.MyPile.MyPile.Lfree = 0.5
						End If

						ST.MyPile.MyPile.MyPile.Lfix = Lm - ST.MyPile.MyPile.Lfree
						ST.Lfree = ST.MyPile.MyPile.Lfree
						ST.Lfix = ST.MyPile.MyPile.Lfix
						ST.MyPile.MyPile.MyPile.Li.Add(Lay)

						ST.MyPile.ResetDetailedSection(P3)

						ST.SetStages(DS.GetNumberOfStages)
						ST.SetActive(MyN, DS.GetNumberOfStages, True)
						If DS.ProjectInfo.UnitSystem > 1 Then
							ST.S = 2
						End If
						ST.SetSupport()
						MySP.Add(ST)
						Exit Sub
					End If
				End If
			End If

EndNE:

		End Sub

		''' <summary>
		''' Replicates a support element at regular spacings (s)
		''' </summary>
		'''<param name="SE"></param>
		''' <param name="MySP"></param>
		''' <param name="s"></param>
		''' <param name="Loff1"></param>
		''' <param name="Lmax"></param>
		''' <param name="DS"></param>
		Public Sub ReplicateSupportElementAtRegularSpacings(ByRef SE As SupportElement, ByRef MySP As List(Of SupportElement), ByRef s As Double, ByRef Loff1 As Double, ByRef Lmax As Double, ByRef DS As DesignSection)
			Dim L1 As Double = Loff1
			Dim L2 As Double = SE.LOff2
			' The loop stops a quarter of S short of Lmax. With Loff1 = 0, s = 5, Lmax = 20 and S
			' = 8, copies land at 0, 5, 10 and 15. s must be positive, otherwise L1 never reaches
			' the limit. If Loff1 is already past the limit, no copy is made.
			Do While L1 < Lmax - 0.5 * SE.S / 2
				Dim SA As New SupportElement
				SE.CopyTo(SA, False)
				SA.Tag = DS.TagManager.ReturnSetNextSupportElementTag()
				SA.LOff1 = L1
				' L2 advances in step with L1, so every copy keeps the gap between Loff1 and
				' SE.LOff2.
				SA.LOff2 = L2
				SA.CheckCoordinates(DS, Nothing)
				L1 = L1 + s
				L2 = L2 + s
				' SE itself is not added here; only the copies enter MySP.
				MySP.Add(SA)
			Loop

		End Sub

		''' <summary>
		''' Adds a slab support element from point x(0),y(0) to a point x(1),y(1)
		''' </summary>
		''' <param name="P3"></param>
		''' <param name="MySP"></param>
		''' <param name="x"></param>
		''' <param name="y"></param>
		''' <param name="MyN"></param>
		''' <param name="DS"></param>
		''' <param name="ItemTagConnectList"></param>
		''' <param name="OptAskMakeHorizontal"></param>
		Public Sub AddSupportElementSlab(ByRef P3 As Project3D_Deep, ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef ItemTagConnectList As List(Of String), ByVal OptAskMakeHorizontal As Boolean)
			' ItemTagConnectList is not read here, so a slab always starts unconnected.
			Dim SE As New SupportElement
			SE.ConnectionTypeStart = -1
			SE.ConnectStartItemTag = ""
			SE.Type = SupportElement.Types.Slab
			SE.StartNode.X = x(0)
			SE.StartNode.Z = y(0)
			SE.LOff1 = 0

			SE.EndNode.Z = y(1)
			If OptAskMakeHorizontal = True Then
				Dim ans As Integer
				ans = MsgBox("Would you like to make the slab element horizontal?", MsgBoxStyle.YesNo, ModMain.MyProgName + ":  Option")
				If ans = MsgBoxResult.Yes Then
					SE.EndNode.X = x(0)
				End If
				SE.Angle = 90
			Else
				SE.EndNode.X = x(1)
				SE.Angle = FindAnglefromX(SE.x2, SE.z2, SE.x1, SE.z1) * 180 / Math.PI - 180
			End If
			SE.S = 8
			SE.LOff1 = 0
			Dim Lm As Double = Math.Sqrt((SE.x2 - SE.x1) ^ 2 + (SE.z2 - SE.z1) ^ 2)
			' The whole length is free, rounded to 5 decimals, with no fixed part.
			SE.Lfree = Math.Round(Lm, 5)
			SE.Lfix = 0

			SE.SetStages(DS.GetNumberOfStages)
			SE.SetActive(MyN, DS.GetNumberOfStages, True)
			If DS.ProjectInfo.UnitSystem > 1 Then
				SE.S = 2
			End If
			SE.SetSupport()
			MySP.Add(SE)
		End Sub

		''' <summary>
		''' Adds a new tunnel instance, copied from an initial tunnel instance, to the design section
		''' </summary>
		''' <param name="DS"></param>
		''' <param name="MyN"></param>
		''' <param name="tInit"></param>
		''' <param name="tsec"></param>
		''' <param name="Linings"></param>
		Public Sub AddTunnelInstance(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tInit As TunnelInstance, ByRef tsec As List(Of TunnelSection), ByRef Linings As List(Of LiningSection))
			' Name and tag use the count plus one; for example, two tunnels give "Tunnel 3" and
			' "TUN_3". The tag is not checked against existing ones.
			Dim TunnelName As String = "Tunnel " & DS.TunnelInstances.Count + 1
			Dim NewIndex As Integer = DS.TunnelInstances.Count + 1
			Dim NewTunnel As New TunnelInstance
			NewTunnel = tInit.Clone(False)
			NewTunnel.Tag = "TUN_" & NewIndex
			' The instance is fully configured before it joins DS.TunnelInstances.
			RegenerateAndSetTunnelInstance(NewTunnel, MyN, tsec, Linings, DS.GetNumberOfStages, DS.ProjectInfo)
			DS.TunnelInstances.Add(NewTunnel)
		End Sub

		''' <summary>
		''' Assigns a tunnel section to the tunnel instance, regenerates its regions and activates it from stage MyN
		''' </summary>
		''' <param name="t"></param>
		''' <param name="MyN"></param>
		''' <param name="tsec"></param>
		''' <param name="Linings"></param>
		''' <param name="nST"></param>
		''' <param name="MyI"></param>
		Public Sub RegenerateAndSetTunnelInstance(ByRef t As TunnelInstance, ByRef MyN As Integer, ByRef tsec As List(Of TunnelSection), ByRef Linings As List(Of LiningSection), ByRef nST As Integer, ByRef MyI As ProjectInformation)
			Dim SecIndex As Integer = 0
			Dim NewSection As TunnelSection
			' An empty list gets a default section, so tsec grows as a side effect the caller
			' sees.
			If tsec.Count = 0 Then
				NewSection = New TunnelSection(True)
				NewSection.SetDefault(MyI)
				tsec.Add(NewSection)
			Else
				SecIndex = TunnelSection.ReturnIndexBasedOnTag(t.SectionTag, tsec)
				' An unknown SectionTag falls back to the first section.
				If SecIndex < 0 Then SecIndex = 0
			End If
			' Rewriting the tag keeps it in step with the section actually used for the regions.
			t.SectionTag = tsec(SecIndex).Tag
			t.GenerateRegions(tsec(SecIndex), MyI, Linings)
			' Stages before MyN are deactivated and MyN through nST activated, so the tunnel
			' appears from stage MyN on.
			t.DeActivateFromStage(0, MyN - 1)
			t.ActivateFromStage(MyN, nST)
		End Sub

#End Region

#End Region


#Region "SETTINGS"

#Region "SET SLOPES"
		''' <summary>
		''' Regulates the left or right wall soil slopes according to predefined commandresults
		''' </summary>
		''' <param name="MyVC"></param>
		''' <param name="DS"></param>
		''' <param name="DSindex"></param>
		''' <param name="MyN"></param>
		''' <param name="LaunchForm"></param>
		Public Sub HandleSetSlope(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchForm As Boolean = True)
			' A missing direction, side or number leaves the surface unchanged.
			If MyVC.HasUpDown() AndAlso MyVC.HasSide() AndAlso MyVC.HasValidNumber() Then
				' proceed
				Dim IsAngle As Boolean = False
				Dim IsSide As Integer
				' These checks run in order, so Both overrides Left, and Left overrides Right,
				' when several are present.
				If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.AngleD.ID) Then IsAngle = True
				If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.Right.ID) Then IsSide = 1
				If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.Left.ID) Then IsSide = -1
				If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.Both.ID) Then IsSide = 0
				Dim valNum As Double = MyVC.ReturnFirstValidNumber()
				' Values not marked as an angle are negated before being used as degrees.
				If IsAngle = False Then valNum = -valNum
				Select Case IsSide
					Case -1
						' The left slope hinges on the last SurfaceL point, the one at the wall.
						Dim argEL1 As Double = DS(DSindex).Staging(0).S(MyN).SurfaceL(DS(DSindex).Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y
						SetLeftSlope(DS(DSindex).Staging(0).S(MyN), valNum, False, DS(DSindex), 0, argEL1)
					' Both changes only the right surface of the Staging(0) stage and then aligns
					' its center points with the Staging(1) stage.
					Case 0
						Dim argEL1 As Double = DS(DSindex).Staging(0).S(MyN).SurfaceR(0).Y
						SetRightSlope(DS(DSindex).Staging(0).S(MyN), valNum, False, DS(DSindex), 0, argEL1)
						MatchCenterPointsForTwoWalls(DS(DSindex).Staging(0).S(MyN), DS(DSindex).Staging(1).S(MyN))
					Case 1
						If DS(DSindex).UseRightWall Then
							Dim argEL11 As Double = DS(DSindex).Staging(1).S(MyN).SurfaceR(0).Y
							SetRightSlope(DS(DSindex).Staging(1).S(MyN), valNum, False, DS(DSindex), 1, argEL11)
						Else
							Dim argEL12 As Double = DS(DSindex).Staging(0).S(MyN).SurfaceR(0).Y
							SetRightSlope(DS(DSindex).Staging(0).S(MyN), valNum, False, DS(DSindex), 0, argEL12)
						End If
				End Select
			End If
		End Sub


		''' <summary>
		''' Removes the left part of the soil surface points and replaces it with a point with a defined ANGLE (deg) from the wall
		''' </summary>
		''' <param name="ST"></param>
		''' <param name="VALang"></param>
		''' <param name="DS"></param>
		''' <param name="Windx"></param>
		''' <param name="EL1"></param>
		Public Sub SetLeftSlope(ByRef ST As Stage, ByRef VALang As Double, ByRef isRad As Boolean, ByRef DS As DesignSection, ByRef Windx As Integer, ByRef EL1 As Double)
			Dim VAL As Double = VALang
			If isRad = False Then VAL *= Math.PI / 180
			Dim dxL As Double = ST.SurfaceL(0).X
			Dim SL1 As Dpoint = ST.SurfaceL(0)
			Dim SL2 As Dpoint = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0))
			Dim SLO As Dpoint = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0))
			' Without Preserve the array is cleared, so only dxL survives from the old points.
			' Both Y values and the second X are rebuilt below.
			ReDim ST.SurfaceL(1)
			ST.SurfaceL(0).X = dxL
			ST.SurfaceL(1).Y = EL1
			ST.SurfaceL(1).X = DS.MyWall(Windx).X
			Dim Ldif As Double = Math.Abs(ST.SurfaceL(1).X - ST.SurfaceL(0).X)
			' The outer end lies tan(angle) times the horizontal distance from the wall away from
			' EL1. For example, 45 degrees over 10 gives EL1 + 10.
			ST.SurfaceL(0).Y = EL1 + Math.Tan(VAL) * Ldif
		End Sub

		''' <summary>
		''' Removes the right part of soil surface points and replaces it with a point with a defined ANGLE from the wall
		''' </summary>
		''' <param name="ST"></param>
		''' <param name="VALang"></param>
		''' <param name="DS"></param>
		''' <param name="Windx"></param>
		''' <param name="EL1"></param>
		Public Sub SetRightSlope(ByRef ST As Stage, ByRef VALang As Double, ByRef isRad As Boolean, ByRef DS As DesignSection, ByRef Windx As Integer, ByRef EL1 As Double)
			Dim VAL As Double = VALang
			If isRad = False Then VAL *= Math.PI / 180
			Dim dxR As Double = ST.SurfaceR(0).X
			Dim SL1 As Dpoint = ST.SurfaceR(0)
			Dim SL2 As Dpoint = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0))
			Dim SLO As Dpoint = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0))
			' ReDim Preserve keeps the first two points. SL2 was read before the truncation, so
			' Ldif below still measures to the original last point.
			ReDim Preserve ST.SurfaceR(1)
			ST.SurfaceR(0).Y = EL1
			ST.SurfaceR(0).X = dxR
			Dim Ldif As Double = Math.Abs(SL2.X - ST.SurfaceR(0).X)
			' This follows the same rule as the left side. For example, 45 degrees over a Ldif of
			' 6 puts the far point at EL1 + 6.
			ST.SurfaceR(1).Y = EL1 + Math.Tan(VAL) * Ldif
			' Without a right wall, SurfaceR(1).X keeps the value that Preserve carried over.
			If DS.UseRightWall Then
				' Wall index 1 runs the surface to the project's right boundary; otherwise it ends
				' at the second wall's X.
				If Windx = 1 Then
					ST.SurfaceR(1).X = DS.ProjectInfo.Right
				Else
					ST.SurfaceR(1).X = DS.Staging(1).MyWall.X
				End If
			End If
		End Sub

#End Region

#Region "SET WATER"
		'NOTE: WATER IS NOT SET AS A FUNCTION OF STAGE!!!!!!!! so we need to make sure that all stages have the water level defined! 
		''' <summary>
		''' Sets the water level based on the available predefined command.
		''' </summary>
		''' <param name="MyVC"></param>
		''' <param name="DS"></param>
		''' <param name="MyN"></param>
		''' <param name="LaunchForm"></param>
		Public Sub HandleSetWaterLevel(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS As DesignSection, ByRef MyN As Integer, Optional LaunchForm As Boolean = True)
			If MyVC.HasValidNumber Then
				' A side or UnitW is required besides the number; otherwise nothing changes.
				If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.UnitW.ID) OrElse MyVC.HasSide Then
					Dim IsDepth As Boolean = True
					Dim CalcSide As Integer = -1
					Dim settingStage As Integer = MyN
					' Later checks win: Right beats Both, Both beats Left, and UnitW overrides all
					' of them with side 2.
					If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.Left.ID) Then CalcSide = -1
					If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.Both.ID) Then CalcSide = 0
					If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.Right.ID) Then CalcSide = 1
					If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.UnitW.ID) Then
						CalcSide = 2
						' The initial water level belongs to stage 0, whatever the caller's stage.
						settingStage = 0
					End If
					If MyVC.MyReasonActs.Contains(LoadsForm.AcScrH.Elevation.ID) Then
						' Numbers are read as depths below the wall top unless Elevation is
						' present.
						IsDepth = False
					End If
					Dim valNum As Double = MyVC.ReturnFirstValidNumber()
					SetWaterLevel(DS, CalcSide, settingStage, valNum, IsDepth)
				End If
			End If

		End Sub

		''' <summary>
		''' Sets the water level either to both walls (0), the left wall (-1), or the right wall (1)
		''' </summary>
		''' <param name="DS"></param>
		''' <param name="IsSide"></param>
		''' <param name="MyN"></param>
		''' <param name="val"></param>
		Public Sub SetWaterLevel(ByRef DS As DesignSection, ByRef IsSide As Integer, ByRef MyN As Integer, ByRef val As Double, ByRef IsDepthB As Boolean)
			' Only stage MyN is written, and IsSide values other than -1, 0, 1 and 2 change
			' nothing.
			If IsSide = -1 Then
				' if we set the water on the left side in a equivalent understanding
				If IsDepthB Then val = DS.Staging(0).MyWall.Top - val
				DS.Water(0, MyN).Z = val
			ElseIf IsSide = 0 Then
				If IsDepthB Then val = DS.Staging(0).MyWall.Top - val
				' Side 0 writes Zexc for wall 0 but Z for wall 1.
				DS.Water(0, MyN).Zexc = val
				If DS.UseRightWall Then
					DS.Water(1, MyN).Z = val
				End If
			ElseIf IsSide = 1 Then
				If DS.UseRightWall Then
					If IsDepthB Then val = DS.Staging(1).MyWall.Top - val
					DS.Water(1, MyN).Zexc = val
				Else
					If IsDepthB Then val = DS.Staging(0).MyWall.Top - val
					DS.Water(0, MyN).Zexc = val
				End If
			ElseIf IsSide = 2 Then
				If IsDepthB Then val = DS.Staging(0).MyWall.Top - val
				DS.Water(0, MyN).Zexc = val
				DS.Water(0, MyN).Z = val
				If DS.UseRightWall Then
					DS.Water(1, MyN).Z = val
					DS.Water(1, MyN).Zexc = val
				End If
			End If
		End Sub


#End Region


#End Region


	End Class

End Module
