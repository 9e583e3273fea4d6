' Manages the vertical stack of WallElement3D items that a WallSegment holds in SEGS, and supplies
' geometry helpers for interface values, line intersections, cut outlines and FEM perimeter nodes.
' The base segment runs from the start vertex Z (top) down by the base wall length (bottom). The
' Get*WithElements and *ItemIndex functions find the element that reaches past those limits. The
' add methods use that element to place a new item and to link the two neighbours to each other
' through connection-type constants and tags. WallElement3D supplies the fields, the shared tag
' counter, cloning and XML writing that these methods rely on.
Imports System.Xml
Imports HelixPile.MOD_WallPerimeters
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_NodeClass
Imports MitaRen

Partial Module MOD_WallPerimeters


    Partial Public Class WallSegment

        ''' <summary>
        ''' Returns UserInterface when OverrideInterface is set. Otherwise it finds the wall whose
        ''' tag matches WallSectionTag and passes the wall's converted width, its beam D and
        ''' MyI.RoundDX to the wall type class's ReturnInterfaceR. The array overload below repeats
        ''' these steps exactly, so any change must be made in both.
        ''' </summary>
        Public Function ReturnInterfaceValue(ByRef wl As List(Of Wall), ByRef MyI As ProjectInformation) As Double


            If (OverrideInterface) Then
                ReturnInterfaceValue = UserInterface
                Exit Function
            End If

            Dim MyW As MOD_Walls.Wall = Wall.ReturnFromTag(wl, WallSectionTag)
            If IsNothing(MyW) Then
                ' With no matching wall the value falls back to a fixed 0.5 rather than failing.
                ReturnInterfaceValue = 0.5
            Else

                Dim DRAW_ACTUAL_DIAMETER As Double = MyW.Beam.D

                ' Only the width is scaled by ConvLD; the beam diameter goes to ReturnInterfaceR
                ' as stored.
                Dim DRAW_WIDTH As Double = MyW.W * MyI.ConvLD

                ReturnInterfaceValue = WallTypeClasses(MyW.WallTypeClassIndex).ReturnInterfaceR(DRAW_WIDTH, DRAW_ACTUAL_DIAMETER, MyI.RoundDX)
            End If


        End Function
        ''' <summary>
        ''' Array overload of the list version above, with identical override, fallback and lookup
        ''' rules.
        ''' </summary>
        Public Function ReturnInterfaceValue(ByRef wl As Wall(), ByRef MyI As ProjectInformation) As Double

            If (OverrideInterface) Then
                ReturnInterfaceValue = UserInterface
                Exit Function
            End If

            Dim MyW As MOD_Walls.Wall = Wall.ReturnFromTag(wl, WallSectionTag)
            If IsNothing(MyW) Then
                ReturnInterfaceValue = 0.5
            Else

                Dim DRAW_ACTUAL_DIAMETER As Double = MyW.Beam.D

                Dim DRAW_WIDTH As Double = MyW.W * MyI.ConvLD

                ReturnInterfaceValue = WallTypeClasses(MyW.WallTypeClassIndex).ReturnInterfaceR(DRAW_WIDTH, DRAW_ACTUAL_DIAMETER, MyI.RoundDX)
            End If
        End Function


        ''' <summary>
        ''' Starts from the base segment's bottom and lowers it to any element bottom found below
        ''' it. Example: base bottom -10 and element bottoms -8, -15, -15 give -15 with ItmInx 1,
        ''' because the strict &lt; keeps the first of equal bottoms.
        ''' </summary>
        Public Function GetBottomElevationWithElements(ByRef P3 As Project3D_Deep, ByRef iWP As Integer, Optional ByRef ItmInx As Integer = -1) As Double

            Dim zBot As Double = GetBottomElevationStart(P3, iWP)
            Dim ind As Integer = -1
            Dim indsel As Integer = -1
            For Each S As WallElement3D In SEGS
                ind += 1
                If S.Bottom < zBot Then
                    zBot = S.Bottom
                    indsel = ind
                End If
            Next

            ' -1 means no element reaches below the base, so the base segment itself is the lowest
            ' part. AddWallElementAuto branches on this.
            ItmInx = indsel

            GetBottomElevationWithElements = zBot

        End Function

        ''' <summary>
        ''' Mirror of GetBottomElevationWithElements. It raises the base top to the highest element
        ''' top and reports that element's SEGS index, or -1 if the base top stays highest.
        ''' </summary>
        Public Function GetTopElevationWithElements(ByRef P3 As Project3D_Deep, ByRef iWP As Integer, Optional ByRef ItmInx As Integer = -1) As Double

            Dim zTop As Double = GetTopElevationStart(P3, iWP)
            Dim ind As Integer = -1
            Dim indsel As Integer = -1
            For Each S As WallElement3D In SEGS
                ind += 1
                If S.Top > zTop Then
                    zTop = S.Top
                    indsel = ind
                End If
            Next

            ItmInx = indsel

            GetTopElevationWithElements = zTop


        End Function




        ''' <summary>
        ''' Only PositionOption 0 is handled; any other value adds nothing. An element whose bottom
        ''' lies below the current lowest point is attached underneath, and one whose top lies above
        ''' the current highest point is attached on top. An element inside the current range is not
        ''' added at all.
        ''' </summary>
        Public Sub AddWallElementAuto(ByRef P3 As Project3D_Deep, ByRef iWP As Integer, ByRef o As WallElement3D)


            Select Case o.PositionOption

                Case 0

                    Dim zTop As Double
                    Dim zBot As Double
                    Dim indTOP As Integer = -1
                    Dim indBOT As Integer = -1
                    zTop = GetTopElevationWithElements(P3, iWP, indTOP)
                    zBot = GetBottomElevationWithElements(P3, iWP, indBOT)

                    If o.Bottom < zBot Then

                        If indBOT >= 0 Then

                            ' Elevations are compared after rounding to 3 decimals. For example,
                            ' 2.0004 and 2.0001 both become 2.0 and count as touching.
                            If Math.Round(SEGS(indBOT).Bottom, 3) = Math.Round(o.Top, 3) Then

                                ' The link is written on both sides so either element can find its
                                ' neighbour by tag.
                                o.TOP_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLELEM
                                o.TOP_CONNECTED_ITEM_TAG = SEGS(indBOT).Tag

                                SEGS(indBOT).BOT_CONNECTED_ITEM_TAG = o.Tag
                                SEGS(indBOT).BOT_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLELEM

                            Else
                                o.TOP_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_NOTCONNECTED
                                o.TOP_CONNECTED_ITEM_TAG = ""
                            End If

                        Else

                            ' No element lies below, so zBot is the base bottom. Touching it links
                            ' to the wall segment with an empty tag, whereas AddWallElementToBOT
                            ' stores the segment's Tag.
                            If Math.Round(zBot, 3) = Math.Round(o.Top, 3) Then
                                o.TOP_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLSEG
                                o.TOP_CONNECTED_ITEM_TAG = ""
                            Else
                                o.TOP_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_NOTCONNECTED
                                o.TOP_CONNECTED_ITEM_TAG = ""
                            End If


                        End If


                        ' The default name uses the count before adding; with 3 items it becomes
                        ' "WEL4".
                        If o.Name = "" Then o.Name = "WEL" & CStr(SEGS.Count + 1)
                        SEGS.Add(o)
                        ' Leaving here means an element that also reaches above zTop is treated
                        ' only as a bottom addition.
                        Exit Sub

                    End If

                    ' Reached only when o.Bottom is not below zBot.
                    If o.Top > zTop Then

                        If indTOP >= 0 Then

                            If Math.Round(SEGS(indTOP).Top, 3) = Math.Round(o.Bottom, 3) Then

                                o.BOT_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLELEM
                                o.BOT_CONNECTED_ITEM_TAG = SEGS(indTOP).Tag

                                SEGS(indTOP).TOP_CONNECTED_ITEM_TAG = o.Tag
                                SEGS(indTOP).TOP_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLELEM

                            Else
                                o.BOT_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_NOTCONNECTED
                                o.BOT_CONNECTED_ITEM_TAG = ""
                            End If

                        Else

                            If Math.Round(zTop, 3) = Math.Round(o.Bottom, 3) Then
                                o.BOT_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLSEG
                                o.BOT_CONNECTED_ITEM_TAG = ""
                            Else
                                o.BOT_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_NOTCONNECTED
                                o.BOT_CONNECTED_ITEM_TAG = ""
                            End If


                        End If

                        If o.Name = "" Then o.Name = "WEL" & CStr(SEGS.Count + 1)
                        SEGS.Add(o)

                    End If

            End Select


        End Sub


        ''' <summary>
        ''' Appends a new tagged element above the current highest point. Its bottom is the top of
        ''' the highest element, or the base top when none is higher. Its top is bottom + UseDefSize
        ''' when UseHeight is set, or UseDefSize used directly as an elevation. Example: base top 0,
        ''' no elements, defaults give an element from 0 to 5.
        ''' </summary>
        Public Sub AddWallElementToTop(ByRef P3 As Project3D_Deep, ByRef iWP As Integer, Optional UseHeight As Boolean = True, Optional UseDefSize As Double = 5.0, Optional ActivationStage As Integer = -1)

            Dim Inx As Integer = TopElementItemIndex(P3, iWP)
            Dim nw As New WallElement3D(True)

            ' -1 covers both an empty SEGS and elements that all stay within the base top.
            If Inx < 0 Then
                nw.BOT_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLSEG
                nw.BOT_CONNECTED_ITEM_TAG = Tag
                nw.Bottom = GetTopElevationStart(P3, iWP)
            Else
                nw.BOT_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLELEM
                nw.BOT_CONNECTED_ITEM_TAG = SEGS(Inx).Tag
                nw.Bottom = SEGS(Inx).Top
                SEGS(Inx).TOP_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLELEM
                SEGS(Inx).TOP_CONNECTED_ITEM_TAG = nw.Tag
            End If

            ' With UseHeight False, UseDefSize is an absolute elevation, not a length.
            If UseHeight Then
                nw.Top = nw.Bottom + UseDefSize
            Else
                nw.Top = UseDefSize
            End If

            nw.UseMainWallSection = True

            ' A negative ActivationStage (the default -1) leaves the stage manager as constructed.
            If ActivationStage >= 0 Then nw.StageManager.ActivateFromStage(ActivationStage)

            nw.Name = "WTOP" & CStr(SEGS.Count + 1)

            ' The section settings come from the last item in SEGS by insertion order, which need
            ' not be the element just linked to. They replace the True set above.
            If SEGS.Count > 0 Then
                Dim indl As Integer = SEGS.Count - 1
                nw.WallSectionTag = SEGS(indl).WallSectionTag
                nw.UseMainWallSection = SEGS(indl).UseMainWallSection
            End If

            SEGS.Add(nw)


        End Sub

        ''' <summary>
        ''' Mirror of AddWallElementToTop for the underside. The new top is the lowest element
        ''' bottom or the base bottom, and UseDefBottomSize is a length or an absolute bottom
        ''' elevation depending on UseHeight.
        ''' </summary>
        Public Sub AddWallElementToBOT(ByRef P3 As Project3D_Deep, ByRef iWP As Integer, Optional UseHeight As Boolean = True, Optional UseDefBottomSize As Double = 5.0, Optional ActivationStage As Integer = -1)

            Dim Inx As Integer = LowestElementItemIndex(P3, iWP)
            Dim nw As New WallElement3D(True)

            If Inx < 0 Then
                nw.TOP_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLSEG
                nw.TOP_CONNECTED_ITEM_TAG = Tag
                nw.Top = GetBottomElevationStart(P3, iWP)
            Else
                nw.TOP_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLELEM
                nw.TOP_CONNECTED_ITEM_TAG = SEGS(Inx).Tag
                nw.Top = SEGS(Inx).Bottom
                SEGS(Inx).BOT_CONNECTION_TYPE = WallElement3D.CONNECTIONTYPE_WALLELEM
                SEGS(Inx).BOT_CONNECTED_ITEM_TAG = nw.Tag
            End If

            If UseHeight Then
                ' Example: top -10 and default size 5 give bottom -15.
                nw.Bottom = nw.Top - UseDefBottomSize
            Else
                nw.Bottom = UseDefBottomSize
            End If

            nw.UseMainWallSection = True
            If ActivationStage >= 0 Then nw.StageManager.ActivateFromStage(ActivationStage)
            nw.Name = "WBOT" & CStr(SEGS.Count + 1)

            If SEGS.Count > 0 Then
                Dim indl As Integer = SEGS.Count - 1
                nw.WallSectionTag = SEGS(indl).WallSectionTag
                nw.UseMainWallSection = SEGS(indl).UseMainWallSection
            End If
            SEGS.Add(nw)


        End Sub

        ''' <summary>
        ''' The base top elevation is the Z of the start vertex resolved from NODES and NODES_VAR.
        ''' </summary>
        Public Function GetTopElevationStart(ByRef P3 As Project3D_Deep, ByRef iWP As Integer) As Double

            GetTopElevationStart = GetStartVertexDX(P3.NODES, P3.NODES_VAR).Z
        End Function

        ''' <summary>
        ''' The base bottom is the start Z minus the base wall length of perimeter iWP. Example: Z 2
        ''' with length 12 gives -10.
        ''' </summary>
        Public Function GetBottomElevationStart(ByRef P3 As Project3D_Deep, ByRef iWP As Integer) As Double

            GetBottomElevationStart = GetStartVertexDX(P3.NODES, P3.NODES_VAR).Z - ReturnBaseWallLength(P3.WallPerimeters(iWP), P3.DesignSections)

        End Function

        ''' <summary>
        ''' Returns the same index as GetBottomElevationWithElements, and adds an early -1 for an
        ''' empty SEGS.
        ''' </summary>
        Public Function LowestElementItemIndex(ByRef P3 As Project3D_Deep, ByRef iWP As Integer) As Integer

            If SEGS.Count = 0 Then
                LowestElementItemIndex = -1
                Exit Function
            End If

            Dim IndBot As Integer = -1
            Dim ZTop As Double = GetTopElevationStart(P3, iWP)
            Dim ZBot As Double = GetBottomElevationStart(P3, iWP)

            For i As Integer = 0 To SEGS.Count - 1
                If SEGS(i).Bottom < ZBot Then
                    ZBot = SEGS(i).Bottom
                    IndBot = i
                End If
            Next

            LowestElementItemIndex = IndBot
        End Function
        ''' <summary>
        ''' Returns the same index as GetTopElevationWithElements. ZBot is computed but takes no
        ''' part in the search.
        ''' </summary>
        Public Function TopElementItemIndex(ByRef P3 As Project3D_Deep, ByRef iWP As Integer) As Integer

            If SEGS.Count = 0 Then
                TopElementItemIndex = -1
                Exit Function
            End If

            Dim IndTop As Integer = -1
            Dim ZTop As Double = GetTopElevationStart(P3, iWP)
            Dim ZBot As Double = GetBottomElevationStart(P3, iWP)
            Dim ZMax As Double = ZTop
            For i As Integer = 0 To SEGS.Count - 1
                If SEGS(i).Top > ZMax Then
                    ZMax = SEGS(i).Top
                    IndTop = i
                End If
            Next

            TopElementItemIndex = IndTop
        End Function

        ''' <summary>
        ''' Passes the base top and bottom along with SEGS, so the returned integers index into
        ''' SEGS.
        ''' </summary>
        Public Function ListOfItemsAtElevation(ByRef EL As Double, ByRef P3 As Project3D_Deep, ByRef iWP As Integer) As List(Of Integer)


            Dim ZTop As Double = GetTopElevationStart(P3, iWP)
            Dim ZBot As Double = GetBottomElevationStart(P3, iWP)

            ListOfItemsAtElevation = WallElement3D.ListOfElementIndexesAtElevation(EL, SEGS, ZTop, ZBot)


        End Function

        ''' <summary>
        ''' Casts from P2 along the plan direction of P1→P2 and intersects the segment between this
        ''' wall's start and end vertices. On a hit it gives nINT a Z interpolated linearly along
        ''' P1–P2. P1 and P2 must differ in plan for the interpolation to divide by a nonzero
        ''' difference.
        ''' </summary>
        Public Function IntersectionPointWithInfiniteLine(ByRef P1 As MOD_RC_Slab.Node3D, ByRef P2 As MOD_RC_Slab.Node3D, ByRef nINT As MOD_RC_Slab.Node3D, ByRef P3 As Project3D_Deep) As Boolean

            Dim nstartP3 As MOD_RC_Slab.Node3D = GetStartVertexNode3D(P3.NODES, P3.NODES_VAR)
            Dim nendP3 As MOD_RC_Slab.Node3D = GetEndVertexNode3D(P3.NODES, P3.NODES_VAR)
            Dim ang As Double = FindAnglefromX(P1, P2)
            Dim bacta As Boolean = VectorLineSegmentIntersect(P2, ang, nstartP3, nendP3, nINT, False)
            If bacta Then

                ' It interpolates along whichever plan axis differs more, to keep the divisor
                ' large. Example: P1 (0,0,0), P2 (10,1,5) and hit X 14 give Z = 5 + 4·5/10 = 7.
                If Math.Abs(P1.X - P2.X) > Math.Abs(P1.Y - P2.Y) Then
                    nINT.Z = P2.Z + (nINT.X - P2.X) * (P2.Z - P1.Z) / (P2.X - P1.X)
                Else
                    nINT.Z = P2.Z + (nINT.Y - P2.Y) * (P2.Z - P1.Z) / (P2.Y - P1.Y)
                End If
                IntersectionPointWithInfiniteLine = True
            Else
                IntersectionPointWithInfiniteLine = False
            End If
        End Function

        ''' <summary>
        ''' Tests every segment in L and keeps each hit with its position in L. It returns the hit
        ''' nearest P2 in plan, with iSEG set to that position. With no hits it returns False and
        ''' leaves nINT and iSEG unchanged.
        ''' </summary>
        Public Shared Function IntersectionPointWithClosestWallSegment(ByRef P1 As MOD_RC_Slab.Node3D, ByRef P2 As MOD_RC_Slab.Node3D, ByRef nINT As MOD_RC_Slab.Node3D,
                           ByRef P3 As Project3D_Deep, ByRef L As List(Of WallSegment), Optional ByRef iSEG As Integer = -1) As Boolean

            Dim PTS As New List(Of MOD_RC_Slab.Node3D)
            Dim INXS As New List(Of Integer)
            Dim iSEGTotal As Integer = -1
            For Each S As WallSegment In L
                Dim nint_curr As New MOD_RC_Slab.Node3D
                iSEGTotal += 1
                If S.IntersectionPointWithInfiniteLine(P1, P2, nint_curr, P3) Then
                    PTS.Add(nint_curr.Clone)
                    INXS.Add(iSEGTotal)
                End If
            Next

            If PTS.Count = 0 Then
                IntersectionPointWithClosestWallSegment = False
                Exit Function
            End If
            If PTS.Count = 1 Then
                nINT = PTS(0).Clone
                iSEG = INXS(0)
                IntersectionPointWithClosestWallSegment = True

            Else
                Dim indsel As Integer = 0
                ' Distances are measured in plan from P2, and the strict < keeps the earliest of
                ' equally near hits.
                Dim minDIST As Double = Node_DistancePlan(P2, PTS(0))
                Dim DIST As Double = 0
                For i As Integer = 1 To PTS.Count - 1
                    DIST = Node_DistancePlan(P2, PTS(i))
                    If DIST < minDIST Then
                        indsel = i
                        minDIST = DIST
                    End If
                Next
                nINT = PTS(indsel).Clone
                iSEG = INXS(indsel)
                IntersectionPointWithClosestWallSegment = True


            End If
        End Function


        ''' <summary>
        ''' Converts the outer perimeter of a section cut from the wall's local axes to global plan
        ''' coordinates. The points are copied so c keeps its local points.
        ''' </summary>
        Public Function GenerateGlobalCutCoordinates(ByRef c As SectionForExtraction, ByRef P3 As Project3D_Deep) As List(Of MOD_RC_Slab.Node3D)

            GenerateGlobalCutCoordinates = New List(Of MOD_RC_Slab.Node3D)

            Dim BaseNE As MOD_RC_Slab.Node3D = GetStartVertexNode3D(P3.NODES, P3.NODES_VAR)
            Dim AngXglobal As Double = GetAngleFromXrad(P3.NODES, P3.NODES_VAR)

            For Each P As MOD_RC_Slab.Node3D In c.outer.PER.PT
                Dim pc As MOD_RC_Slab.Node3D = P.Clone
                GenerateGlobalCutCoordinates.Add(pc)
            Next

            ' The rotation by the wall's angle from X comes before the shift to the start vertex.
            ' Shifting first would rotate the points about the wrong origin. Only X and Y are
            ' moved.
            Rotate_CoordinatesMult(GenerateGlobalCutCoordinates, 0, 0, AngXglobal)
            Move_Coordinates(GenerateGlobalCutCoordinates, BaseNE.X, BaseNE.Y)


        End Function

        ''' <summary>
        ''' The caller's array bounds set how many entries are copied, so IsActive must have at
        ''' least that many.
        ''' </summary>
        Public Sub UpdateActive_FEM(ByRef IsActiveS() As Boolean)
            For i As Integer = 0 To IsActiveS.GetUpperBound(0)
                IsActiveS(i) = IsActive(i)
            Next
        End Sub

        ''' <summary>
        ''' Builds the FEM outline as top points followed by bottom points in reverse, so the
        ''' polygon runs around the wall without crossing. These settings come from the global
        ''' Project3D, not from parameters.
        ''' </summary>
        Public Function Get_Perimeter_FEM(ByRef iPER As Integer) As List(Of FEnode3D)
            Dim UseWallItems As Boolean = Items.useSingleSection
            Dim nstart As NODE = GetStartVertexDX(Project3D.NODES, Project3D.NODES_VAR, True, Project3D)
            Dim nend As NODE = GetEndVertexDX(Project3D.NODES, Project3D.NODES_VAR, True)
            Get_Perimeter_FEM = New List(Of FEnode3D)


            ' In single-item mode the outline is four corners: start top, end top, end bottom,
            ' start bottom.
            If UseWallItems Or Project3D.FEM3D_modelproperties.ModelWallSegmentsAsSingleItems Then

                Get_Perimeter_FEM.Add(New FEnode3D(0, nstart.X, nstart.Y, nstart.Z, 0))
                Get_Perimeter_FEM.Add(New FEnode3D(0, nend.X, nend.Y, nend.Z, 0))

                Dim iBS As Integer = WallIndex
                Dim L0 As Double = ReturnBaseWallLength(Project3D.WallPerimeters(iPER), Project3D.DesignSections)
                Dim L1 As Double = ReturnBaseWallLengthEND(Project3D.WallPerimeters(iPER), Project3D.DesignSections)

                ' Only when single items come from the model setting rather than useSingleSection
                ' are the depths taken from the wall item bottoms. The first and last bottoms are
                ' used, rounded to 3 decimals, and only if there are at least two of them.
                ' Example: start Z 0 and first bottom Z -12.0004 give L0 12.
                If Not (UseWallItems) Then

                    Dim LX0 As New List(Of NODE)

                    LX0 = GetWallItemPositionBottom(Project3D, True, False)
                    If LX0.Count > 1 Then
                        L0 = Math.Round(nstart.Z - LX0.Item(0).Z, 3)
                        L1 = Math.Round(nend.Z - LX0.Item(LX0.Count - 1).Z, 3)
                    End If

                End If

                Get_Perimeter_FEM.Add(New FEnode3D(0, nend.X, nend.Y, nend.Z - L1, 0))
                Get_Perimeter_FEM.Add(New FEnode3D(0, nstart.X, nstart.Y, nstart.Z - L0, 0))

            Else

                Dim LT As New List(Of NODE)
                Dim LB As New List(Of NODE)
                LT = GetWallItemPositionTop(Project3D, True, False)
                LB = GetWallItemPositionBottom(Project3D, True, False)

                For Each NT As NODE In LT
                    Get_Perimeter_FEM.Add(New FEnode3D(0, NT.X, NT.Y, NT.Z, 0))
                Next

                ' The bottom points are walked backwards to close the loop from the end side back
                ' to the start side.
                For i As Integer = LB.Count - 1 To 0 Step -1
                    Get_Perimeter_FEM.Add(New FEnode3D(0, LB.Item(i).X, LB.Item(i).Y, LB.Item(i).Z, 0))
                Next

            End If


        End Function
        ''' <summary>
        ''' Gives the plan direction of the segment with Z fixed at 0. Start and end must differ in
        ''' plan, or the division by L gives NaN.
        ''' </summary>
        Public Function Get_v1_v2_FEM() As Double()
            Dim nstart As NODE = GetStartVertexDX(Project3D.NODES, Project3D.NODES_VAR, True, Project3D)
            Dim nend As NODE = GetEndVertexDX(Project3D.NODES, Project3D.NODES_VAR, True)

            Dim v As Double() = {}
            ' Only the plan length is used. Example: start (0,0) and end (3,4) give L 5 and v
            ' (0.6, 0.8, 0).
            Dim L As Double = Math.Sqrt((nend.X - nstart.X) ^ 2 + (nend.Y - nstart.Y) ^ 2)
            v = {(nend.X - nstart.X) / L, (nend.Y - nstart.Y) / L, 0}
            Return v
        End Function

    End Class

    Partial Public Class WallElement3D


        Public Name As String
        ''' <summary>
        ''' Neighbours refer to each other through this tag. It stays empty unless the item is built
        ''' with SetTag True or the tag is set afterwards.
        ''' </summary>
        Public Tag As String = ""
        Public StageManager As New MOD_StageItemActive.ItemActiveStateManager
        Public IsSlave As Boolean 'ALLOW VARYING OFFSETS (ALONG TOP/VAR)
        Public UseMainWallSection As Boolean = True 'IF TRUE ON XML IMPORT I SEARCH THE PARENT WALL SEGMENT USE DESIGN SECTION
        Public WallSectionTag As String = ""
        Public Xoff As Double
        ''' <summary>
        ''' Top and Bottom are elevations; L returns Top - Bottom.
        ''' </summary>
        Public Top As Double
        Public Bottom As Double
        ''' <summary>
        ''' AddWallElementAuto acts only when this is 0.
        ''' </summary>
        Public PositionOption As Integer

        Public LengthMode As Integer = 0
        Public Const LengthMode_FULL As Integer = 0

        'Xoff = distance from the left of the base wall
        Public ConnectionTopFixityType As Integer = 0
        Public ConnectionBotFixityType As Integer = 0
        ''' <summary>
        ''' Holds one of the CONNECTIONTYPE constants below. The matching tag names the neighbouring
        ''' element for WALLELEM, and is either empty or the segment tag for WALLSEG.
        ''' </summary>
        Public TOP_CONNECTION_TYPE As Integer = 0
        Public TOP_CONNECTED_ITEM_TAG As String = ""
        Public BOT_CONNECTION_TYPE As Integer = 0
        Public BOT_CONNECTED_ITEM_TAG As String = ""
        Public Const CONNECTIONTYPE_NOTCONNECTED As Integer = 0
        Public Const CONNECTIONTYPE_WALLSEG As Integer = 1
        Public Const CONNECTIONTYPE_WALLELEM As Integer = 2


        ''' <summary>
        ''' Shared by all instances and starting at -1, so the first generated tag ends in _0.
        ''' </summary>
        Public Shared NextItemTagCounter As Integer = -1

        Public Sub New(Optional ByVal SetTag As Boolean = False)

            If SetTag Then Tag = GetNextTag()
        End Sub
        ''' <summary>
        ''' Each call advances the shared counter, giving "WWELEM3D_0", then "WWELEM3D_1", and so
        ''' on.
        ''' </summary>
        Public Shared Function GetNextTag() As String
            NextItemTagCounter += 1
            GetNextTag = "WWELEM3D" & "_" & NextItemTagCounter
        End Function

        Function L() As Double
            L = Top - Bottom
        End Function

        ''' <summary>
        ''' MemberwiseClone is shallow, so the copy shares the same StageManager object with the
        ''' original. The new instance built on the previous line is discarded. With CopyTag False
        ''' the copy gets an empty tag.
        ''' </summary>
        Public Function Clone(Optional ByVal CopyTag As Boolean = True) As WallElement3D
            Dim M As New WallElement3D
            M = MemberwiseClone
            If Not (CopyTag) Then M.Tag = ""
            Clone = M
        End Function

        ''' <summary>
        ''' Clones keep their original tags, because Clone is called with its default CopyTag True.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of WallElement3D)) As List(Of WallElement3D)
            CloneList = New List(Of WallElement3D)
            For Each cc As WallElement3D In L
                CloneList.Add(cc.Clone())
            Next
        End Function
        ''' <summary>
        ''' Writes one container element with ID "list". Each child's ID is its zero-based position
        ''' converted to text.
        ''' </summary>
        Public Shared Sub WriteToXMLlist(ByRef w As Xml.XmlWriter, ByRef WL As List(Of WallElement3D), ByRef GENNAME As String)
            Dim indI As Integer = -1
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            For Each ITM As WallElement3D In WL
                indI += 1
                ITM.WriteToXML(w, indI, "WallElement3D")
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Numbers and booleans are converted to element text by Visual Basic's implicit string
        ''' conversion, which follows the current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "WallElement3D")
            w.WriteStartElement(GENNAME)
            'set attributes
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            w.WriteElementString("TAG", Tag)
            w.WriteElementString("UseMainWallSection", UseMainWallSection)
            w.WriteElementString("WallSectionTag", WallSectionTag)

            w.WriteElementString("Xoff", Xoff)

            w.WriteElementString("Top", Top)
            w.WriteElementString("Bottom", Bottom)


            w.WriteElementString("PositionOption", PositionOption)
            w.WriteElementString("IsSlave", IsSlave)

            w.WriteElementString("LengthMode", LengthMode)

            w.WriteElementString("TOP_CONNECTION_TYPE", TOP_CONNECTION_TYPE)
            w.WriteElementString("TOP_CONNECTED_ITEM_TAG", TOP_CONNECTED_ITEM_TAG)

            w.WriteElementString("BOT_CONNECTION_TYPE", BOT_CONNECTION_TYPE)
            w.WriteElementString("BOT_CONNECTED_ITEM_TAG", BOT_CONNECTED_ITEM_TAG)


            w.WriteElementString("ConnectionBotFixityType", ConnectionBotFixityType)
            w.WriteElementString("ConnectionTopFixityType", ConnectionTopFixityType)

            'write the stage settings to XML file
            If Not (StageManager Is Nothing) Then StageManager.WriteToXML(w, "STAGES", "StageManager")

            ' The element closes after the optional stage block, so StageManager's XML sits inside
            ' this item's element.
            w.WriteEndElement()
        End Sub

    End Class


End Module
