' Models stacked segmental wall blocks as polygons and collects per-stage stability results for
' them. BlockStageGroupResults keeps one BlockStageResults entry per stage index. PassFromStage
' fills an entry from a stage and its wall results, and the ReturnMin functions reduce the entries
' to a governing factor of safety. SegmentalBlock holds one block's dimensions and corner copes,
' and SetCoordinates or PositionBlockList must build its pt outline before Area,
' WeightAndCentroid, Draw, RightSideXmin or WnetBlock read it. AssemblePointsFromStack joins the
' sides of a whole stack into one closed outline, and the XML and ModifyUnits members persist and
' rescale the fields, copes and points.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports HelixPile.ModMain
Imports HelixPile.MODgraphs
Imports HelixPile.MODprojectInfo

Module MOD_SegmentalBlock
	''' <summary>
	''' Per-stage values: FSrot and FSslide are copied from a stage's ToeFSrot and ToeFSpas, and q_L
	''' and q_R hold the st values at the left and right ends of the last filled RL entry.
	''' </summary>
	Public Structure BlockStageResults
		Dim FSrot As Double
		Dim FSslide As Double
		Dim q_L As Double
		Dim q_R As Double
	End Structure

	Public Class BlockStageGroupResults
		Public RES() As BlockStageResults
		Public Sub New()

		End Sub

		''' <summary>
		''' ReDim without Preserve drops earlier entries and leaves nST + 1 zeroed slots, indexes 0
		''' to nST, so a stage index up to nST is valid.
		''' </summary>
		Public Sub Resize(ByVal nST As Integer)
			ReDim RES(nST)
		End Sub

		''' <summary>
		''' Stores stage MyN's results in RES(MyN), so Resize must have run with at least MyN as the
		''' upper bound.
		''' </summary>
		Public Sub PassFromStage(ByRef ST As Stage, ByRef R As RT_Wall, ByRef MyN As Integer)
			RES(MyN).FSrot = ST.ToeFSrot
			RES(MyN).FSslide = ST.ToeFSpas
			' Starts at the last RL entry and steps back to the nearest one whose xp is set; the
			' loop bounds are fixed on entry, and nL itself is decremented before each check.
			Dim nL As Integer = R.RL.GetUpperBound(0)
			If R.RL(nL).xp Is Nothing Then
				For I As Integer = nL To 0 Step -1
					nL = nL - 1
					If Not R.RL(nL).xp Is Nothing Then Exit For
				Next I
			End If
			' nP is taken from the first dimension of st and also used to index xp, so the two are
			' read as having matching point counts.
			Dim nP As Integer = R.RL(nL).st.GetUpperBound(0)
			' The end with the larger xp is the right end; e.g. xp(0)=5 and xp(nP)=2 put st(0,
			' MyN) into q_R and st(nP, MyN) into q_L.
			If R.RL(nL).xp(nP) > R.RL(nL).xp(0) Then
				'right point most right 
				RES(MyN).q_L = R.RL(nL).st(0, MyN)
				RES(MyN).q_R = R.RL(nL).st(nP, MyN)
			Else
				'left point most Right 
				RES(MyN).q_R = R.RL(nL).st(0, MyN)
				RES(MyN).q_L = R.RL(nL).st(nP, MyN)
			End If
		End Sub

		''' <summary>
		''' Governing rotation factor over stages that have the base wall active and whose EQ_Use
		''' equals isEQK. It returns 100 when RES is unset or no stage qualifies, and it skips
		''' stages beyond the end of either array.
		''' </summary>
		Public Function ReturnMinFSrot(ByRef ST As List(Of Stage), ByVal isEQK As Boolean) As Double
			If RES Is Nothing Then Return 100.0#
			Dim maxS As Integer = System.Math.Min(ST.Count - 1, RES.GetUpperBound(0))
			Dim FS As Double = 100.0#
			For I As Integer = 0 To maxS
				If ST(I).BaseWallIsActive Then
					If ST(I).EQ_Use = isEQK Then
						' Infinite values are overwritten in RES with 101, which the start value
						' of 100 always beats, so the result never exceeds 100; e.g. stored values
						' 1.8, +Infinity and 2.5 give 1.8.
						If System.Double.IsInfinity(RES(I).FSrot) Then RES(I).FSrot = 101.0#
						FS = System.Math.Min(FS, RES(I).FSrot)
					End If
				End If
			Next I
			Return FS
		End Function

		''' <summary>
		''' Same selection and capping as ReturnMinFSrot, applied to the sliding factor.
		''' </summary>
		Public Function ReturnMinFSslide(ByRef ST As List(Of Stage), ByVal isEQK As Boolean) As Double
			If RES Is Nothing Then Return 100.0#
			Dim maxS As Integer = System.Math.Min(ST.Count - 1, RES.GetUpperBound(0))
			Dim FS As Double = 100.0#
			For I As Integer = 0 To maxS
				If ST(I).BaseWallIsActive Then
					If ST(I).EQ_Use = isEQK Then
						If System.Double.IsInfinity(RES(I).FSslide) Then RES(I).FSslide = 101.0#
						FS = System.Math.Min(FS, RES(I).FSslide)
					End If
				End If
			Next I
			Return FS
		End Function

	End Class

	''' <summary>
	''' A cope cuts one block corner: h1 and b1 are the vertical and horizontal cut lengths, scaled
	''' by ConvDX when placed and by Dx when units change.
	''' </summary>
	Public Structure SegmentalCope
		Dim HasCope As Boolean
		Dim h1 As Double
		Dim b1 As Double
	End Structure

	''' <summary>
	''' Block geometry: h, b and Btop are used directly as lengths, while OffsetTop, Offset and cope
	''' sizes are multiplied by ConvDX when placed; pt is the outline built by SetCoordinates.
	''' </summary>
	Public Class SegmentalBlock
		Public h As Double
		Public b As Double
		Public Btop As Double
		Public OffsetTop As Double
		Public gamma As Double
		Public Offset As Double
		Public ShearKeyCap As Double
		Public PHI As Double = 38.7
		Public CopeBottomL As SegmentalCope
		Public CopeTopL As SegmentalCope
		Public CopeTopR As SegmentalCope
		Public CopeBottomR As SegmentalCope
		Public pt As New List(Of Dpoint)
		Public Sub New()

		End Sub

		''' <summary>
		''' Deep copy: copes go through Copy_Cope into the new object's fields, and each point is
		''' rebuilt so the clone's pt list is separate from this block's.
		''' </summary>
		Public Function Clone() As SegmentalBlock
			Dim v As New SegmentalBlock
			v.h = Me.h
			v.b = Me.b
			v.Btop = Me.Btop
			v.OffsetTop = Me.OffsetTop
			v.gamma = Me.gamma
			v.Offset = Me.Offset
			v.ShearKeyCap = Me.ShearKeyCap
			v.PHI = Me.PHI
			v.ShearKeyCap = Me.ShearKeyCap
			Me.Copy_Cope(Me.CopeBottomL, v.CopeBottomL)
			Me.Copy_Cope(Me.CopeTopL, v.CopeTopL)
			Me.Copy_Cope(Me.CopeBottomR, v.CopeBottomR)
			Me.Copy_Cope(Me.CopeTopR, v.CopeTopR)
			For Each p As Dpoint In pt
				Dim vp As New Dpoint
				vp.X = p.X
				vp.Y = p.Y
				v.pt.Add(vp)
			Next p

			Return v
		End Function

		Public Sub Copy_Cope(ByRef c1 As SegmentalCope, ByRef c2 As SegmentalCope)
			c2.HasCope = c1.HasCope
			c2.b1 = c1.b1
			c2.h1 = c1.h1
		End Sub

		''' <summary>
		''' Builds the outline from the bottom-left corner (xo, yo), up the left face, across the
		''' top and down the right face, without repeating the first point. A coped corner becomes
		''' two points, one on each adjoining face. With ConvDX 1, no copes, h=2, b=1, Btop=0.8 and
		''' OffsetTop=0.1, the points are (0,0), (0.1,2), (0.9,2) and (1,0).
		''' </summary>
		Public Sub SetCoordinates(ByRef xo As Double, ByRef yo As Double, ByRef THETArad As Double, ByRef MyI As ProjectInformation)
			pt.Clear()
			If CopeBottomL.HasCope Then
				pt.Add(New Dpoint With {.X = xo + CopeBottomL.b1 * MyI.ConvDX, .Y = yo})
				pt.Add(New Dpoint With {.X = xo, .Y = yo + CopeBottomL.h1 * MyI.ConvDX})
			Else : pt.Add(New Dpoint With {.X = xo, .Y = yo})
			End If
			If CopeTopL.HasCope Then
				pt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX, .Y = yo + h - CopeTopL.h1 * MyI.ConvDX})
				pt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX + CopeTopL.b1 * MyI.ConvDX, .Y = yo + h})
			Else : pt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX, .Y = yo + h})
			End If
			If CopeTopR.HasCope Then
				pt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX + Btop - CopeTopR.b1 * MyI.ConvDX, .Y = yo + h})
				pt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX + Btop, .Y = yo + h - CopeTopR.h1 * MyI.ConvDX})
			Else : pt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX + Btop, .Y = yo + h})
			End If
			If CopeBottomR.HasCope Then
				pt.Add(New Dpoint With {.X = xo + b, .Y = yo + CopeBottomR.h1 * MyI.ConvDX})
				pt.Add(New Dpoint With {.X = xo + b - CopeBottomR.b1 * MyI.ConvDX, .Y = yo})
			Else : pt.Add(New Dpoint With {.X = xo + b, .Y = yo})
			End If
			' Walks backwards so a removal never shifts points still to be compared; adjacent
			' points that match under PointsMatch with argument 8 collapse to one, as when a cope
			' has zero size.
			For p As Integer = pt.Count - 1 To 1 Step -1
				If PointsMatch(pt(p), pt(p - 1), 8) Then
					pt.RemoveAt(p)
				End If
			Next p
			' Rotation is about the block's own base corner (xo, yo).
			If THETArad <> 0.0# Then Call Rotate_Coordinates(pt, xo, yo, THETArad)
		End Sub
		''' <summary>
		''' Same left-face points as the first half of SetCoordinates, returned as a new list; pt is
		''' not touched, and no de-duplication or rotation is applied.
		''' </summary>
		Public Function GenerateLeftSidePTS(ByRef xo As Double, ByRef yo As Double, ByRef MyI As ProjectInformation) As List(Of Dpoint)
			Dim lt As New List(Of Dpoint)
			If CopeBottomL.HasCope Then
				lt.Add(New Dpoint With {.X = xo + CopeBottomL.b1 * MyI.ConvDX, .Y = yo})
				lt.Add(New Dpoint With {.X = xo, .Y = yo + CopeBottomL.h1 * MyI.ConvDX})
			Else : lt.Add(New Dpoint With {.X = xo, .Y = yo})
			End If
			If CopeTopL.HasCope Then
				lt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX, .Y = yo + h - CopeTopL.h1 * MyI.ConvDX})
				lt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX + CopeTopL.b1 * MyI.ConvDX, .Y = yo + h})
			Else : lt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX, .Y = yo + h})
			End If
			Return lt
		End Function

		''' <summary>
		''' Right-face points in SetCoordinates order, top first, returned as a new list without
		''' touching pt.
		''' </summary>
		Public Function GenerateRigthSidePTS(ByRef xo As Double, ByRef yo As Double, ByRef MyI As ProjectInformation) As List(Of Dpoint)
			Dim lt As New List(Of Dpoint)
			If CopeTopR.HasCope Then
				lt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX + Btop - CopeTopR.b1 * MyI.ConvDX, .Y = yo + h})
				lt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX + Btop, .Y = yo + h - CopeTopR.h1 * MyI.ConvDX})
			Else : lt.Add(New Dpoint With {.X = xo + OffsetTop * MyI.ConvDX + Btop, .Y = yo + h})
			End If
			If CopeBottomR.HasCope Then
				lt.Add(New Dpoint With {.X = xo + b, .Y = yo + CopeBottomR.h1 * MyI.ConvDX})
				lt.Add(New Dpoint With {.X = xo + b - CopeBottomR.b1 * MyI.ConvDX, .Y = yo})
			Else : lt.Add(New Dpoint With {.X = xo + b, .Y = yo})
			End If
			Return lt
		End Function

		Public Sub RotateCoordinates(ByRef xo As Double, ByRef yo As Double, ByRef THETArad As Double)
			Call Rotate_Coordinates(pt, xo, yo, THETArad)
		End Sub

		''' <summary>
		''' Stacks blocks upward from (xo, yo). Each block above the first moves left by its own
		''' Offset times ConvDX, cumulatively, and sits on the running sum of lower heights.
		''' Rotation about the common (xo, yo) comes afterwards, so the stack turns as one body. Two
		''' blocks with h=0.2, the upper one with Offset 0.02, and ConvDX 1 start at (0,0) and
		''' (-0.02,0.2).
		''' </summary>
		Public Shared Sub PositionBlockList(ByRef l As List(Of SegmentalBlock), ByRef xo As Double, ByRef yo As Double, ByRef THETArad As Double, ByRef MyI As ProjectInformation)
			Dim y As Double = yo
			Dim x As Double = xo
			Dim z As Integer = 0
			For Each B As SegmentalBlock In l
				If z > 0 Then x = x - B.Offset * MyI.ConvDX
				B.SetCoordinates(x, y, 0.0#, MyI)
				y = y + B.h
				z += 1
			Next
			If THETArad <> 0.0# Then
				For Each B As SegmentalBlock In l
					B.RotateCoordinates(xo, yo, THETArad)
				Next B
			End If
		End Sub

		''' <summary>
		''' Wraps the blocks in an element named GENNAME tagged with ID list; ReadXMLlist reads such
		''' an element back.
		''' </summary>
		Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SegmentalBlock), ByRef GENNAME As String)
			w.WriteStartElement(GENNAME)
			w.WriteAttributeString("ID", "list")
			Dim n As Integer = -1
			For Each E As SegmentalBlock In L
				E.WriteToXML(w, n)
			Next E
			w.WriteEndElement()
		End Sub

		''' <summary>
		''' Clears L first and keeps only SegmentalBlock children, ignoring any other node.
		''' </summary>
		Public Shared Sub ReadXMLlist(ByRef wn As XmlNode, ByRef L As List(Of SegmentalBlock))
			L.Clear()
			For Each Q As XmlNode In wn.ChildNodes
				Select Case (Q.LocalName)
					Case "SegmentalBlock"
						Dim E As New SegmentalBlock
						E.ReadXML(Q.ChildNodes)
						L.Add(E)
				End Select
			Next Q
		End Sub

		''' <summary>
		''' Element names written here must match the Case labels in ReadXML for a round trip;
		''' Double values become text by implicit conversion.
		''' </summary>
		Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
			x.WriteStartElement("SegmentalBlock")
			x.WriteAttributeString("ID", ID)
			x.WriteElementString("h", h)
			x.WriteElementString("b", b)
			x.WriteElementString("Btop", Btop)
			x.WriteElementString("OffsetTop", OffsetTop)
			x.WriteElementString("gamma", gamma)
			x.WriteElementString("Offset", Offset)
			x.WriteElementString("ShearKeyCap", ShearKeyCap)
			x.WriteElementString("PHI", PHI)
			Call WriteSegmentalCopeXML(x, "CopeBottomL", CopeBottomL)
			Call WriteSegmentalCopeXML(x, "CopeTopL", CopeTopL)
			Call WriteSegmentalCopeXML(x, "CopeTopR", CopeTopR)
			Call WriteSegmentalCopeXML(x, "CopeBottomR", CopeBottomR)
			Call WriteDpointListToXML(x, pt, "PT", "PT")
			x.WriteEndElement()
		End Sub

		Public Sub WriteSegmentalCopeXML(ByRef x As XmlWriter, ByRef localName As String, ByRef s As SegmentalCope)
			x.WriteStartElement(localName)
			x.WriteAttributeString("ID", localName)
			x.WriteElementString("HasCope", s.HasCope)
			x.WriteElementString("h1", s.h1)
			x.WriteElementString("b1", s.b1)
			x.WriteEndElement()
		End Sub

		''' <summary>
		''' s is ByRef, so reading updates the cope field passed in; elements that are absent leave
		''' their prior values.
		''' </summary>
		Public Sub ReadSegmentalCopeXML(ByRef xl As XmlNodeList, ByRef s As SegmentalCope)
			For Each Q As XmlNode In xl
				Select Case Q.LocalName
					Case "HasCope" : s.HasCope = CBool(Q.InnerText)
					Case "h1" : s.h1 = CDbl(Q.InnerText)
					Case "b1" : s.b1 = CDbl(Q.InnerText)
				End Select
			Next Q
		End Sub

		''' <summary>
		''' pt is cleared before reading so a stored PT list replaces the old outline; fields absent
		''' from the XML keep their current values, such as PHI's default 38.7 on a new block.
		''' </summary>
		Public Sub ReadXML(ByRef w As XmlNodeList)
			pt.Clear()
			For Each Q As XmlNode In w
				Select Case (Q.LocalName)
					Case "h" : h = CDbl(Q.InnerText)
					Case "b" : b = CDbl(Q.InnerText)
					Case "Btop" : Btop = CDbl(Q.InnerText)
					Case "OffsetTop" : OffsetTop = CDbl(Q.InnerText)
					Case "gamma" : gamma = CDbl(Q.InnerText)
					Case "PHI" : PHI = CDbl(Q.InnerText)
					Case "Offset" : Offset = CDbl(Q.InnerText)
					Case "ShearKeyCap" : ShearKeyCap = CDbl(Q.InnerText)
					Case "CopeBottomL" : ReadSegmentalCopeXML(Q.ChildNodes, CopeBottomL)
					Case "CopeTopL" : ReadSegmentalCopeXML(Q.ChildNodes, CopeTopL)
					Case "CopeTopR" : ReadSegmentalCopeXML(Q.ChildNodes, CopeTopR)
					Case "CopeBottomR" : ReadSegmentalCopeXML(Q.ChildNodes, CopeBottomR)
					Case "PT" : ReadDpointListFromXML(Q, pt)
				End Select
			Next Q
		End Sub

		''' <summary>
		''' Rescales each stored quantity with the factor group matching how the geometry is built:
		''' h, b, Btop and the points by L; Offset, OffsetTop and cope sizes by Dx; ShearKeyCap by F
		''' over L; and gamma by S over L. Rounding, when requested, happens after scaling.
		''' </summary>
		Public Sub ModifyUnits(ByRef u As UnitConversion, ByVal DoRound As Boolean)
			h *= u.L
			b *= u.L
			Btop *= u.L
			Offset *= u.Dx
			OffsetTop *= u.Dx
			ShearKeyCap *= (u.F / u.L)
			gamma *= (u.S / u.L)
			If DoRound Then
				h = System.Math.Round(h, u.rL)
				b = System.Math.Round(b, u.rL)
				Btop = System.Math.Round(Btop, u.rL)
				Offset = System.Math.Round(Offset, u.rL)
				OffsetTop = System.Math.Round(OffsetTop, u.rD)
				ShearKeyCap = System.Math.Round(ShearKeyCap, u.rF)
				gamma = System.Math.Round(gamma, u.rF + 1)
			End If
			Call ModifyUnitsCope(CopeBottomL, u, DoRound)
			Call ModifyUnitsCope(CopeTopL, u, DoRound)
			Call ModifyUnitsCope(CopeTopR, u, DoRound)
			Call ModifyUnitsCope(CopeBottomR, u, DoRound)
			' Each point is read out, scaled and stored back into the list so the change reaches
			' pt itself.
			For iP As Integer = 0 To pt.Count - 1
				Dim P As Dpoint = pt(iP)
				P.X *= u.L
				P.Y *= u.L
				pt(iP) = P
			Next iP
			If DoRound Then
				For iP As Integer = 0 To pt.Count - 1
					Dim P As Dpoint = pt(iP)
					P.X = System.Math.Round(P.X, u.rL)
					P.Y = System.Math.Round(P.Y, u.rL)
					pt(iP) = P
				Next iP
			End If
		End Sub

		Public Sub ModifyUnitsCope(ByRef c As SegmentalCope, ByRef U As UnitConversion, ByVal DoRound As Boolean)
			c.h1 *= U.Dx
			c.b1 *= U.Dx
			If DoRound Then
				c.h1 = System.Math.Round(c.h1, U.rD)
				c.b1 = System.Math.Round(c.b1, U.rD)
			End If
		End Sub

		''' <summary>
		''' Returns Nothing for an empty list. A single block gets its own rotated outline, closed
		''' by repeating its first point. The list returned is that block's pt, so the block's
		''' outline changes too, and TOP_EL is not applied in that case.
		''' </summary>
		Public Shared Function AssemblePointsFromStack(ByRef l As List(Of SegmentalBlock), ByRef xo As Double, ByRef yo As Double, ByRef THETArad As Double, ByRef MyI As ProjectInformation, ByRef TOP_EL As Double) As List(Of Dpoint)
			Dim PTS As New List(Of Dpoint)
			If l.Count = 0 Then
				Return Nothing
			ElseIf l.Count = 1 Then
				l(0).SetCoordinates(xo, yo, THETArad, MyI)
				l(0).pt.Add(l(0).pt(0))
				Return l(0).pt
			End If
			' Up pass: Xfront gets the same cumulative left shifts as in PositionBlockList, and y
			' ends at yo plus all block heights.
			Dim y As Double = yo
			Dim Xfront As Double = xo
			Dim Xrear As Double = xo
			For I As Integer = 0 To l.Count - 1
				Dim B As SegmentalBlock = l(I)
				If I > 0 Then
					Xfront = Xfront - B.Offset * MyI.ConvDX
					Xrear = Xrear - B.Offset * MyI.ConvDX
				End If
				PTS.AddRange(B.GenerateLeftSidePTS(Xfront, y, MyI))
				y = y + B.h
			Next I

			' The last left point and the first right point of the top block lie on its top edge,
			' and both are set just above TOP_EL.
			Dim HmaxPts As Integer = PTS.Count - 1
			PassPointElev(PTS(HmaxPts), TOP_EL + 0.0000001)
			Xfront = Xfront + 0.0#
			' Down pass: Xrear starts at the top block's x and gets each block's Offset back after
			' use, so every lower block reuses its x from the up pass. y drops to each block's
			' base before its right side is generated.
			For I As Integer = l.Count - 1 To 0 Step -1
				Dim B As SegmentalBlock = l(I)
				y = y - B.h
				PTS.AddRange(B.GenerateRigthSidePTS(Xrear, y, MyI))
				Xrear = Xrear + B.Offset * MyI.ConvDX
			Next I
			PassPointElev(PTS(HmaxPts + 1), TOP_EL + 0.0000001)
			' The outline is closed by repeating the first point, then adjacent duplicates, such
			' as joints where one block's face meets the block above, are removed.
			PTS.Add(PTS(0))
			For p As Integer = PTS.Count - 1 To 1 Step -1
				If PointsMatch(PTS(p), PTS(p - 1), 8) Then
					PTS.RemoveAt(p)
				End If
			Next p
			' Every point is rotated about (xo, yo), as PositionBlockList does for separate
			' blocks.
			If THETArad <> 0.0# Then
				For iK As Integer = 0 To PTS.Count - 1
					Dim K As MODgraphs.Dpoint = PTS(iK)
					Call Rotate_Coordinates(K, xo, yo, THETArad)
					PTS(iK) = K
				Next iK
			End If
			Return PTS
		End Function
		''' <summary>
		''' ByRef lets the caller's point, including a list element passed in, receive the new Y.
		''' </summary>
		Public Shared Sub PassPointElev(ByRef v As MODgraphs.Dpoint, ByRef val As Double)
			v.Y = val
		End Sub

		Public Function Area() As Double
			Return Region_Area(pt, True)
		End Function
		Public Function AreaAndCentroid(ByRef xc As Double, ByRef yc As Double) As Double
			Return Region_Area_Centroid(pt, xc, yc)
		End Function
		''' <summary>
		''' Weight is gamma times outline area, so each block's pt must be built first. Xc and Yc
		''' are weight-averaged centroids: weights 10 at x 0.5 and 5 at x 0.2 give Xc 0.4 and a
		''' return of 15. An empty list leaves the total at 0, which makes Xc and Yc NaN.
		''' </summary>
		Public Shared Function WeightAndCentroid(ByRef L As List(Of SegmentalBlock), _
												 ByRef Xc As Double, ByRef Yc As Double, _
												 ByRef MyI As ProjectInformation) As Double
			Dim ATOT As Double
			Dim MX As Double
			Dim MY As Double
			Dim wi As Double, ai As Double, xci As Double, yci As Double
			For Each B As SegmentalBlock In L
				ai = B.AreaAndCentroid(xci, yci)
				wi = B.gamma * ai
				MX += wi * xci : MY += wi * yci : ATOT += wi
			Next

			Xc = MX / ATOT
			Yc = MY / ATOT
			Return ATOT
		End Function
		''' <summary>
		''' Writes all blocks under a SegmentBlocks root carrying MyVersion, with IDs 0, 1, 2 in
		''' list order; any exception yields an empty string instead of partial XML.
		''' </summary>
		Public Shared Function WriteSegmentBlockXMLstring(ByRef L As List(Of SegmentalBlock)) As String
			Dim builder As New System.Text.StringBuilder()
			Try
				'' some Xml writter settings
				Dim settings As XmlWriterSettings = New XmlWriterSettings()
				settings.Indent = True
				settings.IndentChars = ControlChars.Tab
				settings.Encoding = New UTF8Encoding()

				Dim w As XmlWriter = XmlWriter.Create(builder, settings)

				'' Start Xml
				w.WriteStartElement("SegmentBlocks")
				w.WriteAttributeString("Version", MyVersion)
				Dim n As Integer = -1
				For Each E As SegmentalBlock In L
					n += 1
					E.WriteToXML(w, n)
				Next E

				'' End Tree
				w.WriteEndElement()

				w.Flush()
				w.Close()
			Catch ex As Exception
				Return ""
			End Try
			Return builder.ToString()
		End Function
		''' <summary>
		''' L is cleared only after the document has loaded, so unparsable text returns False with L
		''' unchanged. A failure while reading a block's values also returns False but leaves the
		''' blocks read so far in L.
		''' </summary>
		Public Shared Function readXMLStringSegmentBlocks(ByRef xml As String, ByRef L As List(Of SegmentalBlock)) As Boolean
			Try
				Dim reader As XmlReader
				reader = XmlReader.Create(New StringReader(xml))
				Dim document As XmlDocument = New XmlDocument()
				document.Load(reader)
				Dim GRP As XmlNodeList = document.SelectNodes("/SegmentBlocks")
				L.Clear()
				For Each xN As XmlNode In GRP
					Select Case xN.LocalName
						Case "SegmentBlocks"
							For Each Q As XmlNode In xN.ChildNodes
								Select Case (Q.LocalName)
									Case "SegmentalBlock"
										Dim E As New SegmentalBlock
										E.ReadXML(Q.ChildNodes)
										L.Add(E)
								End Select
							Next Q
					End Select
				Next xN
				reader.Close()
			Catch ex As Exception
				Return False
			End Try
			Return True

		End Function
		''' <summary>
		''' World points map to the screen by shifting from Xmin and scaling, with Y measured down
		''' from Ymax because screen Y grows downward; pt must hold at least one point.
		''' </summary>
		Public Sub Draw(ByRef g As System.Drawing.Graphics, ByRef MyPEN As System.Drawing.Pen, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting)
			Dim curvedPath As New System.Drawing.Drawing2D.GraphicsPath
			Dim gPTS(pt.Count - 1) As PointF
			gPTS(0).X = Xo + (pt(0).X - MyG.Xmin) * MyG.ScaleX
			gPTS(0).Y = Yo + (MyG.Ymax - pt(0).Y) * MyG.ScaleY
			For i As Integer = 1 To pt.Count - 1
				gPTS(i).X = Xo + (pt(i).X - MyG.Xmin) * MyG.ScaleX
				gPTS(i).Y = Yo + (MyG.Ymax - pt(i).Y) * MyG.ScaleY
			Next i
			curvedPath.AddPolygon(gPTS)
			curvedPath.CloseFigure()
			g.DrawPath(MyPEN, curvedPath)
		End Sub
		''' <summary>
		''' Relies on pt ending with the right-side points in SetCoordinates order: the top-right and
		''' bottom-right corners, plus one more point for each right cope. With both right copes
		''' present, the last four points are checked.
		''' </summary>
		Public Function RightSideXmin() As Double
			'identifies minimum x on right hand side
			Dim nP As Integer = pt.Count - 1
			' With no copes, only pt(nP0-1) and pt(nP0) are compared; e.g. a top-right x of 0.9
			' and a bottom-right x of 1 give 0.9.
			Dim nP0 As Integer = nP
			Dim minX As Double = pt(nP).X
			If CopeBottomR.HasCope Then nP = nP - 1

			If CopeTopR.HasCope Then nP = nP - 1
			For i As Integer = nP0 - 1 To nP - 1 Step -1
				minX = System.Math.Min(minX, pt(i).X)
			Next i
			Return minX
		End Function

		''' <summary>
		''' Returns gamma times the length of block material on the vertical line at x that lies
		''' above y, measured from the higher of y and the lower crossing up to the upper crossing.
		''' With gamma 20 and crossings 0.4 and 0.2, y=0.3 gives 2 and y=0.1 gives 4. A failed
		''' intersection, fewer than two crossings, or y at or above YAtX(0) gives 0.
		''' </summary>
		Public Function WnetBlock(ByRef x As Double, ByRef y As Double) As Double
			Dim YAtX() As Double
			If Not Inter_ClosedPath_MultiYatX(pt, YAtX, x, False) Then Return 0.0#
			If YAtX.GetUpperBound(0) = 0 Then Return 0.0#
			If y >= YAtX(0) Then Return 0.0#
			Return gamma * (Math.Max(YAtX(0), YAtX(1)) - Math.Max(Math.Min(YAtX(1), YAtX(0)), y))
		End Function

	End Class

End Module
