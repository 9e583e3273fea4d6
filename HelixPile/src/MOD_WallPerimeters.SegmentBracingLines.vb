Imports System.Runtime.CompilerServices
Imports System.Configuration
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Perimeters3D
Imports MitaRen
Imports System.Xml

Partial Module MOD_WallPerimeters

   Partial Public Class WallSegment

#Region ".................   MEMBERS ............."

      ' The members of this class are stored in various files and inherit the class WallSegment

#Region "............ Members in File ::MOD_WallPerimeters.vb"

                                    ' The Width Array WWidOud has a number of components dimensioned by the index of the WallSection IWX

      ' Interface force to add to the theorical interface force calculated by program

      ' classes for FEM connection generation
      ' IF changed (1: FromTopOfSoilOnly 2: FromBaseToe_To_BottomPileAxis) calculation of properties (interface force, pile axis,..) will be changed...
      '               1) does not compute FEM properties below the top of the soil but it assigns interface force at the bottom of the closest element adjacent to the bottom of the excavation 
      '               2) will compute FEM section properties also below the top of the excavation below the bottom of the base , but the areas and pile axis and height of elemnt in a region that has a positive thickness and allow DEEPEX to create a calculation model coherent with the actual pile. 
      '                  In the case of vertical support the area will be the section area divided by the element height. Pile axis will be at the center of of element. Interface Force will be same logic used for the first appraoch
      '                  The FEM analysis will change...
#End Region ' Members in File ::MOD_WallPerimeters

#Region "............ Members in other files ::as above File"

      ' In most cases the memberes derived from other files are copied and marked with COPY so 
      ' that when a member from other file is added on copies from DXL partial cluss 
      ' (for example) This member WhalllSEgments will be ready to added
#End Region ' Members in other files ::as above File

#End Region ' .................   MEMBERS .............

#Region ".................   FUNCTIONS & SUBROUTINES ............."


#Region "............ Functions & Subs in File ::MOD_WallPerimeters.vb"

      ''' <summary>
      ''' Returns the bottom points of the wall items in plan coordinates. Reference points are
      ''' chainages from the start node; each is lowered by its item height, rotated by the segment
      ''' angle from X and shifted to the start node. With IncludeStartEndPTS the end nodes are
      ''' added unless an item already sits on them.
      ''' </summary>
      Public Function GetWallItemPositionBottom(ByRef P3 As Project3D_Deep, IncludeStartEndPTS As Boolean, Optional OffsetForPileCenter As Boolean = False) As List(Of NODE)


         Dim n1 As NODE = GetStartVertexDX(P3.NODES, P3.NODES_VAR, True, P3)
         Dim n2 As NODE = GetEndVertexDX(P3.NODES, P3.NODES_VAR, True)
         Dim ElevN1 As Double = n1.Z
         Dim refPTS As List(Of Vertex)
         Dim SEGLIST As List(Of Integer)  ' THIS MIGHT BE THE INDEX OF THE ALIGNED NODES  - NOT SURE
         refPTS = P3.DxLinkWrap.GetSegmentReferencePoints(Me.Tag, SEGLIST, False, ElevN1, False)

         ' Each reference chainage moves back by the draw offset X of its item's wall section.
         ' Items beyond the last reference point, and sections whose tag is not found, are left as
         ' they are.
         If OffsetForPileCenter AndAlso refPTS IsNot Nothing Then
            Dim itemsDx As List(Of WallItemDx) = GetSegmentDx(P3).GetItemList()
            Dim lastRefIndex As Integer = refPTS.Count - 1
            If itemsDx IsNot Nothing Then
               For iItem = 0 To itemsDx.Count - 1
                  If iItem <= lastRefIndex Then
                     Dim sectionTag As String = itemsDx(iItem).GetWallSection().getTag()
                     Dim sectionIndex As Integer = Wall.ReturnIndexFromTag(P3.WallSections, sectionTag)
                     If sectionIndex >= 0 Then refPTS(iItem).x += -P3.WallSections(sectionIndex).GetDrawOffset(P3.GeneralInfo).X
                  End If
               Next
            End If
         End If

         ' REFERENCE POINTS DOEST NOT CONSIDER NODES - 
         ' Before continuing I have IS IS BETTER IF P3.DxLinkWrap.GetSegmentReferencePoints RETURN THE ALIGNED NODES
         If refPTS Is Nothing OrElse refPTS.Count = 0 Then Return New List(Of NODE)
         Dim StartIsPilePosition As Boolean = False
         ' Reference points measure distance from the start node, so a first chainage of exactly 0
         ' means an item sits on the start node and n1 is not inserted later.
         If refPTS(0).x = 0 Then StartIsPilePosition = True ' the reference PTS calculated from P3.DxLinkWrap.GetSegmentReferencePoint measure the distane from START NODE

         Dim EndIsPilePosition As Boolean = False
         Dim dist As Double = Mod_Math.Node_DistancePlan(n1, n2)
         ' Compared at 3 decimals, so a last chainage of 12.3449 and a plan length of 12.345 both
         ' give 12.345 and the end counts as an item position.
         If Math.Round(refPTS(refPTS.Count - 1).x, 3) = Math.Round(dist, 3) Then EndIsPilePosition = True


         ' USE THIS WHEN you have a segment cut and you go back to class MOD_3DprojeC..
         Dim MineCoord As New List(Of NODE)
         Dim angleFromX As Double = Mod_Math.FindAnglefromX(n1, n2)
         Dim TrialLenght As Double = L1
         Dim MyWsegm As WallSegmentDx = GetSegmentDx(P3)

         ' To obtain accurate orientation of the wall withonly two nodes (or nodes VRR)
         ' you have to follow the vertex (taking into account their angle of orientation
         If MyWsegm IsNot Nothing Then
            For Each ve In refPTS
               ' Reference z values are shifted by the segment transform z before the item heights
               ' are subtracted below.
               ve.z += MyWsegm.Transform.Position.z
            Next
         End If
         ' TrialLenght is the fallback item height. It is the first item of Items if there is one,
         ' otherwise the first item of the segment Dx, otherwise L1. A negative height also falls
         ' back to L1.
         If Items IsNot Nothing Then
            If Items.ItemList IsNot Nothing Then
               If Items.ItemList.Count > 0 Then
                  TrialLenght = Items.ItemList(0).Dimension.z
               ElseIf MyWsegm IsNot Nothing Then
                  TrialLenght = MyWsegm.ItemList(0).Dimension.z
                  If TrialLenght < 0 Then TrialLenght = L1
               End If
            End If
         Else
            If MyWsegm IsNot Nothing Then
               TrialLenght = MyWsegm.ItemList(0).Dimension.z
               If TrialLenght < 0 Then TrialLenght = L1
            End If
         End If

         TrialLenght = Math.Round(TrialLenght, 5)
         ' The end nodes are lowered by the same fallback height, so inserted start and end points
         ' lie near item-bottom level.
         n1.Z += -TrialLenght
         n2.Z += -TrialLenght
         Dim nline As Integer = -1
         Dim wL As Double
         For Each ve In refPTS
            nline += 1
            wL = TrialLenght
            If MyWsegm IsNot Nothing Then
               ' Items are matched to reference points by position. A point with no item at that
               ' position, or an item with a negative height, uses TrialLenght. Example: z 0.0
               ' with a height of 12.5 gives a bottom z of -12.5.
               If MyWsegm.ItemList.Count - 1 >= nline Then
                  wL = Math.Round(MyWsegm.ItemList(nline).Dimension.z, 5)
                  If wL < 0 Then wL = TrialLenght
               End If
            End If
            ' Y is 0 because the points are built along the local axis of the segment and are only
            ' placed in plan by the rotation below.
            MineCoord.Add(New NODE(False) With {.X = ve.x, .Y = 0.0, .Z = ve.z - wL})
         Next

         ' Rotation is about the origin (0,0) by the angle of n1 to n2, and the shift to n1 comes
         ' after it. For a 90 degree segment, local chainage 3 becomes (0, 3) and then n1 + (0,
         ' 3). Shifting first would rotate about the wrong point.
         If angleFromX <> 0 Then
            Dim xc As Double = 0.0
            Dim yc As Double = 0.0
            Mod_Math.Rotate_CoordinatesMult(MineCoord, xc, yc, angleFromX)
         End If

         ' Sposta tutto nel punto
         For Each n In MineCoord
            n.X = n.X + n1.X
            n.Y = n.Y + n1.Y
         Next

         If IncludeStartEndPTS Then
            If StartIsPilePosition = False Then MineCoord.Insert(0, n1)
            If EndIsPilePosition = False Then
               ' The appended end node takes the Z of the last item bottom, not its own lowered
               ' elevation.
               If MineCoord.Count > 0 Then n2.Z = MineCoord(MineCoord.Count - 1).Z
               MineCoord.Add(n2)
            End If
         End If

         ' If the first and last points share X (or Y) exactly, all points are snapped to that
         ' value. This removes rotation drift on segments parallel to the Y (or X) axis.
         If MineCoord.Count > 1 Then
            If MineCoord(0).X = MineCoord(MineCoord.Count - 1).X Then
               For nv = 1 To MineCoord.Count - 1
                  MineCoord(nv).X = MineCoord(0).X
               Next
            End If
            If MineCoord(0).Y = MineCoord(MineCoord.Count - 1).Y Then
               For nv = 1 To MineCoord.Count - 1
                  MineCoord(nv).Y = MineCoord(0).Y
               Next
            End If
         End If

         Return MineCoord

      End Function
      ''' <summary>
      ''' Return the point in plan coorinate at the WallItem find along its axis in the wallSegment
      ''' </summary>
      ''' <param name="wl"></param>
      ''' <param name="wx"></param>
      ''' <param name="P3"></param>
      ''' <returns></returns>
      Public Function GetPlanNodeAtWallitem(ByRef wl As WallItemDx, ByRef wx As WallSegmentDx, ByRef P3 As Project3D_Deep) As NODE
         ' The chainage is taken at the item centre: position x plus half the wall width W. An
         ' unknown section tag gives no adjustment.
         Dim myWall As Wall = Wall.ReturnFromTag(P3.WallSections, wl.SectionTag)
         Dim adjustForHalfSize As Double = 0.0
         If myWall IsNot Nothing Then adjustForHalfSize = myWall.W / 2
         Dim actualItemChainage = wl.Transform.Position.x + adjustForHalfSize
         Dim nn1 As NODE = GetStartVertexDX(P3.NODES, P3.NODES_VAR)
         Dim nn2 As NODE = GetEndVertexDX(P3.NODES, P3.NODES_VAR)
         Dim nchainage As New NODE(False)
         Mod_Math.Find_NodeBetweenNodes(nn1, nn2, actualItemChainage, nchainage, False)


         Dim ElevN1 As Double = nn1.Z
         Dim SelectionList As List(Of Integer)
         Dim reflevels = P3.DxLinkWrap.GetSegmentReferencePoints(Me.Tag, SelectionList, False, ElevN1, False)
         ' If no reference points are returned, the project is initialised once and the query is
         ' repeated.
         If reflevels Is Nothing Then
            P3.InitializeFromProject()
            reflevels = P3.DxLinkWrap.GetSegmentReferencePoints(Me.Tag, SelectionList, False, ElevN1, False)
         End If
         For i = 0 To wx.ItemList.Count - 1
            If wx.ItemList(i).Tag = wl.Tag Then
               nchainage.Z = ElevN1 + reflevels(i).z
               Exit For
            End If
         Next
         ' The returned Z is always the start vertex elevation ElevN1.
         nchainage.Z = ElevN1
         Return nchainage
      End Function
      ''' <summary>
      ''' The segment's own DS index is used only when UseCustomDS is set; otherwise the perimeter's
      ''' index is used.
      ''' </summary>
      Public Function GetDSindex(ByRef WP As WallPerimeter) As Integer
         If UseCustomDS Then Return DSindex Else Return WP.DS_Index
      End Function
      ''' <summary>
      ''' Same rule as GetDSindex, applied to the wall index.
      ''' </summary>
      Public Function GetWallindex(ByRef WP As WallPerimeter) As Integer
         If UseCustomDS Then Return WallIndex Else Return WP.W_Index
      End Function
      Public Sub SetBracingLinesFromDS(ByRef WP As WallPerimeter, ByRef DS() As DesignSection, ByRef NN As List(Of NODE),
                                       ByRef NV As List(Of NODE_VAR), ByRef P3 As Project3D_Deep)
         ' The DS() array contains a custom design section if available
         ' if no custom ds exist take the original ds
         Dim segmentDsIndex = GetDSindex(WP) ' This is the index relative to a wallSegment.
         Dim Windex As Integer = GetWallindex(WP)

         ' Cleared first so repeated calls do not pile up lines. segmentDsIndex must be a valid
         ' index into DS.
         BracingLines.Clear() ' reset all previous bracing lines extracted
         SetBracingLinesFromDS(WP, DS(segmentDsIndex), NN, NV, Windex, P3)
      End Sub
      Public Sub SetAnchorCoordinatesFromBracingLines(ByRef P3 As Project3D_Deep)
         If Me.BracingLines.Count = 0 Then Exit Sub
         For i = 0 To BracingLines.Count - 1
            Project3D_Utilities.BracingLineUtilities.BraceLineAdjustSupportElevationOnLine(BracingLines(i), P3.Anchors3D, P3.Struts3D)
         Next
      End Sub
      ''' <summary>
      ''' Set all bracing lines related to a WallPerimeter Segment (only for the general WallPerimeter DS() = WP.DesignSection
      ''' </summary>
      ''' <param name="WP"></param>
      ''' <param name="DS"></param>
      ''' <param name="NN"></param>
      ''' <param name="NV"></param>
      ''' <param name="Windex"></param>
      Public Sub SetBracingLinesFromDS(ByRef WP As WallPerimeter, ByRef DS As DesignSection, ByRef NN As List(Of NODE),
                                       ByRef NV As List(Of NODE_VAR), ByRef Windex As Integer, ByRef P3 As Project3D_Deep)


         Dim FLP As New List(Of Integer)
         'rearranged to consider support greater than 4cm
         FLP = DS.ListOfSupportsAtWallWithoutStages(Windex, True)

         Dim val As BracingLine3D
         If FLP.Count > 0 Then
            For i = 0 To FLP.Count - 1
               val = New BracingLine3D()
               val = SetBracingLineBasic(DS.Supports(FLP(i)).Z, NN, NV, FLP(i))
               val.Name = "LEVEL " & (i + 1) & ": Elev. " & Math.Round(DS.Supports(FLP(i)).Z, 3)
               AddBracingLine(P3, val)
            Next
         End If


      End Sub

      Public Sub AddBracingLine(ByRef P3 As Project3D_Deep, ByRef val As BracingLine3D, Optional DoNotSetTag As Boolean = False)
         ' Every added line takes the next tag from P3.CounterNextBracingLine. Pass True to keep
         ' the tag the line already has.
         If DoNotSetTag = False Then val.SetTag(P3.CounterNextBracingLine)
         BracingLines.Add(val)
      End Sub

      Public Sub AddBracingLine(ByRef P3 As Project3D_Deep, ElevZ As Double, MyName As String, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR))
         Dim val As BracingLine3D
         val = New BracingLine3D()
         ' SPindex -1 marks a line with no support, so no wale loading pattern is copied.
         val = SetBracingLineBasic(ElevZ, NN, NV, -1)
         val.Name = MyName
         AddBracingLine(P3, val)
      End Sub
      ''' <summary>
      ''' Add bracing line from non supported DS levels 
      ''' </summary>
      Public Function SetBracingLineBasic(ByRef Elev As Double,
                                          ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                          ByRef SPindex As Integer) As BracingLine3D

         Dim val As New BracingLine3D()
         Dim n1 As NODE = GetStartVertexDX(NN, NV)
         Dim n2 As NODE = GetEndVertexDX(NN, NV)
         val.SetFromTwoNodes(n1, n2, Elev)
         ' The pattern source uses the DSindex field directly, not the result of GetDSindex.
         If SPindex >= 0 Then val.SetWaleLoadingPatternFromOne(DSindex, SPindex, n1, n2, True) ' copy the pattern if available
         Return val
      End Function

      Public Sub ResetBracingLineCoordinates(ByRef P3 As Project3D_Deep)
         If Me.BracingLines.Count = 0 Then Exit Sub
         Dim n1 As NODE = GetStartVertexDX(P3.NODES, P3.NODES_VAR)
         Dim n2 As NODE = GetEndVertexDX(P3.NODES, P3.NODES_VAR)
         For i = 0 To Me.BracingLines.Count - 1
            BracingLines(i).SetPTdrawCoordinatesFromPoints(n1, n2)
         Next
      End Sub

      Public Sub ResetBracingLineTags(ByRef p3 As Project3D_Deep)
         If Me.BracingLines.Count = 0 Then Exit Sub
         For i = 0 To Me.BracingLines.Count - 1
            ' Every line gets a fresh tag. Anything still holding an old tag will no longer find
            ' the line through ReturnMathingBracingLine.
            BracingLines(i).SetTag(p3.CounterNextBracingLine)
         Next
      End Sub
      Public Sub ResetBracingLineTags(ByRef OrigList As List(Of String), ByRef P3 As Project3D_Deep)
         If Me.BracingLines.Count = 0 Then Exit Sub
         For i = 0 To Me.BracingLines.Count - 1
            ' Old tags are appended to OrigList in the same order as the lines, so the old tag of
            ' BracingLines(i) is at OrigList(start count + i).
            OrigList.Add(BracingLines(i).Tag)
            BracingLines(i).SetTag(P3.CounterNextBracingLine)
         Next
      End Sub

      ''' <summary>
      ''' Returns the first line with a matching tag. Returns Nothing when the list is missing or no
      ''' tag matches.
      ''' </summary>
      Public Function ReturnMathingBracingLine(ByRef tagToMatch As String) As BracingLine3D
         If BracingLines Is Nothing Then Return Nothing
         For Each bl In BracingLines
            If bl.Tag = tagToMatch Then Return bl
         Next
         Return Nothing
      End Function
      ''' <summary>
      ''' Used to determine which segment a perimeter p refers
      ''' </summary>
      Public Function SegmentMatchesPerimeterNodes(ByRef PER As Perimeter3D) As Boolean
         ' True when any perimeter point has the same node index and VAR flag as either end of
         ' this segment.
         For i = 0 To PER.PTS.Count - 1
            If PER.IsVAR(i) = Me.IsVar1() And PER.N1(i) = Me.N1() Then
               Return True
            End If

            If PER.IsVAR(i) = Me.IsVar2() And PER.N1(i) = Me.N2() Then
               Return True
            End If
         Next
         ' Nothing returned from a Boolean function converts to False.
         Return Nothing
      End Function
      Public Function GetWallItemDXRelativePosition(ByRef wItm As MitaRen.WallItemDx, AdjustForWallSize As Boolean) As Vertex

         Dim V_pos As Vertex = wItm.Transform.Position
         Dim V_wallSize As Vertex
         ' If the reference point lookup throws, V_wallSize stays Nothing and half of the item's X
         ' and Y dimensions is used instead.
         Try
            V_wallSize = wItm.GetWallSection.GetReferencePoint()
         Catch ex As Exception

         End Try
         ' Adjustments go to the clone, and the result is the item position plus, optionally, the
         ' section reference point.
         Dim V_total As Vertex = V_pos.Clone
         If AdjustForWallSize Then
            If V_wallSize IsNot Nothing Then
               V_total.x += V_wallSize.x
               V_total.y += V_wallSize.y
            Else
               V_total.x += wItm.Dimension.x / 2
               V_total.y += wItm.Dimension.y / 2
            End If
         End If

         Return V_total
      End Function

      ''' <summary>
      ''' The ID attribute of each segment is its 0-based position in v. A Nothing list still writes
      ''' an empty element.
      ''' </summary>
      Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef v As List(Of WallSegment), ByRef P3 As Project3D_Deep)
         wn.WriteStartElement(GENNAME)
         wn.WriteAttributeString("ID", ID)

         'Writing the list of objects, in this case wall segments
         If v IsNot Nothing Then
            Dim count As Integer = -1
            For Each mine In v
               count += 1
               mine.WriteToXML(wn, "WallSegment", count, P3)
            Next
         End If

         wn.WriteEndElement()

      End Sub
      Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef v As List(Of WallSegment), ByRef P3 As Project3D_Deep)
         ' v is emptied first. Only "WallSegment" children are read, in file order; other nodes
         ' are ignored.
         v.Clear()
         For Each xNode As XmlNode In wn
            Select Case xNode.LocalName
               Case "WallSegment"
                  Dim mine As New WallSegment(" ")
                  mine.ReadXML(xNode.ChildNodes, P3)
                  v.Add(mine)
            End Select
         Next
      End Sub
      ''' <summary>
      ''' Items are written only when the segment Dx is found. StageManager, SEGS, MyAreaLoads and
      ''' Cuts are skipped when Nothing. StartPT, EndPT and both FEM connections are always written,
      ''' so they must be set.
      ''' </summary>
      Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef P3 As Project3D_Deep)

         wn.WriteStartElement(GENNAME)
         wn.WriteAttributeString("ID", ID)
         wn.WriteElementString("Name", Me.Name)
         wn.WriteElementString("Tag", Me.Tag)
         Me.StartPT.WriteToXML(wn, "StartPT", "StartPT")
         Me.EndPT.WriteToXML(wn, "EndPT", "EndPT")
         wn.WriteElementString("L1", Me.L1)
         wn.WriteElementString("L2", Me.L2)
         wn.WriteElementString("ToeType", Me.ToeType)
         wn.WriteElementString("UseCustomDS", Me.UseCustomDS)
         wn.WriteElementString("DSindex", Me.DSindex)
         wn.WriteElementString("WallIndex", Me.WallIndex)
         wn.WriteElementString("UseIndividualElements", Me.UseIndividualElements)
         Dim mysegm As WallSegmentDx = GetSegmentDx(P3)
         If mysegm IsNot Nothing Then WriteWallSegmentDXtoXML(wn, mysegm, "Items", "WallSegmentDX")

         BracingLine3D.WriteXMLlist(wn, "BracingLines", "list", Me.BracingLines)

         wn.WriteElementString("ArchMode", Me.ArchMode)
         wn.WriteElementString("ConsiderArchOnStart", Me.ConsiderArchOnStart)
         wn.WriteElementString("ConsiderArchOnEnd", Me.ConsiderArchOnEnd)
         wn.WriteElementString("ArchPercentAtCorner", Me.ArchPercentAtCorner)
         wn.WriteElementString("ArchPercentAtCenter", Me.ArchPercentAtCenter)
         wn.WriteElementString("ArchUser_aByH", Me.ArchUser_aByH)
         wn.WriteElementString("LinkedDSpassWorstLoad", Me.LinkedDSpassWorstLoad)
         wn.WriteElementString("DoNotLinkToDesignSection", Me.DoNotLinkToDesignSection)
         wn.WriteElementString("WallSectionTag", Me.WallSectionTag)
         wn.WriteElementString("WallSectionIndex", Me.WallSectionIndex)
         wn.WriteElementString("AllignWithNodes", Me.AllignWithNodes)
         If StageManager IsNot Nothing Then StageManager.WriteToXML(wn, "StageManager", "StageManager")
         wn.WriteElementString("UseCustomElevationStart", Me.UseCustomElevationStart)
         wn.WriteElementString("StartElevation", Me.StartElevation)
         wn.WriteElementString("EndElevation", Me.EndElevation)
         wn.WriteElementString("OverrideInterface", Me.OverrideInterface)
         wn.WriteElementString("UserInterface", Me.UserInterface)
         wn.WriteElementString("ConnectionStartFixityType", ConnectionStartFixityType)
         wn.WriteElementString("ConnectionEndFixityType", ConnectionEndFixityType)

         ' ADDED MAY_2023
         If Me.SEGS IsNot Nothing Then WallElement3D.WriteToXMLlist(wn, SEGS, "SEGS") ' WHEN SETTING IN THE FEM MODEL THIS WILL BE EMPTIED
         If MyAreaLoads IsNot Nothing Then WallAreaLoad3D.WriteXMLlist(wn, "MyAreaLoads", MyAreaLoads)
         If Cuts IsNot Nothing Then SectionForExtraction.WriteXMLlist(wn, Cuts, "Cuts")
         wn.WriteElementString("FEM_MODEL_APPROACH", Me.FEM_MODEL_APPROACH)
         Me.FEMConnectStart.WriteToXML(wn, "Start", "FEMconnectStart")
         Me.FEMConnectEND.WriteToXML(wn, "End", "FEMconnectEnd")

         wn.WriteElementString("IgnoreLagging", Me.IgnoreLagging)

         wn.WriteEndElement()
      End Sub
#End Region ' Functions & Subs in File ::MOD_WallPerimeters.vb

#Region "............ Functions & Subs in other files ::as above File"
#End Region ' Functions & Subs in other files ::as above File

#End Region ' .................   FUNCTIONS & SUBROUTINES .............

   End Class

End Module
