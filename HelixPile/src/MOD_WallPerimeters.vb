' Manages wall perimeters. A hit test finds the wall segments under a screen point. Two helpers
' clip a GDI+ path against an outer and an inner outline, and one inserts a node into a
' Perimeter3D. The WallPerimeter class holds an ordered list of WallSegment objects and draws them
' in plan. Draw builds the perimeter outline once and an offset outline for each segment, then
' passes both to the segment's own DrawPlan. Segment tags come from the perimeter Tag plus
' CounterNextSegmentIndex, so the counter must travel through ToString, StringToWallPerimeter and
' CopyTo. StringToWallPerimeter must read fields in exactly the order ToString writes them.
Imports System.Drawing.Drawing2D
Imports HelixPile.MOD_DeepExGeometry
Imports CLIPPER2CORE
Imports System.IO
Imports cl_HololensExporterDeep
Partial Module MOD_WallPerimeters
    ''' <summary>
    ''' Clears every segment's IsSelected and reselects those whose detection path contains (MyX,
    ''' MyY). It returns the hit indices, or Nothing when nothing is hit or STR is Nothing.
    ''' ChangeHasOccured is only ever set True, never reset, so the caller must start it at False.
    ''' </summary>
    Function DetectWallSegments3D(ByRef STR As List(Of WallSegment), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As List(Of Integer)
        If STR Is Nothing Then
            Return Nothing
        End If

        Dim R As New List(Of Integer)
        Dim nMAX As Integer = STR.Count - 1
        ' Snapshot of each segment's selection before clearing. For an empty list nMAX is -1,
        ' giving an empty array, and no loop body runs.
        Dim PreviousDetectStatus(nMAX) As Boolean

        Dim i As Integer
        For i = 0 To nMAX
            ' A segment with no detection path gets an empty one, so the later loops can always
            ' dereference MyDetect.
            If STR(i).MyDetect Is Nothing Then STR(i).MyDetect = New DetectionPath(0, 0, 0, 0)
            PreviousDetectStatus(i) = STR(i).MyDetect.IsSelected
            STR(i).MyDetect.IsSelected = False
        Next
        For i = 0 To nMAX
            ' An exception from one segment's test is swallowed: that segment stays unselected and
            ' the remaining segments are still tested.
            Try
                If STR(i).MyDetect.IsDetected(MyX, MyY) Then
                    R.Add(i)
                    STR(i).MyDetect.IsSelected = True
                End If
            Catch ex As Exception

            End Try
        Next
        ' A change is flagged if any segment switched either way. For example, segment 2 selected
        ' before and missed by this click sets the flag; the loop stops at the first difference.
        For i = 0 To nMAX
            If PreviousDetectStatus(i) <> STR(i).MyDetect.IsSelected Then ChangeHasOccured = True : Exit For
        Next
        ' No hits is reported as Nothing rather than as an empty list, so callers must test for
        ' Nothing.
        If R.Count = 0 Then
            Return Nothing
        Else
            Return R
        End If
    End Function
    ''' <summary>
    ''' Returns an empty path when every point of input lies inside innerCutter. Otherwise it
    ''' returns the part of input that falls within the outer cutter and outside the inner one,
    ''' approximated as scan rectangles.
    ''' </summary>
    Function ReturnIntersectedGraphicsPath(ByRef input As GraphicsPath, ByRef outerCutter As GraphicsPath, ByRef innerCutter As GraphicsPath) As GraphicsPath
        Dim R As New GraphicsPath
        If Not GraphicsPathIsInternalToGraphicsPath(input, innerCutter) Then
            ' Appending the inner outline as a second figure gives, under the default alternate
            ' fill mode, the ring between the two outlines. The call changes outerCutter itself,
            ' so the caller's path keeps the extra figure afterwards.
            outerCutter.AddPath(innerCutter, False)
            Dim CutRegion As New Region(outerCutter)
            CutRegion.Intersect(input)
            Using ScanMatrix As New Matrix
                ' With an identity matrix the region scans stay in path coordinates; each scan
                ' becomes a closed rectangle, so the result is a stack of horizontal strips, not
                ' the exact outline.
                R.AddRectangles(CutRegion.GetRegionScans(ScanMatrix))
            End Using
            R.CloseAllFigures()
            CutRegion.Dispose()
        End If
        Return R
    End Function
    ''' <summary>
    ''' True only if every stored point of input passes IsVisible on InnerCutter. Only vertices are
    ''' tested, not the edges between them. An empty path counts as internal because R starts True.
    ''' </summary>
    Function GraphicsPathIsInternalToGraphicsPath(ByRef input As GraphicsPath, ByRef InnerCutter As GraphicsPath) As Boolean
        Dim R As Boolean = True
        If input.PointCount <> 0 Then
            Dim i As Integer
            For i = 0 To input.PathPoints.GetUpperBound(0)
                If Not InnerCutter.IsVisible(input.PathPoints(i).X, input.PathPoints(i).Y) Then
                    R = False
                    Exit For
                End If
            Next
        End If
        Return R
    End Function
    ''' <summary>
    ''' Inserts a new point at position i of P3.PTS, shifting later points up. i must be from 0 to
    ''' the current count, and i equal to the count appends. isVAR marks nI as an index into the
    ''' variable-node list.
    ''' </summary>
    Sub Perimeter3D_InsertNode(ByRef P3 As Perimeter3D, ByRef i As Integer, ByRef nI As Integer, isVAR As Boolean, ByRef MyOFF As Double, ByRef MyTAG As String)
        Dim NewPoint As New PerimeterPointInfo With {.N1 = nI, .IsVAR = isVAR, .OFF = MyOFF, .NodeTAG = MyTAG}
        P3.PTS.Insert(i, NewPoint)
    End Sub
    Partial Public Class WallPerimeter
        ''' <summary>
        ''' Written as the first field of the serialized header line.
        ''' </summary>
        Public Name As String
        ''' <summary>
        ''' A single space means no tag has been assigned yet. Loading replaces it with a project
        ''' tag and retags the segments, and CopyTo turns "" into this value.
        ''' </summary>
        Public Tag As String = " "
        ''' <summary>
        ''' Order matters: Draw checks each segment's start node against the previous segment's end,
        ''' and the last segment's end against the first segment's start.
        ''' </summary>
        Public SEGS As New List(Of WallSegment)
        ''' <summary>
        ''' CopyTo clamps this to the highest design-section index it is given.
        ''' </summary>
        Public DS_Index As Integer
        Public W_Index As Integer
        Public UserActive As Boolean
        ''' <summary>
        ''' Activation flags; the upper bound is serialized, and a stored bound of -1 loads as a
        ''' single True entry.
        ''' </summary>
        Public IsActive() As Boolean


        ''' <summary>
        ''' Persisted only for file versions 8.071 and later; older files load it as False.
        ''' </summary>
        Public UsePerimeterOnly As Boolean 'SINCE V8.071
        ''' <summary>
        ''' Index into P3.Perimeters3D used by Draw to build its outlines. A value of 0 may be
        ''' redirected inside Draw.
        ''' </summary>
        Public PER_Index As Integer 'SINCE V8.071

        ''' <summary>
        ''' Copied by CopyTo but not written by ToString.
        ''' </summary>
        Public PerimeterTag As String = ""
        '------------------------------------------------------
        'since V 17.08
        Public CounterNextSegmentIndex As Integer = 0
        '------------------------------------------------------
        Public Sub New(OptionSetTag As Boolean, ByRef P3 As Project3D_Deep)
            ' With OptionSetTag False, P3 is never touched, which is why CopyTo can pass Nothing.
            ' With True, one project perimeter index is consumed.
            Name = "New Wall Perimeter"
            Tag = " "
            If OptionSetTag Then Tag = DeepExLinkUtils.GetWallPerimeterTagByIndex(P3.GetNextAvailablePerimeterIndex)
        End Sub
        '------------------------------------------------------
        Function GetNextAvailableSegmentIndex() As Integer
            ' Post-increment: the first call returns 0, the next returns 1, and so on. An index is
            ' not handed out twice while the counter is kept and saved (saved from version 17.08).
            Dim R As Integer = CounterNextSegmentIndex
            CounterNextSegmentIndex += 1
            Return R
        End Function
        Function GetNextAvailableSegmentTag() As String
            ' Each call consumes one counter value, even if the returned tag is discarded.
            Return DeepExLinkUtils.GetWallSegmentTagByIndex(Tag, GetNextAvailableSegmentIndex)
        End Function
        '------------------------------------------------------
        Sub SetFromNextAvailableTag(ByRef P3 As Project3D_Deep)
            ' Each call consumes a project perimeter index, so calling it twice skips one.
            Tag = DeepExLinkUtils.GetWallPerimeterTagByIndex(P3.GetNextAvailablePerimeterIndex)
        End Sub
        '------------------------------------------------------
        Function AddNewSegment() As WallSegment
            ' The new segment is tagged from the counter and appended at the end of SEGS.
            Dim newSegment As New WallSegment(GetNextAvailableSegmentTag)
            SEGS.Add(newSegment)
            Return newSegment
        End Function
        ''' <summary>
        ''' Draws every segment for construction stage MyN. Segments inactive at that stage go
        ''' through DrawPlan_Inactive. Active ones are drawn only if visible in the plot window,
        ''' then overlaid with a dashed grey centreline and red end marks.
        ''' </summary>
        Sub Draw(ByRef g As Graphics, ByRef MyW As Wall, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef OptDrawBlackWhite As Boolean, ByRef P3 As Project3D_Deep, ByRef MyN As Integer)
            '
            'EVALUATE SEGMENT MIDPOINT
            'IF SEGMENT IS WITHIN PLOT
            '   DRAW BOTH SEGMENT
            'ELSE
            '   FIND SEGMENT INTERSESCTIONS WITH THE PLOT BOUNDARIES
            '
            Dim mrColor As Color = Color.LightGray
            Dim mrBrush As New SolidBrush(mrColor)
            Dim ConnectedSegments As Boolean
            Dim mrPen As New Pen(Color.LightGray)
            mrPen.DashStyle = Drawing2D.DashStyle.Dash
            mrPen.Width = 2

            Dim i As Integer
            Dim nMAX As Integer = SEGS.Count - 1
            Dim X1, Y1, X2, Y2 As Double
            Dim iX1, iY1, iX2, iY2 As Integer
            Dim MyS As New DataSeriesSettings
            MyS.MarkStyle = 4
            MyS.MarkSize = 5
            MyS.ForeColor = Color.Red
            MyS.BackColor = Color.White
            Dim XC1, YC1, XC2, YC2, WL As Double
            Dim ISVISIBLE As Boolean = False


            Dim P As New GraphicsPath
            Dim PCUT As New GraphicsPath
            Dim i_DesignSection As Integer
            Dim iWallSection As Integer
            ' Starts as the host wall thickness. Custom and unlinked segments overwrite it, and
            ' the value carries into later segments until a branch sets it again.
            Dim W As Double = MyW.W

            '
            If Me.PER_Index = 0 Then
                '--------------------------------------------------------------------------
                'PATCH FOR OLDER VERSIONS, WHICH SAVED THE FIRST PERIMETER AS THE ONE
                'TO bE USED FOR DRAWING A B-WALL
                '------------------------------------------------------------------------
                If P3.Surfaces3D IsNot Nothing Then
                    ' Redirection: when this perimeter uses index 0 and the first surface also
                    ' uses perimeter 0, but the second surface uses a positive perimeter,
                    ' PER_Index takes that value. For example, Surfaces3D(1).iPER = 2 sets
                    ' PER_Index to 2, and the change stays stored in this object.
                    If P3.Surfaces3D.Count > 0 Then
                        If P3.Surfaces3D(0).UsePerimeter Then
                            If P3.Surfaces3D(0).iPER = 0 Then
                                If P3.Surfaces3D.Count > 1 Then
                                    If P3.Surfaces3D(1).UsePerimeter Then
                                        If P3.Surfaces3D(1).iPER > 0 Then
                                            Me.PER_Index = P3.Surfaces3D(1).iPER
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                '-----------------------------------------------------------------------
            End If

            '----------------------------------------------------------------------
            'GENERATING THE PERIMETER PATH
            '------------------------------------------------------------------------
            If True Then
                ' PCUT is the perimeter outline with zero offset, built once and passed unchanged
                ' to every DrawPlan call. An invalid PER_Index throws here, outside any Try, and
                ' aborts the whole draw.
                Dim MyP As Perimeter3D = P3.Perimeters3D(Me.PER_Index)
                MyP.GenerateGraphicsPath(P3.NODES, P3.NODES_VAR, MyG, MyI, MyXo, MyYo, SCLP, PCUT, 0)
            End If
            '-----------------------------------------------------------------
            For i = 0 To nMAX
                ISVISIBLE = False
                ' Each segment's stage manager decides whether it is active at stage MyN; inactive
                ' segments jump to the display-only branch.
                If Not SEGS(i).StageManager.IsActive(MyN) Then
                    'SEGMENT IS NOT ACTIVE
                    GoTo inactiveSEGMENT
                End If

                ' Each end looks up its node in the fixed list NN or the variable list NV
                ' according to its IsVar flag; the stored index must be valid for the chosen list.
                If Not SEGS(i).IsVar1 Then
                    X1 = NN(SEGS(i).N1).X
                    Y1 = NN(SEGS(i).N1).Y
                Else
                    X1 = NV(SEGS(i).N1).X
                    Y1 = NV(SEGS(i).N1).Y
                End If

                If Not SEGS(i).IsVar2 Then
                    X2 = NN(SEGS(i).N2).X
                    Y2 = NN(SEGS(i).N2).Y
                Else
                    X2 = NV(SEGS(i).N2).X
                    Y2 = NV(SEGS(i).N2).Y
                End If

                ' The midpoint is used only for the visibility test below.
                XC1 = 0.5 * (X1 + X2)
                YC1 = 0.5 * (Y1 + Y2)
                ' Default offset of minus half the host wall thickness; custom and unlinked
                ' segments replace it with their own offset.
                WL = -MyW.W / 2
                If SEGS(i).UseCustomDS Then
                    '&&&&&&&&&&&&&&&&&&&&&&&&&&&
                    P.Dispose()
                    P = New GraphicsPath
                    i_DesignSection = SEGS(i).WallIndex

                    ' An unlinked segment ignores the design section and takes its wall section
                    ' directly from WallSectionIndex.
                    If SEGS(i).DoNotLinkToDesignSection Then
                        i_DesignSection = 0
                        iWallSection = SEGS(i).WallSectionIndex
                        W = P3.WallSections(iWallSection).W
                    Else
                        ' The wall index is clamped to the design section's wall count; for
                        ' example, WallIndex 5 with 3 walls gives 3. It is then mapped to a wall
                        ' section, and the thickness is taken from the staging wall.
                        i_DesignSection = Math.Min(i_DesignSection, P3.DesignSections(SEGS(i).DSindex).GetNumberOfWalls)
                        iWallSection = P3.DesignSections(SEGS(i).DSindex).MyWallIndex(i_DesignSection)
                        W = P3.DesignSections(SEGS(i).DSindex).Staging(i_DesignSection).MyWall.W
                    End If

                    ' The drawing offset uses the wall section thickness, while the path below
                    ' uses W, which may come from the staging wall instead.
                    WL = SEGS(i).ReturnOffSetForDrawing(P3.WallSections(iWallSection).W)

                    Dim MyP As Perimeter3D = P3.Perimeters3D(Me.PER_Index)
                    ' The outline is regenerated with three times the resolved thickness as the
                    ' last argument; for example, W = 0.6 gives 1.8.
                    MyP.GenerateGraphicsPath(P3.NODES, P3.NODES_VAR, MyG, MyI, MyXo, MyYo, SCLP, P, 3 * W)

                Else
                    '&&&&&&&&&&&&&&&&&&&&&&&&&&&
                    P.Dispose()
                    P = New GraphicsPath
                    ' Only unlinked segments take their own section thickness and offset here;
                    ' linked ones keep the host wall's W and the default WL.
                    If SEGS(i).DoNotLinkToDesignSection Then
                        iWallSection = SEGS(i).WallSectionIndex
                        W = P3.WallSections(iWallSection).W
                        WL = SEGS(i).ReturnOffSetForDrawing(P3.WallSections(iWallSection).W)
                    Else
                        W = MyW.W
                    End If
                    Dim MyP As Perimeter3D = P3.Perimeters3D(Me.PER_Index)
                    MyP.GenerateGraphicsPath(P3.NODES, P3.NODES_VAR, MyG, MyI, MyXo, MyYo, SCLP, P, 3 * W)
                End If
                ' Once two consecutive segments fail to share a node, ConnectedSegments is set
                ' False and nothing in the loop sets it back.
                If i >= 1 Then
                    If SEGS(i).N1 <> SEGS(i - 1).N2 Then
                        ConnectedSegments = False
                    End If
                End If
                Dim MyV1 As New NODE(False)
                Dim MyV2 As New NODE(False)
                'DETERMINE IF MIDPOINT IS WITHIN BOUNDARIES
                If XC1 >= MyG.Xmin And XC1 <= MyG.Xmax Then
                    If YC1 >= MyG.Ymin And YC1 <= MyG.Ymax Then
                        ISVISIBLE = True
                    End If
                End If
                If X1 >= MyG.Xmin And X1 <= MyG.Xmax Then
                    If Y1 >= MyG.Ymin And Y1 <= MyG.Ymax Then
                        ISVISIBLE = True
                    End If
                End If
                If X2 >= MyG.Xmin And X2 <= MyG.Xmax Then
                    If Y2 >= MyG.Ymin And Y2 <= MyG.Ymax Then
                        ISVISIBLE = True
                    End If
                End If
                ' When all three points lie outside, the segment may still cross the window. It is
                ' tested against the top, bottom, left and right edges in that order, stopping at
                ' the first hit. For example, with a window of X 0..4 and Y 0..8, the segment
                ' (-10,6)-(20,6) has its midpoint at (5,6), so it passes only the left-edge test.
                If Not ISVISIBLE Then
                    'SEGMENT POINTS ARE OUTSIDE THE PLOT BOUNDARIES. TEST INTERSECTIONS WITH EACH BOUNDARY
                    MyV1 = SEGS(i).GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                    MyV2 = SEGS(i).GetEndVertexDX(P3.NODES, P3.NODES_VAR)
                    Dim Va1 As New NODE(False)
                    Dim Va2 As New NODE(False)
                    Va1.X = MyG.Xmin : Va1.Y = MyG.Ymax
                    Va2.X = MyG.Xmax : Va2.Y = MyG.Ymax
                    Dim VI As New NODE(False)
                    '
                    ISVISIBLE = Mod_Math.LineSegmentsIntesect(MyV1, MyV2, Va1, Va2, VI)
                    If Not ISVISIBLE Then
                        'TEST OTHER BOUNDARY
                        Va1.X = MyG.Xmin : Va1.Y = MyG.Ymin
                        Va2.X = MyG.Xmax : Va2.Y = MyG.Ymin
                        ISVISIBLE = Mod_Math.LineSegmentsIntesect(MyV1, MyV2, Va1, Va2, VI)
                        If Not ISVISIBLE Then
                            Va1.X = MyG.Xmin : Va1.Y = MyG.Ymin
                            Va2.X = MyG.Xmin : Va2.Y = MyG.Ymax
                            ISVISIBLE = Mod_Math.LineSegmentsIntesect(MyV1, MyV2, Va1, Va2, VI)
                            If Not ISVISIBLE Then
                                Va1.X = MyG.Xmax : Va1.Y = MyG.Ymin
                                Va2.X = MyG.Xmax : Va2.Y = MyG.Ymax
                                ISVISIBLE = Mod_Math.LineSegmentsIntesect(MyV1, MyV2, Va1, Va2, VI)
                            End If
                        End If
                    End If
                End If
                '
                'TEST CONNECTIVITY
                '
                Dim bAllPointAreConnected As Boolean = True
                ' Segment 0 always counts as connected. A middle segment needs its start to equal
                ' the previous end, and the last segment needs its end to equal the first start.
                ' For example, A(0→1), B(1→2), C(2→0) passes, with C checking 0 = 0.
                Try
                    If ISVISIBLE Then
                        If i > 0 Then
                            If i < nMAX Then
                                If SEGS(i).N1 <> SEGS(i - 1).N2 Then bAllPointAreConnected = False
                            Else
                                If SEGS(i).N2 <> SEGS(0).N1 Then bAllPointAreConnected = False
                            End If
                        End If
                        ' Custom and unlinked segments draw with the wall section resolved above;
                        ' others draw with the host wall MyW.
                        If SEGS(i).UseCustomDS Or SEGS(i).DoNotLinkToDesignSection Then
                            Call SEGS(i).DrawPlan(g, P3.WallSections(iWallSection), NN, NV, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, SCLP, SCL, WL, ConnectedSegments, OptDrawBlackWhite, bAllPointAreConnected, P, PCUT, i, P3)
                        Else
                            Call SEGS(i).DrawPlan(g, MyW, NN, NV, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, SCLP, SCL, WL, ConnectedSegments, OptDrawBlackWhite, bAllPointAreConnected, P, PCUT, i, P3)
                        End If
                    End If
                Catch ex As Exception

                End Try

                If ISVISIBLE Then
                    ' Model to screen: x grows right from Xmin, and y is flipped so that Ymax sits
                    ' at MyYo. For example, Xmin = 0, ScaleX = 50, MyXo = 20 and X1 = 2 give 120.
                    ' The Integer assignment rounds the result.
                    iX1 = MyXo + (X1 - MyG.Xmin) * MyG.ScaleX
                    iY1 = MyYo + (MyG.Ymax - Y1) * MyG.ScaleY
                    iX2 = MyXo + (X2 - MyG.Xmin) * MyG.ScaleX
                    iY2 = MyYo + (MyG.Ymax - Y2) * MyG.ScaleY
                    g.DrawLine(mrPen, iX1, iY1, iX2, iY2)
                    DrawMark(g, iX1, iY1, MyS)
                    DrawMark(g, iX2, iY2, MyS)
                End If
                GoTo NextI
inactiveSEGMENT:
                '---------------------------------------------------------------------
                'IMPLEMENT MANAGEMENT OF TEMPORARY SEGMENT DISABLE FOR DISPLAY ONLY
                'NO LINK REMOVAL IS OPERATED
                'ITS LINKS ARE STILL USED, ONLY ITS TEMPORARY DISPLAY IS DROPPED
                Try
                    ' Inactive segments are still drawn in their display-only form through their
                    ' own wall section; their links stay in place.
                    Call SEGS(i).DrawPlan_Inactive(g, P3.WallSections(SEGS(i).GetWallindex(Me)), NN, NV, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, SCLP, SCL, WL, ConnectedSegments, OptDrawBlackWhite, False, P, PCUT, P3)
                Catch ex As Exception

                End Try
                '---------------------------------------------------------------------
NextI:
            Next
            P.Dispose()
            PCUT.Dispose()
            mrPen.Dispose()
            mrBrush.Dispose()
        End Sub
        ''' <summary>
        ''' Reads one perimeter starting at character n of e and leaves n just past it, so the
        ''' caller can continue from there. The field order must match ToString for the same MyVER.
        ''' </summary>
        Sub StringToWallPerimeter(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep)
            ' Each field runs up to the next DIVS. Advancing by S.Length + 1 assumes DIVS is a
            ' single character.
            Dim i As Integer = e.IndexOf(DIVS, n)
            Dim S As String = e.Substring(n, i - n)
            Dim L As Integer
            Dim j As Integer
            Name = S
            n += S.Length + 1
            'DS_Index
            i = e.IndexOf(DIVS, n)
            S = e.Substring(n, i - n)
            Me.DS_Index = CInt(S)
            n += S.Length + 1
            'UserActive
            i = e.IndexOf(DIVS, n)
            S = e.Substring(n, i - n)
            Me.UserActive = CBool(S)
            n += S.Length + 1
            'W_Index
            i = e.IndexOf(vbNewLine, n)
            S = e.Substring(n, i - n)
            Me.W_Index = CInt(S)
            n += S.Length + 2
            ' Files older than 8.071 have no second header line, so the defaults False and 0 are
            ' used.
            If MyVER >= 8.071 Then
                i = e.IndexOf(DIVS, n)
                S = e.Substring(n, i - n)
                Me.UsePerimeterOnly = CBool(S)
                n += S.Length + 1

                i = e.IndexOf(vbNewLine, n)
                S = e.Substring(n, i - n)
                Me.PER_Index = CInt(S)
                n += S.Length + 2
            Else
                Me.UsePerimeterOnly = False
                Me.PER_Index = 0
            End If
            ' The stored value is an upper bound: "2" means three segments and "-1" means none.
            i = e.IndexOf(vbNewLine, n)
            S = e.Substring(n, i - n)
            L = CInt(S)
            n += S.Length + 2
            SEGS.Clear()
            If L >= 0 Then
                ' Each AddNewSegment advances CounterNextSegmentIndex; for 17.08 files the stored
                ' counter replaces that value below.
                For i = 0 To L
                    Me.AddNewSegment()
                    SEGS(i).StringToWallSegment(e, n, DIVS, MyVER, P3)
                Next
            End If
            ' Skips the activations header line that ToString writes after the segments.
            i = e.IndexOf(vbNewLine, n)
            S = e.Substring(n, i - n)
            n += S.Length + 2
            i = e.IndexOf(vbNewLine, n)
            S = e.Substring(n, i - n)
            L = CInt(S)
            n += S.Length + 2

            If L >= 0 Then
                ReDim IsActive(L)
                For j = 0 To L
                    i = e.IndexOf(vbNewLine, n)
                    S = e.Substring(n, i - n)
                    IsActive(j) = CBool(S)
                    n += S.Length + 2
                Next

            Else
                ' When no flags are stored, a single True entry is used.
                ReDim IsActive(0) : IsActive(0) = True
            End If


            '----------------------------------------------------------------------------------------------------
            '{++ ADDED FROM V 17.08 ++++++++++++++++++++++++++++++++++++++++++++
            If MyVER >= 17.08 Then
                ' Tag and counter follow as one line each, present only from version 17.08.
                Me.Tag = GetTextToCharNew(e, n, vbCr)
                Me.CounterNextSegmentIndex = CInt(GetTextToCharNew(e, n, vbCr))
            End If
            '{++ ADDED FROM V 17.08 ++-++++++++++++++++++++++++++++++++++++++++++
            '----------------------------------------------------------------------------------------------------

            If Me.Tag = " " Then
                ' An untagged perimeter gets a fresh project tag, and its segments are retagged by
                ' position, 0, 1, 2 and so on.
                SetFromNextAvailableTag(P3)
                For i = 0 To SEGS.Count - 1
                    SEGS(i).SetTag(Me.Tag, i)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Builds the text that StringToWallPerimeter reads back, line for line, for the same
        ''' MyVER.
        ''' </summary>
        Function ToString(DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep)
            Dim i, L As Integer
            Dim S As String
            Dim E As String
            E = Name & DIVS & DS_Index & DIVS & UserActive & DIVS & W_Index & vbNewLine
            E += UsePerimeterOnly & DIVS & PER_Index & vbNewLine
            ' A Nothing segment list is written as -1, meaning no segments.
            Try : L = SEGS.Count - 1 : Catch ex As Exception : L = -1 : End Try
            E += L & vbNewLine
            If L >= 0 Then
                For i = 0 To L
                    S = SEGS(i).ToString(DIVS, MyVER, P3)
                    E += S
                Next
            End If
            ' The reader skips this header line without checking its content.
            E += "** WALL PERIMETER ACTIVATIONS **" & vbCrLf
            ' Nothing flags are written as -1, which the reader turns into a single True entry.
            Try : L = IsActive.GetUpperBound(0) : Catch ex As Exception : L = -1 : End Try
            E += L & vbNewLine
            If L >= 0 Then
                For i = 0 To L
                    E += IsActive(i) & vbNewLine 'TRAE TRUE/FALSE
                Next
            End If

            '----------------------------------------------------------------------------------------------------
            '{++ ADDED FROM V 17.08 ++++++++++++++++++++++++++++++++++++++++++++
            If MyVER >= 17.08 Then
                ' Written only for 17.08 and later, so the reader must be given the same version.
                E += Me.Tag & vbNewLine
                E += Me.CounterNextSegmentIndex & vbNewLine
            End If
            '{++ ADDED FROM V 17.08 ++-++++++++++++++++++++++++++++++++++++++++
            '----------------------------------------------------------------------------------------------------


            Return E
        End Function
        ''' <summary>
        ''' Only the segments are converted; the perimeter's own fields hold no measured values.
        ''' </summary>
        Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            If Me.SEGS IsNot Nothing Then
                For i = 0 To Me.SEGS.Count - 1
                    SEGS(i).ModifyUnits(U, DoRound)
                Next
            End If
        End Sub
        Sub CopyTo(ByRef WP2 As WallPerimeter, OptionCopyTag As Boolean, ByRef nDSMAX As Integer, ByRef P3 As Project3D_Deep)
            ' With OptionCopyTag, WP2 is replaced by a new object carrying this tag, and the
            ' caller sees it through ByRef. An empty tag here is first turned into " " on this
            ' perimeter too. Without it, an existing WP2 keeps its own tag.
            If OptionCopyTag Then
                WP2 = New WallPerimeter(False, Nothing)
                If Me.Tag = "" Then Me.Tag = " "
                WP2.Tag = Me.Tag
            ElseIf WP2 Is Nothing Then
                WP2 = New WallPerimeter(True, P3)
            End If
            WP2.PerimeterTag = Me.PerimeterTag
            Try
                WP2.Name = Me.Name
                ' Clamped, so DS_Index 7 with nDSMAX 4 gives 4.
                If Me.DS_Index < nDSMAX Then
                    WP2.DS_Index = Me.DS_Index
                Else
                    WP2.DS_Index = nDSMAX
                End If
                WP2.W_Index = Me.W_Index
                WP2.UserActive = Me.UserActive
                WP2.PER_Index = Me.PER_Index
                WP2.UsePerimeterOnly = Me.UsePerimeterOnly
                WP2.SEGS.Clear()
                ' Each segment is copied, so editing the copy leaves this perimeter's segments as
                ' they were. Copy leaves out the stage states, section index and items, so they
                ' are copied after it.
                For Each SG As WallSegment In SEGS
                    Dim SG2 As WallSegment = Nothing
                    SG.Copy(SG2, True, SG.Tag, P3)
                    SG2.StageManager = SG.StageManager.Clone : SG2.WallSectionIndex = SG.WallSectionIndex
                    SG2.UseIndividualElements = SG.UseIndividualElements : SG2.Items = MitaRen.Utilities.XML.CloneThroughSerialization(SG.Items)
                    WP2.SEGS.Add(SG2)
                Next

                Dim i, L As Integer
                ' If this perimeter has no flag array, the exception skips the copy and WP2 keeps
                ' whatever array it had.
                Try
                    L = Me.IsActive.GetUpperBound(0)
                    ReDim Preserve WP2.IsActive(L)
                    For i = 0 To L
                        WP2.IsActive(i) = Me.IsActive(i)
                    Next
                Catch ex As Exception

                End Try
                '-----------------------------------------------------------------------
                WP2.CounterNextSegmentIndex = Me.CounterNextSegmentIndex
                '-----------------------------------------------------------------------
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Copies every perimeter with its tag kept; DS_Index is clamped to the upper bound of the
        ''' design-section array.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of WallPerimeter), ByRef P3 As Project3D_Deep) As List(Of WallPerimeter)
            Dim R As New List(Of WallPerimeter)
            Dim iWALLSMAX As Integer = P3.DesignSections.GetUpperBound(0)
            For Each ITM As WallPerimeter In L
                ' Since tag copying is requested, CopyTo replaces this object, and only that
                ' replacement is added to the list.
                Dim X As New WallPerimeter(False, P3)
                ITM.CopyTo(X, True, iWALLSMAX, P3)
                R.Add(X)
            Next
            Return R
        End Function

        Public Sub RemoveAllItemsAttached(ByRef iPER As Integer, ByRef P3 As Project3D_Deep)
            Try
                If SEGS Is Nothing Then Exit Sub
                If SEGS.Count = 0 Then Exit Sub
                ' Segments are visited from the highest index down to 0. An error ends the loop
                ' silently, but the model update below still runs because it is outside the Try.
                For j = Me.SEGS.Count - 1 To 0 Step -1
                    RemoveItemsRelatedToSegmentIndex(j, iPER, P3)
                    ResetWalersForDeletedSegmentIndex(P3.WaleSegments, iPER, j)
                Next
            Catch ex As Exception

            End Try
            P3.UpdateWallPerimetersInModel()
        End Sub
    End Class

End Module
