' Builds SupportElement objects from a two-point pick, (x(0), y(0)) to (x(1), y(1)), and appends
' them to the caller's list MySP. One routine runs a bolt from a tunnel's outer line toward the
' second point, and picks or optionally creates a bolt-type section in the project's Tiebacks
' table. The other two routines join two items identified by the tags in ItemTagConnectList. They
' resolve the start item first and then the end item, and add nothing unless both resolve. Message
' boxes appear only when the caller's option flags are True, so with those flags off each routine
' runs without prompts.
Imports HelixPile.ModMain
Imports System.Windows.Forms

Partial Module MOD_DeepCommandCenter
    Partial Public Class DeepCommandCenters
        ''' <summary>
        ''' The picked segment must cross the tunnel's outer line. The element starts at that
        ''' crossing and runs toward (x(1), y(1)), and it is added to MySP whether or not a bolt
        ''' section is found.
        ''' </summary>
        Public Sub AddSupportElementOnTunnelInstance _
            (ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer,
             ByRef sup As TunnelInstance, ByRef TunnelItemTag As String,
             ByRef nSTAGES As Integer, OptAskAdditionalOpts As Boolean,
             ByRef P3 As Project3D_Deep,
             Optional DS As DesignSection = Nothing,
             Optional AskForTunnelOrSoil As Boolean = True)

            Dim MySn As New SupportElement

            ' The tunnel tag is always stored as the start connection, but a start connection type
            ' is only set when both prompting flags are True; otherwise it keeps the default of a
            ' new SupportElement.
            MySn.ConnectStartItemTag = TunnelItemTag
            If OptAskAdditionalOpts And AskForTunnelOrSoil Then
                If MsgBox("Select yes to connect this rock bolt to the tunnel?" & vbCrLf _
                                             & "Select no connect to the soil.", vbYesNo, MyProgName & ": Connection options") = vbYes Then
                    MySn.ConnectionTypeStart = 113
                Else
                    MySn.ConnectionTypeStart = -1
                End If
            End If

            MySn.Type = 0

            Dim radius As Double
            ' The crossing point's Y becomes the element's Z. The value written back through
            ' radius is later used as an angle in radians when the bolt is made normal to the
            ' perimeter.
            Dim Ptang As MODgraphs.Dpoint = sup.getSegmentOuterLineIntersection(x(0), y(0), x(1), y(1), radius)
            MySn.StartNode.X = Ptang.X
            MySn.StartNode.Z = Ptang.Y
            MySn.LOff1 = 0
            MySn.Lfree = 0.1
            ' Fixed length is the distance from the crossing to the second pick, minus the free
            ' length, rounded to a whole number. For example, a crossing at (0,0) and a pick at
            ' (3,4) give 5 - 0.1 = 4.9, which rounds to 5.
            MySn.Lfix = Math.Round(Math.Abs(Math.Sqrt((Ptang.X - x(1)) ^ 2 + (Ptang.Y - y(1)) ^ 2)) - MySn.Lfree, 0)

            ' The angle runs from the second point back to the first and is converted from radians
            ' to degrees. Subtracting 180 on the next line points the element the other way.
            Dim angleFromAlignmentOnManhole As Double = FindAnglefromX(x(1), y(1), x(0), y(0)) * 180 / pigreco

            MySn.Angle = angleFromAlignmentOnManhole - 180

            If OptAskAdditionalOpts Then
                If MsgBox("Would you like to make the bolt normal to the tunnel outer perimeter?", vbYesNo, MyProgName & ": Make Nail Normal?") = vbYes Then
                    ' Replaces the picked direction with one derived from the radius output, so
                    ' the picked angle is discarded when the user answers yes.
                    MySn.Angle = radius * 180 / pigreco - 90 - 180
                End If
            End If

            ' Stage data is sized for nSTAGES before SetActive is called with the activation stage
            ' MyN.
            MySn.SetStages(nSTAGES)

            MySn.SetActive(MyN, nSTAGES, True)
            MySn.S = 5

            Dim SecIndex As Integer = -1
            ' Only the first Tiebacks entry of type Bolt is used. If there is none, the loop
            ' leaves SecIndex at -1.
            For i As Integer = 0 To P3.Tiebacks.GetUpperBound(0)
                If P3.Tiebacks(i).Type = eTiebackType.Bolt Then
                    SecIndex = i
                    MySn.SectionIndex = SecIndex
                    Exit For
                End If
            Next
            ' When no bolt section exists and prompting is off or the user declines, SectionIndex
            ' is left unset, yet the element is still added.
            If SecIndex < 0 Then
                If OptAskAdditionalOpts Then
                    If MsgBox("Rock bolt with rebar not found, would you like to add a new bolt-type section?", vbYesNo, MyProgName & ": Structural Section?") = vbYes Then
                        ' Grows Tiebacks by one with ReDim Preserve and seeds the new entry from
                        ' entry 0, so at least one entry must already exist.
                        SecIndex = P3.Tiebacks.GetUpperBound(0)
                        SecIndex += 1
                        ReDim Preserve P3.Tiebacks(SecIndex)
                        P3.Tiebacks(SecIndex) = P3.Tiebacks(0)
                        P3.Tiebacks(SecIndex).RebarMatIndex = 0
                        P3.Tiebacks(SecIndex).Nstrands = 1
                        P3.Tiebacks(SecIndex).Type = eTiebackType.Bolt
                        ' Bar name, area and diameter all come from the Rebars entry at index 6.
                        P3.Tiebacks(SecIndex).Name = Rebars(6).Name
                        P3.Tiebacks(SecIndex).Afree = Rebars(6).Ast
                        P3.Tiebacks(SecIndex).BarName = Rebars(6).Name
                        P3.Tiebacks(SecIndex).Dstrand = Rebars(6).D
                        P3.Tiebacks(SecIndex).Dinternal = 0
                        ' The steel code comes from the first design section unless a
                        ' DesignSection is passed in.
                        Dim SteelCodeIndex As Integer = P3.DesignSections(0).SteelCodeIndex
                        If DS IsNot Nothing Then SteelCodeIndex = DS.SteelCodeIndex
                        P3.Tiebacks(SecIndex).Fmax = Math.Round(P3.Tiebacks(SecIndex).TiebackFmax(P3.GeneralInfo, SteelCodes(SteelCodeIndex).Rtb), 2)
                        P3.Tiebacks(SecIndex).Fmax = Math.Round(P3.Tiebacks(SecIndex).TiebackFmax(P3.GeneralInfo, P3.Tiebacks(SecIndex).AllSTR), 2)
                        MySn.SectionIndex = SecIndex
                    End If
                End If
            End If

            ' This runs after section handling, so for unit systems ranked above SInewton S
            ' becomes 1.5 instead of 5.
            If P3.GeneralInfo.UnitSystem > eUnitSystem.SInewton Then MySn.S = 1.5
            MySn.SetSupport()

            ' Without a DesignSection no tag manager is available, and the element keeps its
            ' default Tag.
            If DS IsNot Nothing Then MySn.Tag = DS.TagManager.ReturnSetNextSupportElementTag

            MySP.Add(MySn)
        End Sub
        ''' <summary>
        ''' Needs exactly two tags. The start must be a Manhole-type item whose Support is a Pile or
        ''' Manhole, and the end must be the same. If the start check fails, MySn stays Nothing and
        ''' nothing is added.
        ''' </summary>
        Public Sub AddSupportElementColumn _
            (ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer,
             ByRef DS As DesignSection, ByRef ItemTagConnectList As List(Of String), OptAskMakeVertical As Boolean)

            Dim MySn As SupportElement = Nothing
            If ItemTagConnectList.Count <> 2 Then Exit Sub
            ' Any start item type other than Manhole leaves MySn as Nothing, which blocks the end
            ' branch through its IsNot Nothing check.
            Select Case DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList(0))
                Case eItemType.Manhole
                    Dim MySup As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList(0))
                    If MySup Is Nothing Then Exit Sub
                    If Not (MySup.Type = eSupportType.Pile Or MySup.Type = eSupportType.Manhole) Then Exit Sub
                    MySn = New SupportElement
                    Dim DX As Double = Math.Abs(MySup.X - x(0))
                    'Insert Path Beam 
                    MySn.ConnectionTypeStart = eItemType.Manhole
                    MySn.ConnectStartItemTag = ItemTagConnectList(0)
                    MySn.Type = ColumnElementType
                    MySn.StartNode.X = x(0)
                    ' The start height is taken from the support's Z, not from y(0). LOff1 is the
                    ' horizontal offset from the support, so support X = 10 and x(0) = 10.4 give
                    ' 0.4.
                    MySn.StartNode.Z = MySup.Z
                    MySn.LOff1 = Math.Abs(MySup.X - x(0))
                    MySn.SetStages(DS.GetNumberOfStages)
                    MySn.SetActive(MyN, DS.GetNumberOfStages, True)
                    MySn.S = 8
                    If DS.ProjectInfo.UnitSystem > eUnitSystem.SInewton Then MySn.S = 2
                ' Case 110 is a deliberate no-op.
                Case 110
                    'Nothing to do
            End Select

            'end Node
            If DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList(1)) = eItemType.Manhole Then 

                ' The element is added only if this lookup succeeds, the start element exists and
                ' the end support type is accepted.
                Dim MySup As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList(1))
                If MySup IsNot Nothing AndAlso MySn IsNot Nothing Then
                    If Not (MySup.Type = eSupportType.Pile Or MySup.Type = eSupportType.Manhole) Then Exit Sub
                    MySn.EndNode.X = x(1)
                    'Ask to make element vertical if slightly inclined
                    If OptAskMakeVertical Then
                        If MsgBox("Would you like to make the element vertical?",
                                              vbYesNo, MyProgName & ":  Option") = vbYes Then
                            ' Copies the start X to the end, so the column becomes exactly
                            ' vertical however the second point was picked.
                            MySn.EndNode.X = x(0)
                        End If
                    End If
                    MySn.Type = ColumnElementType
                    MySn.EndNode.Z = MySup.Z
                    ' Free length is the straight distance between the element's two nodes, taken
                    ' after both ends are set. For example, (2,0) to (2,-6) gives 6.
                    MySn.Lfree = Math.Sqrt((MySn.x1 - MySn.x2) ^ 2 + (MySn.z1 - MySn.z2) ^ 2)
                    MySn.LOff2 = Math.Abs(MySup.X - MySn.x2)
                    MySn.ConnectionTypeEnd = eItemType.Manhole
                    MySn.ConnectEndItemTag = ItemTagConnectList(1)
                    ' The angle is measured from the end node to the start node, then 180 is
                    ' subtracted, the same convention as the bolt routine.
                    MySn.Angle = FindAnglefromX(MySn.x2, MySn.z2, MySn.x1, MySn.z1) * 180 / pigreco - 180


                    MySn.SetSupport()
                    MySn.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                    MySP.Add(MySn)
                End If

            End If

        End Sub

        ''' <summary>
        ''' The start can be a Manhole or Pile support, an existing support element, or a bare pile
        ''' node. The end can be a support, an element or a pile node. In every case that reaches
        ''' SetSupport, S is reset from the width of the first slab.
        ''' </summary>
        Public Sub AddSupportElementSlabColumn _
            (ByRef P3 As Project3D_Deep, ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer,
             ByRef DS As DesignSection, ByRef ItemTagConnectList As List(Of String), OptAskMakeVertical As Boolean)

            Dim MySn As SupportElement = Nothing
            If ItemTagConnectList.Count <> 2 Then Exit Sub
            Select Case DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList(0))
                Case eItemType.Null
                    'nothing to do
                Case eItemType.Manhole
                    Dim MySup As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList(0))
                    If MySup Is Nothing Then Exit Sub
                    If Not (MySup.Type = eSupportType.Pile Or MySup.Type = eSupportType.Manhole) Then Exit Sub
                    MySn = New SupportElement
                    Dim DX As Double = Math.Abs(MySup.X - x(0))
                    'Insert Path Beam
                    MySn.ConnectionTypeStart = eItemType.Manhole
                    MySn.ConnectStartItemTag = ItemTagConnectList(0)
                    MySn.Type = eBeamType.Beam
                    MySn.StartNode.X = x(0)
                    MySn.StartNode.Z = MySup.Z
                    MySn.LOff1 = Math.Abs(MySup.X - x(0))
                    MySn.SetStages(DS.GetNumberOfStages)
                    MySn.SetActive(MyN, DS.GetNumberOfStages, True)
                    MySn.S = 8
                    If DS.ProjectInfo.UnitSystem > eUnitSystem.SInewton Then MySn.S = 2
                Case eItemType.SupportElement
                    Dim MySup As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, ItemTagConnectList(0))
                    If MySup Is Nothing Then Exit Sub
                    MySn = New SupportElement
                    Dim DX As Double = Math.Abs(MySup.x1 - x(0))
                    ' A missing start height is filled from the end point before the intersection,
                    ' and this writes into the caller's y array.
                    If Double.IsNaN(y(0)) Then y(0) = y(1)
                    Dim xcp As Double
                    Dim zcp As Double
                    ' Intersects the picked line with the existing element's segment. LOff1 is the
                    ' distance from that element's first node to the crossing point.
                    Call LineSegmentsIntesect(x(0), y(0), x(1), y(1), MySup.x1, MySup.z1, MySup.x2, MySup.z2, xcp, zcp)
                    'Insert Path Beam 
                    MySn.ConnectionTypeStart = eItemType.SupportElement
                    MySn.ConnectStartItemTag = ItemTagConnectList(0)
                    MySn.Type = eBeamType.Beam
                    MySn.StartNode.X = xcp
                    MySn.StartNode.Z = zcp
                    MySn.LOff1 = Math.Sqrt((MySup.x1 - xcp) ^ 2 + (MySup.z1 - zcp) ^ 2)
                    MySn.SetStages(DS.GetNumberOfStages)
                    MySn.SetActive(MyN, DS.GetNumberOfStages, True)
                    MySn.S = 8
                    If DS.ProjectInfo.UnitSystem > eUnitSystem.SInewton Then MySn.S = 2
                Case eItemType.Tunnel
                    'nothing to do

                Case eItemType.PileNode
                    ' A pile-node start has no tag, and its coordinates come straight from the
                    ' pick with zero offset.
                    MySn = New SupportElement
                    MySn.ConnectionTypeStart = eItemType.PileNode
                    MySn.ConnectStartItemTag = ""
                    MySn.Type = eBeamType.Beam
                    MySn.StartNode.X = x(0)
                    MySn.StartNode.Z = y(0)
                    MySn.LOff1 = 0
                    MySn.SetStages(DS.GetNumberOfStages)
                    MySn.SetActive(MyN, DS.GetNumberOfStages, True)
                    MySn.S = 1

                Case 110 'Ex Pier
                    'nothing to do

                Case Else
                    'nothing to do

            End Select

            ' Start types that build nothing, such as Null, Tunnel, 110 and the rest, end the
            ' routine here before the end tag is read.
            If MySn Is Nothing Then Exit Sub
            'end Node
            Select Case DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList(1))
                Case eItemType.Null
                    'nothing to do
                Case eItemType.Manhole
                    Dim MySup As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList(1))
                    If MySup IsNot Nothing Then
                        ' Returning here drops the element already started, so a wrong end support
                        ' type adds nothing.
                        If Not (MySup.Type = eSupportType.Pile Or MySup.Type = eSupportType.Manhole) Then Exit Sub
                        MySn.EndNode.X = x(1)
                        If OptAskMakeVertical Then
                            If MsgBox("Would you like to make the slab element vertical?",
                                                                 vbYesNo, MyProgName & ":  Option") = vbYes Then
                                MySn.EndNode.X = MySn.StartNode.X
                            End If
                        End If
                        MySn.Type = eBeamType.Beam
                        MySn.EndNode.Z = MySup.Z
                        MySn.Lfree = Math.Sqrt((MySn.x1 - MySn.x2) ^ 2 + (MySn.z1 - MySn.z2) ^ 2)
                        MySn.LOff2 = Math.Abs(MySup.X - MySn.x2)
                        MySn.ConnectionTypeEnd = eItemType.Manhole
                        MySn.ConnectEndItemTag = ItemTagConnectList(1)
                        MySn.Angle = FindAnglefromX(MySn.x2, MySn.z2, MySn.x1, MySn.z1) * 180 / pigreco - 180
                        ' S becomes the first slab's Bf times ConvDX, rounded to three decimals,
                        ' so at least one slab must exist. For example, Bf 0.3 with ConvDX 1 gives
                        ' 0.3.
                        MySn.S = Math.Round(P3.Slabs(0).Bf * P3.GeneralInfo.ConvDX, 3)

                        MySn.SetSupport()
                        MySn.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                        MySP.Add(MySn)
                    End If
                Case eItemType.SupportElement
                    Dim MySup As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, ItemTagConnectList(1))
                    If MySup IsNot Nothing Then
                        Dim xcp As Double
                        Dim zcp As Double
                        ' Uses the same picked line as the start case, so the element runs between
                        ' the two crossings on the connected elements.
                        Call LineSegmentsIntesect(x(0), y(0), x(1), y(1), MySup.x1, MySup.z1, MySup.x2, MySup.z2, xcp, zcp)

                        MySn.EndNode.X = xcp
                        MySn.EndNode.Z = zcp
                        MySn.LOff2 = Math.Sqrt((MySup.x1 - xcp) ^ 2 + (MySup.z1 - zcp) ^ 2)
                        MySn.Type = eBeamType.Beam
                        MySn.Lfree = Math.Sqrt((MySn.x1 - MySn.x2) ^ 2 + (MySn.z1 - MySn.z2) ^ 2)
                        MySn.ConnectionTypeEnd = eItemType.SupportElement
                        MySn.ConnectEndItemTag = ItemTagConnectList(1)
                        MySn.Angle = FindAnglefromX(MySn.x2, MySn.z2, MySn.x1, MySn.z1) * 180 / pigreco - 180
                        MySn.S = Math.Round(P3.Slabs(0).Bf * P3.GeneralInfo.ConvDX, 3)
                        MySn.SetSupport()
                        MySn.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                        MySP.Add(MySn)

                    End If

                Case eItemType.Tunnel
                    'nothing to do

                Case eItemType.PileNode
                    MySn.EndNode.X = x(1)
                    MySn.EndNode.Z = y(1)
                    MySn.Angle = FindAnglefromX(MySn.x2, MySn.z2, MySn.x1, MySn.z1) * 180 / pigreco - 180
                    'Ask to make element horizontal or vertical if slightly inclined
                    If OptAskMakeVertical Then
                        ' The absolute sine of the angle below 0.3 means within about 17.5 degrees
                        ' of horizontal, and above 0.7 means steeper than about 44.4 degrees.
                        ' Picks in between get no prompt.
                        If Math.Abs(Math.Sin(RAD(MySn.Angle))) < 0.3 Then
                            If MsgBox("Would you like to make the slab element horizontal?",
                                                                  vbYesNo, MyProgName & ":  Option") = vbYes Then
                                ' The angle is not recomputed before the vertical check, but the
                                ' two ranges do not overlap, so at most one prompt can appear.
                                MySn.EndNode.Z = MySn.StartNode.Z
                            End If
                        End If
                        If Math.Abs(Math.Sin(RAD(MySn.Angle))) > 0.7 Then
                            If MsgBox("Would you like to make the slab element vertical?",
                                                                  vbYesNo, MyProgName & ":  Option") = vbYes Then
                                MySn.EndNode.X = MySn.StartNode.X
                            End If
                        End If
                    End If
                    MySn.Type = eBeamType.Beam
                    MySn.Lfree = Math.Sqrt((MySn.x1 - MySn.x2) ^ 2 + (MySn.z1 - MySn.z2) ^ 2)
                    MySn.LOff2 = 0
                    ' A pile-node end records no connection type (-1) and no tag.
                    MySn.ConnectionTypeEnd = -1
                    MySn.ConnectEndItemTag = ""
                    ' The angle is recomputed after any snapping, so it matches the final end
                    ' node.
                    MySn.Angle = FindAnglefromX(MySn.x2, MySn.z2, MySn.x1, MySn.z1) * 180 / pigreco - 180
                    MySn.S = Math.Round(P3.Slabs(0).Bf * P3.GeneralInfo.ConvDX, 3)
                    MySn.SetSupport()
                    MySn.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                    MySP.Add(MySn)
                Case 110 'Ex Pier
                    'nothing to do

                Case Else
                    'nothing to do
            End Select


        End Sub

    End Class


End Module
