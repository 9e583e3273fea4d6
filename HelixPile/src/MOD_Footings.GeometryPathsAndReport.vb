' Builds a footing's plan outline as coordinate arrays for each supported shape, and reuses that
' outline for extents, plan area, cut-line intersections, hit-test paths for the side and top
' views, report drawings and report tables. GeneratePathPTS is the shared source. It makes
' vertices about the footing's local origin, can close the path, and can rotate the points by
' THETA and then move them to the footing's x, y. The intersection helpers feed the side-view hit
' paths, the report side view and ReturnMinMaxPTSatVector. The report drawing methods fit a view
' to the transformed outline before handing off to the drawing routines. The table builders return
' string grids with two header rows or columns.
Imports DevExpress.XtraReports.Parameters
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Draw2DElevation
Imports HelixPile.MOD_Draw2DPlan
Imports HelixPile.MOD_DrawHelicalPileResults
Imports HelixPile.MOD_EXCEL
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_NewDrawingFunctions
Imports HelixPile.MOD_Piles

Partial Module MOD_Footings
    ' Description: Represents a single footing instance in the project, including geometry,
    '              assigned helical piles, load group assignments, and computed analysis data.
    '              !!! A Footing may share a TOP elevation of a SLAB
    Partial Public Class Footing
        ' --------------------------------------------------------------------
        ' Identification and geometry
        ' PILE CAP geometry
        ' --------------------------------------------------------------------
        ' Assigned Piles and Applied Load Groups
        ' Each footing contains a list of helical piles connected to it and the applied load groups P, Vx, Vy, Mx, My, T
        ' --------------------------------------------------------------------
        ' Collection of assigned helical piles to this footing
        ' LocalX and LocalY for each pile are measured from this footings local coordinate system origin.
        ' It should be noted that the FootingPile are just a pointer to the pilefooting class, i.e. they are not
        ' actual the Helicalpiles. This is because the same helicalpile may be connnected to more than one footing.
        ' Since the footing must be able to access the geometrical properties of the helical pile, the pointer
        ' may be used to access the footing.MyPile, which is the actual helical Pile.
        ' -------------------------------------------------------------------
        ' -------------------------------------------------------------------
        ' generate X-Y coordinates along Plan path perimeter: [START] 
        Public Sub GeneratePathPTS(ByRef x1() As Double, ByRef y1() As Double, ByVal TransposeCoordB As Boolean, Optional ByVal ClosePath As Boolean = False)
            'CREATE FROM PERIMETER
            Select Case Shape
                ' Four corners centred on the local origin, in the order (-Bx/2,-By/2),
                ' (-Bx/2,By/2), (Bx/2,By/2), (Bx/2,-By/2). For example, Bx=2 and By=1 give
                ' (-1,-0.5), (-1,0.5), (1,0.5), (1,-0.5).
                Case MOD_3D_Project.enumSHAPEtype.RECTANGLE
                    ReDim x1(3)
                    ReDim y1(3)
                    x1(0) = -Bx / 2
                    x1(1) = x1(0)
                    x1(2) = Bx / 2
                    x1(3) = x1(2)
                    y1(0) = -By / 2
                    y1(1) = By / 2
                    y1(2) = y1(1)
                    y1(3) = y1(0)

                ' The circle is approximated by 36 vertices 10 degrees apart. The first vertex is
                ' at (-r,0) because x uses -cos, and the points then pass through (0,r) to (r,0).
                Case MOD_3D_Project.enumSHAPEtype.CIRCLE
                    Dim Sindex As Integer = 35
                    ReDim y1(Sindex)
                    ReDim x1(Sindex)
                    Dim VRAD As Double
                    For i = 0 To Sindex
                        ' Dividing by Sindex+1 rather than Sindex stops the last vertex one step
                        ' short of a full turn, so the first point is not repeated here; closing
                        ' is left to ClosePath.
                        VRAD = i * 2 * Math.PI / (Sindex + 1)
                        x1(i) = -r * Math.Cos(VRAD)
                        y1(i) = r * Math.Sin(VRAD)
                    Next

                ' The plain triangle has a vertical base at x=-Bx/3 and its apex at x=2Bx/3 on
                ' y=0, so the mean x of the three vertices is zero. With a chamfer there are six
                ' points instead. For Bx=3, By=2 and chamfer=0.2 they are (-1,1), (-0.8,1),
                ' (2,0.1), (2,-0.1), (-0.8,-1), (-1,-1), so the apex becomes a vertical edge of
                ' height chamfer.
                Case MOD_3D_Project.enumSHAPEtype.TRIANGULAR
                    If chamfer = 0 Then
                        ReDim x1(2)
                        ReDim y1(2)

                        x1(0) = -Bx / 3
                        x1(1) = x1(0)
                        x1(2) = Bx * 2 / 3
                        y1(0) = -By / 2
                        y1(1) = By / 2
                        y1(2) = 0
                    Else
                        ReDim x1(5)
                        ReDim y1(5)

                        x1(0) = -Bx / 3
                        x1(1) = x1(0) + chamfer
                        x1(2) = Bx * 2 / 3
                        x1(3) = x1(2)
                        x1(4) = x1(1)
                        x1(5) = x1(0)
                        y1(0) = By / 2
                        y1(1) = By / 2
                        y1(2) = chamfer / 2
                        y1(3) = -chamfer / 2
                        y1(4) = -y1(1)
                        y1(5) = y1(4)
                    End If

                ' The hexagon has six vertices on a circle of radius r at 60 degree steps,
                ' starting at (-r,0). Here r is the distance to a vertex, not to the middle of a
                ' side.
                Case MOD_3D_Project.enumSHAPEtype.HEXAGONAL
                    Dim Sindex As Integer = 5
                    ReDim y1(Sindex)
                    ReDim x1(Sindex)
                    Dim VRAD As Double
                    For i = 0 To Sindex
                        VRAD = i * 2 * Math.PI / (Sindex + 1)
                        x1(i) = -r * Math.Cos(VRAD)
                        y1(i) = r * Math.Sin(VRAD)
                    Next
                ' The octagon has eight vertices on radius r at 45 degree steps, again starting at
                ' (-r,0).
                Case MOD_3D_Project.enumSHAPEtype.OCTAGONAL
                    Dim Sindex As Integer = 7
                    ReDim y1(Sindex)
                    ReDim x1(Sindex)
                    Dim VRAD As Double
                    For i = 0 To Sindex
                        VRAD = i * 2 * Math.PI / (Sindex + 1)
                        x1(i) = -r * Math.Cos(VRAD)
                        y1(i) = r * Math.Sin(VRAD)
                    Next
                ' User-defined points are copied in their stored order and taken as already being
                ' in local coordinates, so they go through the same rotation and move as the
                ' built-in shapes.
                Case MOD_3D_Project.enumSHAPEtype.USERDEF
                    ReDim x1(UserPerimeter.PT.Count - 1)
                    ReDim y1(UserPerimeter.PT.Count - 1)
                    For i = 0 To UserPerimeter.PT.Count - 1
                        x1(i) = UserPerimeter.PT(i).X
                        y1(i) = UserPerimeter.PT(i).Y
                    Next
            End Select
            ' The first point is appended only when the last point differs from it by an exact
            ' comparison, so a user perimeter that is already closed is not doubled.
            If ClosePath Then
                Dim nSTART As Integer = x1.GetUpperBound(0)
                If x1(0) <> x1(nSTART) Or y1(nSTART) <> y1(0) Then
                    nSTART += 1
                    ReDim Preserve x1(nSTART)
                    ReDim Preserve y1(nSTART)
                    x1(nSTART) = x1(0)
                    y1(nSTART) = y1(0)
                End If
            End If
            ' The outline is rotated about the local origin by THETA, in degrees converted by RAD,
            ' and then translated to the footing position. The order matters: translating first
            ' would rotate the footing about the global origin.
            If TransposeCoordB Then
                If x1 IsNot Nothing Then
                    Rotate_CoordinatesMult(x1, y1, 0, 0, RAD(THETA))
                    Move_Coordinates(x1, y1, Me.x, Me.y)
                End If
            End If
        End Sub
        ' generate X-Y coordinates along Plan path perimeter: [END] 
        Function ReturnMinX() As Double
            ' These give the global x extents from the transformed vertices only. A rotated circle
            ' can therefore measure slightly less than 2r across when THETA is not a multiple of
            ' 10 degrees.
            Dim x1() As Double
            Dim y1() As Double
            GeneratePathPTS(x1, y1, True)
            Return Array_FindMin(x1)
        End Function
        Function ReturnMaxX() As Double
            Dim x1() As Double
            Dim y1() As Double
            GeneratePathPTS(x1, y1, True)
            Return Array_FindMax(x1)
        End Function
        ''' <summary>
        ''' Area is taken from the untransformed outline because rotation and translation do not
        ''' change it. A circle is measured through its 36-point polygon. The result is clamped at
        ''' zero so that subtracting pile areas can never return a negative value.
        ''' </summary>
        Function ReturnPlanArea(ByVal RemovePileAreas As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim x1() As Double
            Dim y1() As Double
            Dim A As Double
            GeneratePathPTS(x1, y1, False)
            A = Region_Area(x1, y1, True)
            If RemovePileAreas Then
                A -= TotalPileArea(P3)
            End If
            Return Math.Max(A, 0)
        End Function
        ''' <summary>
        ''' Each assigned pile adds pi·d²/4, using GetDiameterBasic(0, ...) on the pile reached
        ''' through the FootingPile link. For example, d=0.3 adds about 0.0707. A pile linked to two
        ''' footings is counted in each of them.
        ''' </summary>
        Function TotalPileArea(ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim A As Double
            For Each MyPile In Piles
                A += MyPile.MyPile.MyPile.GetDiameterBasic(0, P3.GeneralInfo, P3.HelicalAnchors, P3.NonHelicalSections) ^ 2 / 4 * Math.PI
            Next
            Return A
        End Function

        ' -------------------------------------------------------------------
        Public Function GetLoadGroupPlanCoordianate(ByRef L As LoadGroup) As MOD_RC_Slab.Node3D
            Dim LX As Double = L.X
            Dim LY As Double = L.Y
            Dim O As New MOD_RC_Slab.Node3D
            O.X = LX
            O.Y = LY
            If THETA <> 0 Then
                Rotate_Coordinates(O.X, O.Y, 0, 0, RAD(THETA))
            End If
            O.X += x
            O.Y += y
            Return O
        End Function
        ' -------------------------------------------------------------------
        ' Find lists of X path intersects at Y: [START]   
        Function ReturnListOfIntersectsAtY(ByRef yView As Double) As List(Of Double)
            ' Returns the sorted global x values where a horizontal line at yView crosses the
            ' footing outline. Callers read the values in pairs as entry and exit points.
            Dim TempList As New List(Of Double)

            Dim x1() As Double
            Dim y1() As Double
            GeneratePathPTS(x1, y1, True, True)

            ' The path from GeneratePathPTS is already closed. This appends the first point once
            ' more, which adds a zero-length final segment.
            Dim nCount As Integer = x1.Count
            ReDim Preserve x1(nCount)
            ReDim Preserve y1(nCount)
            x1(nCount) = x1(0)
            y1(nCount) = y1(0)
            Dim List_f_x() As Double
            Dim List_f_y() As Double

            ' The cut line runs from far left to far right of the footing centre, so any realistic
            ' footing is spanned.
            Path_Segment_Intersect_List(x1, y1, Me.x - 100000, yView, Me.x + 10000, yView, List_f_x, List_f_y)
            TempList.AddRange(List_f_x)
            ' A vertex lying on the cut line is reported once by each of its two adjoining
            ' segments. Consecutive hits that are equal to 6 decimals in both x and y are
            ' therefore dropped. The loop runs backwards so TempList, which starts in the same
            ' order as List_f_x, keeps its indices aligned while items are removed. For example, a
            ' rectangle with Bx=2 centred at x=0 and a cut through its interior gives [-1,1].
            If List_f_x.Count > 1 Then
                For i = List_f_x.Count - 1 To 1 Step -1
                    If Math.Round(List_f_x(i), 6) = Math.Round(List_f_x(i - 1), 6) And Math.Round(List_f_y(i), 6) = Math.Round(List_f_y(i - 1), 6) Then
                        TempList.RemoveAt(i)
                    End If
                Next
                ' Further duplicates that are not consecutive are removed here, and the list is
                ' then sorted so that the entry and exit pairs come out in order along x.
                ListRemoveDuplicates(TempList)
                If TempList.Count > 1 Then
                    TempList.Sort()
                End If
            End If
            Return TempList
        End Function
        ' Find lists of X path intersects at Y: [END]   
        Function ReturnListOfInterectionsAlongLinePath(ByRef PTREF As MOD_NodeClass.NODE, ByRef ANGradref As Double) As List(Of MOD_RC_Slab.Node3D)

            Dim X1() As Double
            Dim Y1() As Double
            GeneratePathPTS(X1, Y1, True, False)
            Dim TempInt As Integer = X1.Count   ' absolute maximum number of intersects
            Dim TempList As New List(Of MOD_RC_Slab.Node3D)

            Dim L As Double = 100000 ' to be extended a lot
            Dim VectralLineX1 As Double = PTREF.X - L * Math.Cos(ANGradref)
            Dim VectralLineY1 As Double = PTREF.Y - L * Math.Sin(ANGradref)
            Dim VectralLineX2 As Double = PTREF.X + L * Math.Cos(ANGradref)
            Dim VectralLineY2 As Double = PTREF.Y + L * Math.Sin(ANGradref)

            Path_Segment_Intersect_List(X1, Y1, VectralLineX1, VectralLineY1, VectralLineX2, VectralLineY2, TempList)
            If TempList.Count > 1 Then
                For i = TempList.Count - 1 To 1 Step -1
                    If Math.Round(TempList(i).X, 3) = Math.Round(TempList(i - 1).X, 3) AndAlso Math.Round(TempList(i).Y, 3) = Math.Round(TempList(i - 1).Y, 3) Then
                        TempList.RemoveAt(i)
                    End If
                Next
            End If
            Return TempList
        End Function


        ''' <summary>
        ''' The returned list holds new Footing objects, each filled by Copy from the matching
        ''' original. The original instances are not placed in it.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of Footing)) As List(Of Footing)
            Dim R As New List(Of Footing)
            For Each Val As Footing In L
                Dim T As New Footing(False)
                Val.Copy(T, True, False)
                R.Add(T)
            Next
            Return R
        End Function

        ''' <summary>
        ''' Rebuilds the side-view hit region. The DetectionPath is created on first use and always
        ''' reset, and then one rectangle is added per pair of crossings at yView, spanning the cap
        ''' from z to z+T. Pile hit paths are then refreshed or cleared.
        ''' </summary>
        Sub GenerateDetectionPathSideView(ByRef DSindex As Integer, ByRef yView As Double, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyViewInfo As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef SCLLoad As Double)
            If DetectPath Is Nothing Then
                DetectPath = New DetectionPath(DSindex, 0, 0, 0)
            End If
            DetectPath.GRP.Reset()

            Dim ListX As New List(Of Double)
            ListX = ReturnListOfIntersectsAtY(yView)
            ' With no crossings the footing path stays empty after the reset, and the piles' paths
            ' are left as they were.
            If ListX.Count Then


                ' Screen y is Yo+(Ymax-value)·ScaleY, so higher elevations sit higher on screen.
                ' For example, Ymax=10, z=0, T=1 and ScaleY=20 with Yo=0 give YoN=180 for the top
                ' and YoN1=200 for the bottom.
                Dim YoN As Integer = Yo + (MyG.Ymax - (z + T)) * MyG.ScaleY
                Dim YoN1 As Integer = Yo + (MyG.Ymax - (z)) * MyG.ScaleY
                Dim G1 As New System.Drawing.Drawing2D.GraphicsPath
                ' Entries are taken in pairs as entry and exit x; an unpaired last entry is
                ' skipped.
                For i = 0 To ListX.Count - 2 Step 2
                    Dim g2 As New System.Drawing.Drawing2D.GraphicsPath
                    Dim TempX As Integer = Xo + (ListX(i) - MyG.Xmin) * MyG.ScaleX
                    Dim TempX2 As Integer = Xo + (ListX(i + 1) - MyG.Xmin) * MyG.ScaleX
                    ' Three lines go top, right side, then bottom, and CloseFigure adds the left
                    ' side.
                    g2.AddLine(TempX, YoN, TempX2, YoN)
                    g2.AddLine(TempX2, YoN, TempX2, YoN1)
                    g2.AddLine(TempX2, YoN1, TempX, YoN1)
                    g2.CloseFigure()
                    G1.AddPath(g2, False)
                    g2.Dispose()
                Next
                DetectPath.GRP.AddPath(G1, False)
                G1.Dispose()

                Dim indexP As Integer = -1
                For Each P As MOD_Footings.FootingPile In Piles
                    indexP += 1
                    If P.MyPile.MyPile.DetectPath Is Nothing Then
                        P.MyPile.MyPile.DetectPath = New MOD_NewDrawingFunctions.DetectionPath(nDesignSection, 1, indexP, 0)
                    End If
                    ' Only piles whose global Y lies within the view strip yView±ViewWidth/2 get a
                    ' regenerated path. The others are reset so that piles outside the section
                    ' cannot be hit.
                    If P.MyPile.MyPile.Y >= yView - DS.ViewWidth / 2 And P.MyPile.MyPile.Y <= yView + DS.ViewWidth / 2 Then
                        P.MyPile.MyPile.DetectPath.GenerateFromSupport(P.MyPile.MyPile, MyN, MyG, MyViewInfo, P.MyPile.MyPile.DetectPath, Xo, Yo, SCLLoad, DS)
                    Else
                        P.MyPile.MyPile.DetectPath.GRP.Reset()
                    End If
                Next

            End If
        End Sub


        ''' <summary>
        ''' Rebuilds the plan-view hit region from the transformed outline converted to screen
        ''' coordinates. The path is generated open and closed by CloseFigure instead of a repeated
        ''' point. Each pile's plan path is created on first use with its index in the footing.
        ''' </summary>
        Sub GenerateDetectionPathTopView(ByRef DSindex As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyViewInfo As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef SCLLoad As Double)
            If DetectPathPlan Is Nothing Then
                DetectPathPlan = New DetectionPath(DSindex, 0, 0, 0)
            End If
            DetectPathPlan.GRP.Reset()
            Dim X1() As Double
            Dim Y1() As Double
            Dim Y0 As Integer
            Dim X0 As Integer
            Dim Ytemp As Integer
            Dim Xtemp As Integer
            GeneratePathPTS(X1, Y1, True, False)
            'CREATE FROM PERIMETER
            If X1 IsNot Nothing Then
                Dim TempGrPath As New System.Drawing.Drawing2D.GraphicsPath
                ' The same screen mapping is used as in the side view: x measured from Xmin times
                ' ScaleX, and y flipped from Ymax.
                X0 = Xo + (X1(0) - MyG.Xmin) * MyG.ScaleX
                Y0 = Yo + (MyG.Ymax - Y1(0)) * MyG.ScaleY
                For i = 1 To X1.GetUpperBound(0)
                    Xtemp = Xo + (X1(i) - MyG.Xmin) * MyG.ScaleX
                    Ytemp = Yo + (MyG.Ymax - Y1(i)) * MyG.ScaleY
                    TempGrPath.AddLine(X0, Y0, Xtemp, Ytemp)
                    X0 = Xtemp
                    Y0 = Ytemp
                Next
                TempGrPath.CloseFigure()
                DetectPathPlan.GRP.AddPath(TempGrPath, False)
                TempGrPath.Dispose()
                Dim indexP As Integer = -1
                For Each P As MOD_Footings.FootingPile In Piles
                    indexP += 1
                    If P.MyPile.MyPile.DetectPathPlan Is Nothing Then
                        P.MyPile.MyPile.DetectPathPlan = New MOD_NewDrawingFunctions.DetectionPath(nDesignSection, 2, indexP, 0)
                    End If
                    ' For non-helical piles the plan hit path is replaced by the FootingPile's own
                    ' DET path. Helical piles' plan paths are not changed here.
                    If Not P.MyPile.MyPile.IsHelical Then
                        P.MyPile.MyPile.DetectPathPlan.GRP.Reset()
                        If P.DET.GRP IsNot Nothing Then
                            P.MyPile.MyPile.DetectPathPlan.GRP.AddPath(P.DET.GRP, False)
                        End If
                    Else
                        ' nothing, detection is resetted completely
                        If P.DET.GRP IsNot Nothing Then
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Finds the two outermost points where a line through the footing centre at AngREF degrees
        ''' crosses the outline. It returns them ordered so that the first lies further back along
        ''' that direction. It returns Nothing when there are no crossings and two copies of the
        ''' point when there is a single crossing.
        ''' </summary>
        Function ReturnMinMaxPTSatVector(ByRef AngREF As Double) As List(Of MOD_RC_Slab.Node3D)
            Dim PT As List(Of MOD_RC_Slab.Node3D)

            Dim MaxDist As Double
            Dim MaxIndex1 As Integer
            Dim MaxIndex2 As Integer
            Dim TempDistance As Double

            Dim PTREF As New MOD_NodeClass.NODE(False)
            PTREF.X = Me.x
            PTREF.Y = Me.y
            PT = ReturnListOfInterectionsAlongLinePath(PTREF, RAD(AngREF))

            If PT.Count = 0 Then
                Return Nothing
            ElseIf PT.Count = 1 Then
                PT.Add(PT(0).Clone)
                Return PT
            End If
            ' Every pair of crossings is compared, and the farthest-apart pair is kept. MaxDist
            ' starts at zero, so if all points coincide both indices stay 0 and the first point is
            ' returned twice.
            For i = 0 To PT.Count - 2
                For j = i + 1 To PT.Count - 1
                    TempDistance = Node_DistancePlan(PT(i), PT(j))
                    If TempDistance > MaxDist Then
                        MaxIndex1 = i
                        MaxIndex2 = j
                        MaxDist = TempDistance
                    End If
                Next
            Next
            If MaxIndex2 < MaxIndex1 Then
                SwapValues(MaxIndex1, MaxIndex2)
            End If

            Dim I_ITEMS As New List(Of MOD_RC_Slab.Node3D)
            I_ITEMS.Add(PT(MaxIndex1).Clone)
            I_ITEMS.Add(PT(MaxIndex2).Clone)
            Dim ANGRAD = RAD(AngREF)
            ' Clones are rotated here so that the ordering test does not alter the points that are
            ' returned.
            Dim I_MOD_ITEMS As New List(Of MOD_RC_Slab.Node3D)
            I_MOD_ITEMS.Add(PT(MaxIndex1).Clone)
            I_MOD_ITEMS.Add(PT(MaxIndex2).Clone)
            Dim ANTI_AngRAD As Double
            ' Rotating by minus the angle about the centre lines the direction up with the x axis,
            ' so comparing x offsets orders the points along the direction. At AngREF=0 they are
            ' already aligned.
            If AngREF <> 0 Then
                ANTI_AngRAD = -ANGRAD
                Rotate_CoordinatesMult(I_MOD_ITEMS, Me.x, Me.y, ANTI_AngRAD)
            End If


            ' For example, with AngREF=0 and a rectangle with Bx=2 at x=5, the crossings at x=4
            ' and x=6 give TA_1=-1 and TA_2=1, and the order is kept.
            Dim TA_1 As Double = I_MOD_ITEMS(0).X - Me.x
            Dim TA_2 As Double = I_MOD_ITEMS(1).X - Me.x


            If TA_1 <= TA_2 Then
                Return I_ITEMS
            Else
                ' Swaps the pair by inserting a copy of the second point at the front and then
                ' removing the old second entry, which is now at index 2.
                I_ITEMS.Insert(0, I_ITEMS(1).Clone)
                I_ITEMS.RemoveAt(2)
                Return I_ITEMS

            End If

        End Function
        ''' <summary>
        ''' Shapes not listed below fall through to "Not defined".
        ''' </summary>
        Public Function ReturnShapeDescription() As String

            ReturnShapeDescription = "Not defined"

            Select Case Shape
                Case MOD_3D_Project.enumSHAPEtype.RECTANGLE
                    ReturnShapeDescription = "Rectangular"

                Case MOD_3D_Project.enumSHAPEtype.CIRCLE
                    ReturnShapeDescription = "Circular"

                Case MOD_3D_Project.enumSHAPEtype.OCTAGONAL
                    ReturnShapeDescription = "Octagonal"

                Case MOD_3D_Project.enumSHAPEtype.HEXAGONAL
                    ReturnShapeDescription = "Hexagonal"

                Case MOD_3D_Project.enumSHAPEtype.TRIANGULAR
                    ReturnShapeDescription = "Triangular"

                Case MOD_3D_Project.enumSHAPEtype.USERDEF
                    ReturnShapeDescription = "User defined"

            End Select
        End Function
        ''' <summary>
        ''' TB is indexed as (column, row) with 8 columns and NP+2 rows: a title row, a unit row,
        ''' and then one row per pile. Pile numbers start at 1. Numeric values are rounded to 3
        ''' decimals and stored as strings. With no piles, only the two header rows are filled.
        ''' </summary>
        Public Function GeneratePileInputTable(ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)
            Dim NP As Integer = Piles.Count
            ' column count
            Dim TB(7, NP + 1) As String
            Dim ROWcount As Integer
            ROWcount = 0
            TB(0, ROWcount) = "Pile"
            TB(1, ROWcount) = "Pile"
            TB(2, ROWcount) = "Pile"
            TB(3, ROWcount) = "Pile"
            TB(4, ROWcount) = "Local x"
            TB(5, ROWcount) = "Local y"
            TB(6, ROWcount) = "Local " & Mod_Math.GREEK_ALPHA
            TB(7, ROWcount) = "Vertical " & Mod_Math.GREEK_ALPHA
            ROWcount = 1
            TB(0, ROWcount) = "Number"
            TB(1, ROWcount) = "Name"
            TB(2, ROWcount) = "Section"
            TB(3, ROWcount) = "Length (" & MyI.UnitL & ")"
            TB(4, ROWcount) = "(" & MyI.UnitL & ")"
            TB(5, ROWcount) = "(" & MyI.UnitL & ")"
            TB(6, ROWcount) = "(deg)"
            TB(7, ROWcount) = "(deg)"

            For i = 0 To NP - 1
                ROWcount += 1
                TB(0, ROWcount) = i + 1
                TB(1, ROWcount) = Piles(i).MyPile.MyPile.Name
                TB(2, ROWcount) = Piles(i).GetPileName
                TB(3, ROWcount) = Math.Round(Piles(i).MyPile.MyPile.GetLength, 3)
                TB(4, ROWcount) = Math.Round(Piles(i).localX, 3)
                TB(5, ROWcount) = Math.Round(Piles(i).localY, 3)
                TB(6, ROWcount) = Math.Round(Piles(i).localROT, 3)
                TB(7, ROWcount) = Math.Round(Piles(i).MyPile.MyPile.Angle, 3)
            Next
            Return TB
        End Function


        Sub DrawReportPlan(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef DS As MOD_DesignSection.DesignSection, Optional ByVal OptDrawMesh As Boolean = False, Optional ByVal MySlabFEMresults As Integer = 0, Optional ByVal LAT_RES As Integer = 0)
            'Delta=margin in cm
            Dim MyView As MODgraphs.GraphSetting
            Dim nScale As Double
            Dim Xp() As Double
            Dim Yp() As Double


            ' adjust for hminmax and vminmax

            Dim Delta As Double = 5.0#
            ' A margin of 5 units is used, or 1.5 when UnitSystem is above 1, on each side of the
            ' outline.
            If GeneralInfo.UnitSystem > 1 Then
                Delta = 1.5
            End If

            GeneratePathPTS(Xp, Yp, True)

            ' View bounds come from the rotated and placed outline, so the frame fits the footing
            ' as it sits in the project.
            MyView.Xmax = Array_FindMax(Xp) + Delta ' find max X
            MyView.Xmin = Array_FindMin(Xp) - Delta ' fin min
            MyView.Ymax = Array_FindMax(Yp) + Delta
            MyView.Ymin = Array_FindMin(Yp) - Delta
            Dim AVGx = GetAverage(Xp)
            Dim AVGy = GetAverage(Yp)

            ' The smaller of the two axis ratios is used so that the whole outline fits without
            ' distortion. For example, a 12-by-6 window drawn into 600 by 600 gives min(50,
            ' 100)=50.
            nScale = Math.Min(MyWidth / (MyView.Xmax - MyView.Xmin), MyHeight / (MyView.Ymax - MyView.Ymin))
            ' The average is taken over the vertices, not the area centroid. For regular shapes
            ' centred on the origin it is the footing position.
            Plan_Scales(MyView, AVGx, AVGy, nScale, MyWidth, MyHeight)

            DrawPlan(g, System.Drawing.Color.LightGray, MyN, MyView, 0, 0, nScale, True, True, Project3D.GeneralInfo, OptDrawMesh, MySlabFEMresults, DS, LAT_RES, False, False, False, 0, False, DrawHelicalPileResults.ShowLocalReactions)


        End Sub

        ''' <summary>
        ''' Same framing as DrawReportPlan. It differs only in the fill colour, the value passed in
        ''' the eighth argument, and the strip, reinforcement, result and name options it forwards
        ''' to DrawPlan.
        ''' </summary>
        Sub DrawReportPlanReinforcements(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef DS As MOD_DesignSection.DesignSection, Optional ByVal OptDrawMesh As Boolean = False, Optional ByVal MySlabFEMresults As Integer = 0, Optional ByVal LAT_RES As Integer = 0, Optional ByVal ShowStrips As Boolean = False, Optional ByVal ShowTopR As Boolean = False, Optional ByVal ShowBotR As Boolean = False, Optional ByVal SlabResultVis As Integer = 0, Optional ByVal ShowRnames As Boolean = False)
            'Delta=margin in cm
            Dim MyView As MODgraphs.GraphSetting
            Dim nScale As Double
            Dim Xp() As Double
            Dim Yp() As Double


            ' adjust for hminmax and vminmax

            Dim Delta As Double = 5.0#
            If GeneralInfo.UnitSystem > 1 Then
                Delta = 1.5
            End If

            GeneratePathPTS(Xp, Yp, True)

            MyView.Xmax = Array_FindMax(Xp) + Delta ' find max X
            MyView.Xmin = Array_FindMin(Xp) - Delta ' fin min
            MyView.Ymax = Array_FindMax(Yp) + Delta
            MyView.Ymin = Array_FindMin(Yp) - Delta
            Dim AVGx = GetAverage(Xp)
            Dim AVGy = GetAverage(Yp)

            nScale = Math.Min(MyWidth / (MyView.Xmax - MyView.Xmin), MyHeight / (MyView.Ymax - MyView.Ymin))
            Plan_Scales(MyView, AVGx, AVGy, nScale, MyWidth, MyHeight)

            DrawPlan(g, System.Drawing.Color.LightYellow, MyN, MyView, 0, 0, nScale, False, True, Project3D.GeneralInfo, OptDrawMesh, MySlabFEMresults, DS, LAT_RES, ShowStrips, ShowBotR, ShowTopR, SlabResultVis, ShowRnames, DrawHelicalPileResults.ShowLocalReactions)


        End Sub


        ''' <summary>
        ''' Draws an elevation cut at the middle of yMin to yMax. The width spans the outermost
        ''' crossings plus 2·max(T,1) on each side. The height runs from z+max(3T, T+2L) down to the
        ''' deepest pile tip minus 3T. Unlike the plan view, x and y are scaled independently.
        ''' </summary>
        Sub DrawReportSideView(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef yMin As Double, ByRef yMax As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyDrawResults() As Boolean, ByVal OptShowYY As Boolean)
            Dim MyI As MODprojectInfo.ProjectInformation = DS.ProjectInfo

            Dim MyView As MODgraphs.GraphSetting
            Dim IntersectX As New List(Of Double)
            Dim MinMaxX(1) As Double
            IntersectX = ReturnListOfIntersectsAtY(0.5 * (yMin + yMax))
            If IntersectX.Count Then


                MinMaxX(0) = IntersectX(0)
                MinMaxX(1) = IntersectX(IntersectX.Count - 1)
                ' The list is sorted by ReturnListOfIntersectsAtY, but the ends are still swapped
                ' if they come out reversed.
                If MinMaxX(0) > MinMaxX(1) Then
                    SwapValues(MinMaxX(0), MinMaxX(1))
                End If

                MyView.Xmin = MinMaxX(0) - Math.Max(T, 1) * 2
                MyView.Xmax = MinMaxX(1) + Math.Max(T, 1) * 2
                ' For example, z=0, T=1 and L=0.5 give Ymax=max(3,2)=3. A 10-unit pile then gives
                ' Ymin=-10-3=-13.
                MyView.Ymax = z + Math.Max(T * 3, T + L * 2)
                MyView.Ymin = z
                For Each P As MOD_Footings.FootingPile In Piles
                    MyView.Ymin = Math.Min(MyView.Ymin, z - P.MyPile.MyPile.GetLength)
                Next
                MyView.Ymin = MyView.Ymin - 3 * T

                MyView.ScaleX = MyWidth / (MyView.Xmax - MyView.Xmin)
                MyView.ScaleY = MyHeight / (MyView.Ymax - MyView.Ymin)

                MyView.ReverseY = True
                Draw(g, MyView, MyN, 0, 0, MyI, True, yMin, yMax, True, DS)


                ' Lateral and axial results are drawn only when load stage MyN is active for this
                ' footing.
                If IsActive(MyN) Then
                    Dim optDrawResults As Boolean = True

                    Dim PileList As New List(Of MODgraphs.GraphSetting)

                    Dim ItemList As New List(Of Integer)
                    ' The result font size is a tenth of the image width, and LR is half of that.
                    ' O is passed as 1 when OptShowYY is set and 0 otherwise.
                    Dim FSIZE As Integer = MyWidth / 10
                    Dim LR As Integer = FSIZE / 2
                    Dim O As Integer = 0
                    If OptShowYY Then
                        O = 1
                    End If
                    DrawHelicalPileResults.DrawLateralAnalysisResultsPileCapBase(g, MyN, MyDrawResults, MyView, 0, 0, FSIZE, LR, Me, PileList, ItemList, yMin, yMax, O)


                    ' optDrawResults is always True here, so only the AxialCompressionReaction
                    ' flag decides whether axial reactions are drawn.
                    If MyDrawResults(enumLateral_Results.AxialCompressionReaction) And optDrawResults = True Then
                        DrawHelicalPileResults.DrawAxialLoadReaction(g, MyN, MyView, 0, 0, Me, DrawHelicalPileResults.DetermineLoadDrawingScale(DS, MyN, MyView), yMin, yMax)
                    End If
                End If


            End If
        End Sub

        ''' <summary>
        ''' Table is indexed as (quantity, column): 8 quantities, two header columns holding the
        ''' name and the unit, then one column per load stage from 0 to the upper bound of IsActive.
        ''' </summary>
        Function GenerateSingleLoadSummary(ByRef MyI As MODprojectInfo.ProjectInformation) As String(,)
            Dim nColumn As Integer = IsActive.GetUpperBound(0)
            Dim Table(7, nColumn + 2) As String
            Table(0, 0) = "Stage"
            Table(0, 1) = "Number"
            Table(1, 0) = "Load is"
            Table(1, 1) = "Active"
            Table(2, 0) = "Axial load"
            Table(2, 1) = "(" & GeneralInfo().UnitF & ")"
            Table(3, 0) = "F.xx"
            Table(3, 1) = "(" & GeneralInfo().UnitF & ")"
            Table(4, 0) = "F.yy"
            Table(4, 1) = "(" & GeneralInfo().UnitF & ")"
            Table(5, 0) = "M.xx"
            Table(5, 1) = "(" & GeneralInfo().UnitM & ")"
            Table(6, 0) = "M.yy"
            Table(6, 1) = "(" & GeneralInfo().UnitM & ")"
            Table(7, 0) = "T"
            Table(7, 1) = "(" & GeneralInfo().UnitM & ")"
            ' Stage numbers start at 0, unlike the pile table. Inactive stages show "N/A" for
            ' every value.
            For i = 0 To nColumn
                Dim nD As Integer = i + 2
                Table(0, nD) = i
                If IsActive(i) Then
                    Table(1, nD) = "Yes"
                    ' Forces (P, Vx, Vy) use RoundF digits, and moments and torsion use RoundM, to
                    ' match the unit labels in the headers.
                    Table(2, nD) = Math.Round(P(i), Project3D.GeneralInfo.RoundF)
                    Table(3, nD) = Math.Round(Vx(i), Project3D.GeneralInfo.RoundF)
                    Table(4, nD) = Math.Round(Vy(i), Project3D.GeneralInfo.RoundF)
                    Table(5, nD) = Math.Round(Mx(i), Project3D.GeneralInfo.RoundM)
                    Table(6, nD) = Math.Round(Myy(i), Project3D.GeneralInfo.RoundM)
                    Table(7, nD) = Math.Round(Torsion(i), Project3D.GeneralInfo.RoundM)
                Else
                    Table(1, nD) = "No"
                    Table(2, nD) = "N/A"
                    Table(3, nD) = "N/A"
                    Table(4, nD) = "N/A"
                    Table(5, nD) = "N/A"
                    Table(6, nD) = "N/A"
                    Table(7, nD) = "N/A"
                End If
            Next
            Return Table
        End Function

    End Class
End Module
