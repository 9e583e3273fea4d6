' Represents a tunnel or utility alignment as an ordered list of AlignmentNode points, together
' with the settings that describe the tunnel or pipe it carries. Small helpers append, insert,
' move and remove nodes. Draw renders the nodes and the path from GenereratePathPointList in plan
' (X against Y), and Draw2D renders the path from GenerateFullPathPointListWithElevations in
' profile (X against Z); each keeps the widened outline of the path it drew in MyDetect or
' MyDetect2d. SelectPoint returns the index of a node near a coordinate, and movepoint takes that
' index to rewrite the node's X and Y. Shared helpers find alignments by TAG and clone whole
' lists, and one method passes the alignment to an external generator with its distances scaled to
' the project's unit system.
Imports GMap.NET.WindowsForms
Partial Module MOD_SubwayAlignment
    ''' <summary>
    ''' Declared at module level, so a single list is shared by every alignment instead of being
    ''' held by each one.
    ''' </summary>
    Public StationTemplates As List(Of StationTemplate)

    Partial Public Class SubwayAlignment
        Public Name As String = ""
        Public TAG As String = ""
        Public Points As New List(Of AlignmentNode)
        ''' <summary>
        ''' Holds TYPE_TUNNEL or TYPE_UTILITY; the tunnel fields and the utility fields below sit
        ''' side by side on every instance whichever type is set.
        ''' </summary>
        Public TYPE As Integer
        Public Const TYPE_TUNNEL As Integer = 0
        Public Const TYPE_UTILITY As Integer = 1
        Public IsExisting As Boolean ' IF THE ALIGNMENT IS EXISTING OR RETIRED (FOR HISTORICAL PURPOSE)

        ''' <summary>
        ''' GetUtilitySubtypeDescribe turns these codes into names; value 6 (UTILITY_OTHER) is also
        ''' accepted and shows as Other.
        ''' </summary>
        Public UTILITY_SUBTYPE As Integer = 0 ' = 0 NOT DEFINED ' MyTyp = 1 ' GAS ' MyTyp = 2 ' WATER ' MyTyp = 3 ' SEWER ' MyTyp = 4 ' ELECTRICAL ' MyTyp = 5 ' COMMUNICATION
        Public Const UTILITY_NOT_DEFINED As Integer = 0
        Public Const UTILITY_GAS As Integer = 1
        Public Const UTILITY_WATER As Integer = 2
        Public Const UTILITY_SEWER As Integer = 3
        Public Const UTILITY_ELECTRICAL As Integer = 4
        Public Const UTILITY_COMMUNICATION As Integer = 5
        Public Const UTILITY_OTHER As Integer = 6
        Public Multiplier As Integer = 10  ' Multiplier for the generation of the detailed path (default is 10)
        Public Stations As New List(Of StationTemplate) ' Lets count the stations (rough check of the location)

        ''' <summary>
        ''' Draw and Draw2D set this back to 0 for every node they draw, and Clone copies the
        ''' current value.
        ''' </summary>
        Public ArcNumber As Integer = 0
        Public Const alignment_Line As Integer = 0
        Public Const alignment_Arc_3points As Integer = 1

        ''' <summary>
        ''' Draw and Draw2D each replace GRP with a new GraphicsPath, so it holds only the outline
        ''' from the most recent draw, in screen coordinates that already include the scale and the
        ''' Xo/Yo offsets.
        ''' </summary>
        Public MyDetect As New DetectionPath
        Public MyDetect2d As New DetectionPath
        Public MyColor As Color = Color.Blue
        Public IsLocked As Boolean = False
        Public UseVerticalProfiles As Boolean '     ' Optional profiles (this profiles should be made on Limbo horizontal space - start from 0 and go along the axis)
        Public VerticalProfiles As New List(Of VerticalAlignmentCollection) '     ' Optional profiles (this profiles should be made on Limbo horizontal space - start from 0 and go along the axis)

        Public ConstructionSections As New List(Of SubwayConstructionSection)
        Public GeoSectionTag As String ' GEO SECTION

        ' WHAT SHOULD BE EXAMINED
        Public ExamineDisplacements As Integer = 0  ' = 0 no examination -- = 1 examine 3d deformed surface -- = 2 examine intersection of DS with the profile
        Public Const ExamineDisplacements_NO As Integer = 0
        Public Const ExamineDisplacements_3D_Surface As Integer = 1
        Public Const ExamineDisplacements_2D_DS_Intersections As Integer = 2
        ''' <summary>
        ''' All three diameters start at -1.0, which marks them as not assigned yet.
        ''' </summary>
        Public DiameterDXdrilling As Double = -1.0  'BOREHOLE DIAMETER DURING DRILLING
        Public DiameterBorePipe As Double = -1.0    'DIAMETER OF THE BOREHOLE
        Public DiameterDX As Double = -1.0          'INNER DIAMETER OF THE UTILITY
        Public MAT_TYPE As Integer      ' type of material foreseen (0 GFM // 1 = HDPE)
        Public PercentCondition As Double = 75.0      ' WHAT IS THE PERCENT CONDITION OF THE PIPE IN RECEIVING THE LOAD VS THE HEALTHY POSITION
        Public UtilitySectionTag As String = "" ' THE TAG OF THE SECTION THAT IS ASSIGNED TO THE UTILITY
        Public DamageProfileTag As String
        Public SegmentTypLength As Double = 0.0
        Public OperationalProfileTag As String
        Public TunnelConstructionType As Integer ' 1 = rock // 2 = soil
        Public TunnelPurpose As Integer ' 1 = observation // 2 ventilation

        Public YearsInService As Integer = 0
        Public StageManager As New ItemActiveStateManager  'THIS CLASS STORES INFO ON WHICH STAGE THE ITEM IS APPLICABLE
        Public HYDsettings As New HydFractureAnalysisSettings
        '**************SEARCHING FOR MINIMUM ERROR ON DRAWING
        Public selectedstations As New List(Of StationTemplate) 'creating list for storing all stations that are selected to be changed

        Public selectedstationsWithPoint As New List(Of StationTemplate)
        Public selectedstationsArc As New List(Of StationTemplate)
        ''' <summary>
        ''' SelectPoint writes the X and Y of the node it hits into this point and leaves Z
        ''' unchanged.
        ''' </summary>
        Public selectchangepoint As New Node3D  'Saving the coordinates of the point that we are gone change
        Public rotatingcenters As New List(Of AlignmentNode)  'List of the change centers will be saved here
        Public movingstationlists As New List(Of Integer)
        Public movingstationlistspoint As New List(Of Integer)
        Public movingstationlistsArc As New List(Of Integer)
        Public listoferrors As New List(Of Double)
        Public pointinside As Boolean = False
        Public arcdistance As New List(Of Double) ' default = dectect the arc as normal arc
        Public debuging As Integer = 1
        Public anglearc As New List(Of Double)
        Public intiyolo As Integer = 0


        Public Sub New()

        End Sub

        Public Sub New(ByVal MyTag As String)
            Me.TAG = MyTag
        End Sub

        ''' <summary>
        ''' Starts the alignment with one node built from starting_point, while Name and TAG stay
        ''' empty.
        ''' </summary>
        Public Sub New(ByVal starting_point As Node3D)
            Points.Add(New AlignmentNode(starting_point))
        End Sub
        ''' <summary>
        ''' Converts both node lists through AlignmentNode.ModifyUnitList and then forwards U1 and
        ''' U2 to HYDsettings; HYDsettings is the only member checked for Nothing before use.
        ''' </summary>
        Public Sub modifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean, ByRef U1 As Integer, ByRef U2 As Integer)

            AlignmentNode.ModifyUnitList(Me.Points, U, DoRound)
            AlignmentNode.ModifyUnitList(Me.rotatingcenters, U, DoRound)

            If Not Me.HYDsettings Is Nothing Then
                HYDsettings.ModifyUnits(U, DoRound, U1, U2)
            End If
        End Sub

        Public Sub genereateOtherAligmentsFromOptimisationNearMe(ByRef p3 As Project3D_Deep, Optional ByVal AligmentMinDistance As Double = 0, Optional ByVal AligmentMaxdistance As Double = 100, Optional ByVal minimumdistances As Double = 200, Optional ByVal SmoothingRadius As Double = 200, Optional ByVal minimumTriangleDistanse As Double = 500, Optional ByVal maximumtriagledistance As Double = 1500)
            ' The arguments are given in metres, and the factor a scales them to the project's
            ' units: UnitSystem 1 uses 3.28084 feet per metre, so the default maximum distance of
            ' 100 becomes 328.084, while any other system keeps 1.0.
            Dim a As Double = 1.0
            Select Case p3.GeneralInfo.UnitSystem
                Case 1
                    a = 3.28084
                Case 2
                    a = 1.0
            End Select
            ' MOD ON 50722 TO ADD SOMOTHING RADIUS
            Global.SolleNia.SubwayOptionNodes.CreateSubwayAlignmentsNearAligment2(Me, p3, AligmentMinDistance * a, AligmentMaxdistance * a, minimumdistances * a, SmoothingRadius * a, minimumTriangleDistanse * a, maximumtriagledistance * a, False, -1.0, 0, 30.0)

        End Sub
#Region "static functions"

        ''' <summary>
        ''' Returns the first alignment whose TAG matches exactly (ordinal string comparison), or
        ''' Nothing when the list is Nothing, empty or has no match.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef L As List(Of SubwayAlignment), ByRef TAG_TO_MATCH As String) As SubwayAlignment
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each at In L
                If at.TAG = TAG_TO_MATCH Then Return at
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses the same matching as ReturnFromTag but returns the position; i is incremented
        ''' before the test, so the first element gives 0, and -1 means no match.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef L As List(Of SubwayAlignment), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            Dim i As Integer = -1
            For Each at In L
                i += 1
                If at.TAG = TAG_TO_MATCH Then Return i
            Next
            Return -1
        End Function

#End Region

#Region "CLONE"

        ''' <summary>
        ''' A Nothing list returns Nothing rather than an empty list; otherwise each element is
        ''' cloned in order.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of SubwayAlignment), Optional ByVal CopyNameAndTag As Boolean = True) As List(Of SubwayAlignment)
            If L Is Nothing Then Return Nothing

            Dim NewL As New List(Of SubwayAlignment)
            For Each s In L
                NewL.Add(s.Clone(CopyNameAndTag))
            Next
            Return NewL
        End Function

        ''' <summary>
        ''' StageManager.Clone and HYDsettings.Clone are called without checks, so both must be set;
        ''' when CopyNameAndTag is False the copy keeps the empty default Name and TAG.
        ''' </summary>
        Public Function Clone(Optional ByVal CopyNameAndTag As Boolean = True) As SubwayAlignment
            Dim NewAlignment As New SubwayAlignment
            If CopyNameAndTag Then
                NewAlignment.Name = Me.Name
                NewAlignment.TAG = Me.TAG
            End If

            ' Points, Stations, VerticalProfiles and ConstructionSections are filled through each
            ' type's CloneList, not by assigning the source lists.
            NewAlignment.Points = AlignmentNode.CloneList(Me.Points)
            NewAlignment.Multiplier = Me.Multiplier ' Multiplier for the generation of the detailed path (default is 10)
            NewAlignment.ArcNumber = Me.ArcNumber
            NewAlignment.MyColor = Me.MyColor
            NewAlignment.IsLocked = Me.IsLocked
            NewAlignment.UseVerticalProfiles = Me.UseVerticalProfiles
            NewAlignment.Stations = StationTemplate.CloneList(Me.Stations)
            NewAlignment.VerticalProfiles = VerticalAlignmentCollection.CloneList(Me.VerticalProfiles)

            NewAlignment.ConstructionSections = SubwayConstructionSection.CloneList(Me.ConstructionSections)
            NewAlignment.GeoSectionTag = Me.GeoSectionTag
            NewAlignment.TYPE = Me.TYPE
            NewAlignment.IsExisting = Me.IsExisting

            NewAlignment.ExamineDisplacements = Me.ExamineDisplacements
            NewAlignment.UTILITY_SUBTYPE = Me.UTILITY_SUBTYPE
            NewAlignment.DiameterDX = Me.DiameterDX
            NewAlignment.DiameterDXdrilling = Me.DiameterDXdrilling
            NewAlignment.DiameterBorePipe = Me.DiameterBorePipe
            NewAlignment.MAT_TYPE = Me.MAT_TYPE
            NewAlignment.PercentCondition = Me.PercentCondition
            NewAlignment.DamageProfileTag = Me.DamageProfileTag

            NewAlignment.SegmentTypLength = Me.SegmentTypLength
            NewAlignment.TunnelConstructionType = Me.TunnelConstructionType
            NewAlignment.TunnelPurpose = Me.TunnelPurpose


            NewAlignment.OperationalProfileTag = Me.OperationalProfileTag
            NewAlignment.YearsInService = Me.YearsInService

            NewAlignment.StageManager = Me.StageManager.Clone
            NewAlignment.HYDsettings = Me.HYDsettings.Clone


            NewAlignment.UtilitySectionTag = Me.UtilitySectionTag

            Return NewAlignment
        End Function

#End Region

        ''' <summary>
        ''' Maps the UTILITY_* codes to display names; any value outside 0 to 6 returns an empty
        ''' string.
        ''' </summary>
        Public Shared Function GetUtilitySubtypeDescribe(ByRef MyTyp As Integer) As String
            Select Case MyTyp
            ' MyTyp = 0 ' NOT DEFINED 
            ' MyTyp = 1 ' GAS 
            ' MyTyp = 2 ' WATER 
            ' MyTyp = 3 ' SEWER 
            ' MyTyp = 4 ' ELECTRICAL 
            ' MyTyp = 5 ' COMMUNICATION
            Case 0
                Return "Not defined"
            Case 1
                Return "Gas"
            Case 2
                Return "Water"
            Case 3
                Return "Sewer"
            Case 4
                Return "Electrical"
            Case 5
                Return "Communications"
            Case 6
                Return "Other"
            End Select
            Return ""
        End Function


        ''' <summary>
        ''' Appends a new node at the end, built from the three coordinates.
        ''' </summary>
        Public Sub SetLastPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Dim n As New Node3D
            n.X = x
            n.Y = y
            n.Z = z
            Me.Points.Add(New AlignmentNode(n))
        End Sub

        ''' <summary>
        ''' Drops the last node; the list must not be empty, because RemoveAt(-1) throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Public Sub removeLastPoint()
            Me.Points.RemoveAt(Me.Points.Count - 1)
        End Sub

        Public Sub AddPoint(ByVal Point1 As Node3D, ByVal Alignment1 As Integer)


            Me.Points.Add(New AlignmentNode(Point1, Alignment1))
        End Sub

        ''' <summary>
        ''' Inserts at Count - 1 so the current last node stays last; with 3 nodes the new node goes
        ''' to index 2 and the old last node moves to 3. An empty list gives index -1 and throws.
        ''' </summary>
        Public Sub InsertPointBeforeLast(ByVal Point1 As Node3D, ByVal Alignment1 As Integer)
            Dim s As Integer = Me.Points.Count - 1
            Me.Points.Insert(s, New AlignmentNode(Point1, Alignment1))
        End Sub

        ''' <summary>
        ''' Interpolates Z linearly by horizontal distance from point1: with point1 (0,0,10), point2
        ''' (100,0,20) and inside (25,0), dt1 = 25 and dt2 = 100, so Z = 10 * 0.25 + 10 = 12.5. The
        ''' distance has no sign, so a point behind point1 still raises Z toward point2; when both
        ''' points share X and Y, dt2 is 0 and the Double division gives NaN or infinity instead of
        ''' throwing.
        ''' </summary>
        Public Function GenerateZforzy(ByVal point1 As Node3D, ByVal point2 As Node3D, ByVal insidex As Double, ByVal insidey As Double)
            Dim Zforzy As Double
            Dim Zz0z1 As Double = point2.Z - point1.Z

            Dim dt2 As Double = Math.Sqrt(Math.Abs(point2.X - point1.X) ^ 2 + Math.Abs(point2.Y - point1.Y) ^ 2)
            Dim dt1 As Double = Math.Sqrt(Math.Abs(insidex - point1.X) ^ 2 + Math.Abs(insidey - point1.Y) ^ 2)

            Zforzy = Zz0z1 * (dt1 / (dt2)) + point1.Z

            Return Zforzy

        End Function


        Public Sub Draw(ByVal g As Graphics, ByVal MyG As GraphSetting, ByVal MyPen As Pen, ByRef selectedpoint As Integer, ByRef Xo As Integer, ByRef Yo As Integer)

            ' Any runtime error jumps to L0 and ends the draw silently, possibly after part of the
            ' drawing and part of MyDetect has been done.
            On Error GoTo L0

            MyDetect.GRP = New Drawing2D.GraphicsPath
            'points
            For i = 0 To Me.Points.Count - 1
                Dim MySelectedPen As Pen

                If i = selectedpoint Then
                    MySelectedPen = New Pen(Color.Red, 3)
                    MySelectedPen.DashStyle = Drawing2D.DashStyle.Solid


                    ' Screen X is (X - Xmin) * ScaleX + Xo and screen Y is flipped as (Ymax - Y) *
                    ' ScaleY + Yo; subtracting 3 centres the 6-pixel circle on the node.
                    Dim xx As Integer = CInt((Me.Points(i).Point.X - MyG.Xmin) * MyG.ScaleX - 3 + Xo)
                    Dim yy As Integer = CInt((MyG.Ymax - Me.Points(i).Point.Y) * MyG.ScaleY - 3 + Yo)
                    g.DrawEllipse(MySelectedPen, xx, yy, 6, 6)
                    MySelectedPen.Dispose()

                    Me.ArcNumber = 0
                Else
                    Dim xx As Integer = CInt((Me.Points(i).Point.X - MyG.Xmin) * MyG.ScaleX - 3 + Xo)
                    Dim yy As Integer = CInt((MyG.Ymax - Me.Points(i).Point.Y) * MyG.ScaleY - 3 + Yo)
                    g.DrawEllipse(MyPen, xx, yy, 6, 6)
                    Me.ArcNumber = 0
                End If

            Next

            'path
            Dim mypath2 As List(Of Node3D) = Me.GenereratePathPointList

            Dim DrawPath As New Drawing2D.GraphicsPath
            ' The array has one Point per path vertex, so the polyline runs through the detailed
            ' path, not just the nodes.
            Dim p(mypath2.Count - 1) As Point

            For i = 0 To mypath2.Count - 1
                p(i).X = CInt(((mypath2(i).X - MyG.Xmin) * MyG.ScaleX) + Xo)
                p(i).Y = CInt((MyG.Ymax - (mypath2(i).Y)) * MyG.ScaleY + Yo)
            Next

            DrawPath.AddLines(p)
            g.DrawPath(MyPen, DrawPath)

            ' Widen converts DrawPath in place into the outline of a stroke two units wider than
            ' MyPen, and MyDetect stores that outline, not the thin drawn line.
            Dim MySelectedPen2 As New Pen(Color.Yellow, MyPen.Width + 2)
            DrawPath.Widen(MySelectedPen2)
            MySelectedPen2.Dispose()
            MyDetect.GRP.AddPath(DrawPath, False)
            DrawPath.Dispose()

            ' Stations are drawn last, so they appear on top of the path.
            For Each s In Me.Stations
                s.Draw(g, MyG, Color.BlueViolet)

            Next

L0:
        End Sub

        Public Sub Draw2D(ByVal g As Graphics, ByVal MyG As GraphSetting, ByVal MyPen As Pen, ByRef selectedpoint As Integer, ByRef Xo As Integer, ByRef Yo As Integer)

            On Error GoTo L0

            MyDetect2d.GRP = New Drawing2D.GraphicsPath
            ' dd is 10, or 2.5 when UnitSystem is above 1, and is passed as the second argument to
            ' the elevation path generator below.
            Dim dd As Double = 10
            If Project3D.GeneralInfo.UnitSystem > 1 Then dd = 2.5
            'points
            For i = 0 To Me.Points.Count - 1
                Dim MySelectedPen As Pen

                If i = selectedpoint Then
                    MySelectedPen = New Pen(Color.Red, 3)
                    MySelectedPen.DashStyle = Drawing2D.DashStyle.Solid


                    Dim xx As Integer = CInt((Me.Points(i).Point.X - MyG.Xmin) * MyG.ScaleX - 3 + Xo)
                    ' Same layout as Draw but with Z on the vertical axis, so this is a profile
                    ' view and the nodes' Y does not affect it.
                    Dim yy As Integer = CInt((MyG.Ymax - Me.Points(i).Point.Z) * MyG.ScaleY - 3 + Yo)
                    g.DrawEllipse(MySelectedPen, xx, yy, 6, 6)
                    MySelectedPen.Dispose()

                    Me.ArcNumber = 0
                Else
                    Dim xx As Integer = CInt((Me.Points(i).Point.X - MyG.Xmin) * MyG.ScaleX - 3 + Xo)
                    Dim yy As Integer = CInt((MyG.Ymax - Me.Points(i).Point.Z) * MyG.ScaleY - 3 + Yo)
                    g.DrawEllipse(MyPen, xx, yy, 6, 6)
                    Me.ArcNumber = 0
                End If

            Next

            'path
            Dim mypath2 As List(Of Node3D) = Me.GenerateFullPathPointListWithElevations(0, dd, False)

            Dim DrawPath As New Drawing2D.GraphicsPath
            Dim p(mypath2.Count - 1) As Point

            For i = 0 To mypath2.Count - 1
                p(i).X = CInt(((mypath2(i).X - MyG.Xmin) * MyG.ScaleX) + Xo)
                p(i).Y = CInt((MyG.Ymax - (mypath2(i).Z)) * MyG.ScaleY + Yo)
            Next

            DrawPath.AddLines(p)
            g.DrawPath(MyPen, DrawPath)

            Dim MySelectedPen2 As New Pen(Color.Yellow, MyPen.Width + 2)
            DrawPath.Widen(MySelectedPen2)
            MySelectedPen2.Dispose()
            MyDetect2d.GRP.AddPath(DrawPath, False)
            DrawPath.Dispose()

            For Each s In Me.Stations
                s.Draw(g, MyG, Color.BlueViolet)

            Next

L0:
        End Sub

        ''' <summary>
        ''' Returns the index of the first node whose X and Y both lie within ErrorValue of the
        ''' given coordinate (a square box, not a circle) and stores that node's X and Y in
        ''' selectchangepoint; returns -1 when no node is close enough.
        ''' </summary>
        Public Function SelectPoint(ByRef Coordsx As Double, ByRef coordsy As Double, ByRef ErrorValue As Integer)

            For i = 0 To Me.Points.Count - 1


                If Math.Abs(Coordsx - Me.Points(i).Point.X) <= ErrorValue And Math.Abs(coordsy - Me.Points(i).Point.Y) <= ErrorValue Then
                    Me.selectchangepoint.X = Points(i).Point.X
                    Me.selectchangepoint.Y = Points(i).Point.Y
                    Return i
                End If
            Next
            Return -1


        End Function


        ''' <summary>
        ''' Moves the node horizontally only, keeping its Z; SelectedPoint must be a valid index,
        ''' such as a non-negative result from SelectPoint.
        ''' </summary>
        Public Sub movepoint(ByRef SelectedPoint As Integer, ByRef Coordsx As Double, ByRef coordsy As Double)
            Points(SelectedPoint).Point.X = Coordsx
            Points(SelectedPoint).Point.Y = coordsy
        End Sub

    End Class


End Module
