Imports System.Windows
Imports GeometryLib

Partial Module Mod_Math

#Region "File Description --------------------------------------------------------------------------------------"
'This file contains the following mathematical functions:


#End Region

#Region "Vector and Parameter Functions --------------------------------------------------------------------------------------"


#Region "   X, Y Path Parameters --------------------------------------------------------------------------------------"
    Public Sub Offset_Path(ByRef XP() As Double, ByRef YP() As Double, ByRef XF() As Double, ByRef YF() As Double, ByRef OFF As Double, ByVal OpenPathB As Boolean)
#Region "Subroutine Description"
        ''' <summary>
        ''' Offsets a given path to create two paths that are each at a fixed distance 
        ''' from the given path. The offset paths can be generated on the left side 
        ''' from the given path and on the right side. Positive offsetting results in 
        ''' enlargement of a polygon, whereas negative offsetting results in shrinkage 
        ''' of a polygon. 
        ''' </summary>
        ''' <param name="XF">The x coordinates of the resulting path</param>
        ''' <param name="YF">The Y coordinates of the resulting path</param>
        ''' <param name="XP">The x coordinates of the original path to be offset</param>
        ''' <param name="YP">The Y coordinates of the original path to be offset</param>
        ''' <param name="OFF">the offset distance. Positive values create enlargement of a path, 
        ''' whereas negative values create shrinkage of a path.</param>
        ''' <remarks></remarks>
        ''' 
#End Region ' ------------------------Done 25/6/2013---------------------------
        Dim CL As Double        'clearance beyond point claculated from average angle
        Dim OffX As Double
        Dim OffY As Double
        Dim ALPHA As Double     'angle from POST
        Dim BETA As Double      'angle to POST
        Dim TETA As Double      'average angle
        Dim ii As Integer
        Dim No As Integer
        Dim XT() As Double = {}, YT() As Double = {}
        Dim OrigClosedPath As Boolean
        Dim MM As Double


        No = XP.GetUpperBound(0)
        ReDim XT(0 To No)
        ReDim YT(0 To No)
        OrigClosedPath = False 'assume open path
        ' Exact equality of the first and last point marks a closed path. The duplicate is dropped
        ' so vertex 0 is offset once, with wrap-around neighbours, and is re-appended at the end.
        If XP(0) = XP(No) And YP(0) = YP(No) Then
            No = No - 1
            ReDim XT(0 To No)
            ReDim YT(0 To No)
            OrigClosedPath = True 'then it was a closed path to start with
        End If


        ' Fewer than three distinct points means the path is treated as a single segment.
        If No < 2 Then
            GoTo SML
        Else
            For ii = 1 To No - 1
                'get BETA for the POST, i.e. the angle from the POST to the point behind, as the first step
                '   in the the POST offset
                ii = ii
                Try
                    ' If FindAnglefromX throws, the angle falls back to 0 and this vertex is still
                    ' offset, so one bad vertex does not abort the whole path.
                    BETA = FindAnglefromX(XP(ii - 1), YP(ii - 1), XP(ii), YP(ii))
                Catch e As Exception
                    BETA = 0
                End Try
                'get ALPHA for the POST, i.e. the angle from the POST to the point in front, as the second
                '   step in the the POST offset
                Try
                    ' An ALPHA of 0, whether returned here or set by the fallback below, is
                    ' replaced by 2π before averaging. That moves TETA by π.
                    ALPHA = FindAnglefromX(XP(ii + 1), YP(ii + 1), XP(ii), YP(ii))
                Catch e As Exception
                    ALPHA = 0
                End Try
                'this correction is needed in the case where XP(ii)=XP(ii+1) (this happens at border regions
                '   between two different channel for example
                If ALPHA = 0 Then ALPHA = 2 * Math.PI   'WARNING THIS MAY CREATE AN ERROR
                'calculate average angle for the POST
                TETA = (ALPHA + BETA) / 2 - Math.PI
                'now the clearance off the POST based on the average angle, to give correct offset taking
                '   due acount of the angle
                OffX = Math.Cos(TETA) * OFF
                OffY = Math.Sin(TETA) * OFF
                'now get angle to normalize the angle across the offset
                MM = BETA - Math.PI / 2 - TETA ' = 0
                ' When cos(MM) is exactly zero the scaling is skipped, so the vertex moves only
                ' OFF along the bisector and no division by zero occurs.
                If Math.Cos(MM) <> 0 Then
                    ' Because MM contains -TETA, shifting TETA by π also flips the sign of
                    ' cos(MM), so the scaled offset lands on the same side either way. The ALPHA =
                    ' 0 to 2π substitution therefore changes the result only when this scaling is
                    ' skipped.
                    OffX = OffX * (1 / Math.Cos(MM))
                    ' Dividing by cos(MM) stretches the move along the bisector so the new corner
                    ' lies OFF away from each adjacent segment, not OFF from the vertex. With MM
                    ' at 60 degrees the factor is 2, so an OFF of 1.5 moves the vertex 3.
                    OffY = OffY * (1 / Math.Cos(MM))
                End If
                'convert to point coordinates
                XT(ii) = XP(ii) + OffX	    'pos side offset
                YT(ii) = YP(ii) + OffY	    'pos side offset
            Next ii

            'treat end points
            If OpenPathB Then
                'get angles for first point
                Try
                    ' An open path's ends have only one neighbour, so each moves exactly OFF
                    ' perpendicular to its end segment with no stretch. With BETA = 0 and OFF = 2
                    ' the point moves by (0, 2).
                    BETA = FindAnglefromX(XP(1), YP(1), XP(0), YP(0))
                Catch e As Exception
                    BETA = 0
                End Try
                'get closest centerline point; first point and calculate it offsets
                OffX = OFF * Math.Cos(BETA + Math.PI / 2)
                OffY = OFF * Math.Sin(BETA + Math.PI / 2)
                'convert to point coordinates
                XT(0) = XP(0) + OffX	    'pos side offset
                YT(0) = YP(0) + OffY	    'pos side offset

                'get angles for last point
                Try
                    BETA = FindAnglefromX(XP(No), YP(No), XP(No - 1), YP(No - 1))
                Catch e As Exception
                    BETA = 0
                End Try
                'for last point
                OffX = OFF * Math.Cos(BETA + Math.PI / 2)
                OffY = OFF * Math.Sin(BETA + Math.PI / 2)
                'convert to point coordinates
                XT(No) = XP(No) + OffX	    'pos side offset
                YT(No) = YP(No) + OffY	    'pos side offset
            Else
                ' On a closed path the last and first vertices are corners like the interior ones.
                ' XP(0) serves as the next neighbour of XP(No), and XP(No) as the previous
                ' neighbour of XP(0).
                ii = No
                'get BETA for the POST, i.e. the angle from the POST to the point behind, as the first step
                '   in the the POST offset
                Try
                    BETA = FindAnglefromX(XP(No - 1), YP(No - 1), XP(No), YP(No))
                Catch e As Exception
                    BETA = 0
                End Try
                'get ALPHA for the POST, i.e. the angle from the POST to the point in front, as the second
                '   step in the the POST offset
                Try
                    ALPHA = FindAnglefromX(XP(0), YP(0), XP(No), YP(No))
                Catch e As Exception
                    ALPHA = 0
                End Try
                'this correction is needed in the case where XP(ii)=XP(ii+1) (this happens at border regions
                '   between two different channel for example
                If ALPHA = 0 Then ALPHA = 2 * Math.PI   'WARNING THIS MAY CREATE AN ERROR
                'calculate average angle for the POST
                TETA = (ALPHA + BETA) / 2 - Math.PI
                'now the clearance off the POST based on the average angle, to give correct offset taking
                '   due acount of the angle
                OffX = Math.Cos(TETA) * OFF
                OffY = Math.Sin(TETA) * OFF
                'now get angle to normalize the angle across the offset
                MM = BETA - Math.PI / 2 - TETA ' = 0
                If Math.Cos(MM) <> 0 Then
                    OffX = OffX * (1 / Math.Cos(MM))
                    OffY = OffY * (1 / Math.Cos(MM))
                End If
                'convert to point coordinates
                XT(ii) = XP(ii) + OffX	    'pos side offset
                YT(ii) = YP(ii) + OffY	    'pos side offset

                'first point
                ii = 0
                'get BETA for the POST, i.e. the angle from the POST to the point behind, as the first step
                '   in the the POST offset
                Try
                    BETA = FindAnglefromX(XP(No), YP(No), XP(0), YP(0))
                Catch e As Exception
                    BETA = 0
                End Try
                'get ALPHA for the POST, i.e. the angle from the POST to the point in front, as the second
                '   step in the the POST offset
                Try
                    ALPHA = FindAnglefromX(XP(ii + 1), YP(ii + 1), XP(ii), YP(ii))
                Catch e As Exception
                    ALPHA = 0
                End Try
                'calculate average angle for the POST
                TETA = (ALPHA + BETA) / 2 - Math.PI
                'now the clearance off the POST based on the average angle, to give correct offset taking
                '   due acount of the angle
                OffX = Math.Cos(TETA) * OFF
                OffY = Math.Sin(TETA) * OFF
                'now get angle to normalize the angle across the offset
                MM = BETA - Math.PI / 2 - TETA ' = 0
                If Math.Cos(MM) <> 0 Then
                    OffX = OffX * (1 / Math.Cos(MM))
                    OffY = OffY * (1 / Math.Cos(MM))
                End If
                'convert to point coordinates
                XT(0) = XP(0) + OffX		'pos side offset
                YT(0) = YP(0) + OffY		'pos side offset
            End If
        End If
        GoTo JMP
' Both points get the same perpendicular shift taken from the first segment, so the output is a
' parallel segment of equal length. No becomes 1 because this branch always outputs two points.
SML:
        'this part is for No=1 for less than 2 points
        'first point
        Try
            BETA = FindAnglefromX(XP(1), YP(1), XP(0), YP(0))
        Catch e As Exception
            BETA = 0
        End Try
        OffX = OFF * Math.Cos(BETA + Math.PI / 2)
        OffY = OFF * Math.Sin(BETA + Math.PI / 2)
        'convert to point coordinates
        XT(0) = XP(0) + OffX		'pos side offset
        YT(0) = YP(0) + OffY		'pos side offset
        'second point
        No = 1
        'convert to point coordinates
        XT(No) = XP(No) + OffX		'pos side offset
        YT(No) = YP(No) + OffY		'pos side offset
JMP:
        If No >= 1 Then
            ' XF and YF reach the caller through ByRef and are resized to the output length.
            ' Earlier contents beyond index No are dropped.
            ReDim Preserve XF(0 To No)
            ReDim Preserve YF(0 To No)

            'sets output equal to offset and calculated
            For ii = 0 To No
                XF(ii) = XT(ii)
                YF(ii) = YT(ii)
            Next ii
            If OrigClosedPath = True Then
                ' Re-appending the first offset point keeps the output closed. XF then has the
                ' same upper bound as XP for both open and closed input, which the node-path
                ' wrappers rely on.
                No = No + 1
                ReDim Preserve XF(0 To No)
                ReDim Preserve YF(0 To No)
                XF(No) = XF(0)
                YF(No) = YF(0)

            End If

        End If

    End Sub
    Public Function Offset_Path_DPoint(ByVal PTS As List(Of Dpoint), ByVal OFF As Double, ByVal OpenPathB As Boolean) As List(Of Dpoint)
#Region "Description"
        ''' <summary>
        ''' Offset path list dpoint
        ''' </summary>
        ''' <remarks></remarks>
#End Region
        Dim CL As Double        'clearance beyond point claculated from average angle
        Dim OffX As Double
        Dim OffY As Double
        Dim ALPHA As Double     'angle from POST
        Dim BETA As Double      'angle to POST
        Dim TETA As Double      'average angle
        Dim ii As Integer
        Dim No As Integer
        Dim NPTS As New List(Of Dpoint)
        Dim XT As List(Of Dpoint)
        Dim OrigClosedPath As Boolean
        ' A null list or one with fewer than two points returns an empty list.
        If PTS Is Nothing OrElse PTS.Count < 2 Then Return NPTS
        No = PTS.Count - 1
        ' Working on a separate list means dropping the closing point below leaves the caller's
        ' list unchanged.
        XT = New List(Of Dpoint)
        For Each PP In PTS
            Dim P As New Dpoint
            P.X = PP.X
            P.Y = PP.Y
            XT.Add(P)
        Next
        OrigClosedPath = False 'assume open path
        If PTS(0).X = PTS(No).X And PTS(0).Y = PTS(No).Y Then
            No = No - 1
            XT.RemoveAt(XT.Count - 1)
            OrigClosedPath = True 'then it was a closed path to start with
        End If
        ' Placeholders fill every index first so the interior points, the ends and the wrap-around
        ' corners can be assigned by index in any order.
        For ii = 0 To No
            NPTS.Add(New Dpoint)
        Next
        If No >= 2 Then
            For ii = 1 To No - 1
                'get BETA for the POST, i.e. the angle from the POST to the point behind, as the first step
                '   in the the POST offset
                Try
                    BETA = FindAnglefromX(XT(ii - 1).X, XT(ii - 1).Y, XT(ii).X, XT(ii).Y)
                Catch e As Exception
                    BETA = 0
                End Try
                'get ALPHA for the POST, i.e. the angle from the POST to the point in front, as the second
                '   step in the the POST offset
                Try
                    ALPHA = FindAnglefromX(XT(ii + 1).X, XT(ii + 1).Y, XT(ii).X, XT(ii).Y)
                Catch e As Exception
                    ALPHA = 0
                End Try
                'this correction is needed in the case where XP(ii)=XP(ii+1) (this happens at border regions
                '   between two different channel for example
                If ALPHA = 0 Then ALPHA = 2 * Math.PI   'WARNING THIS MAY CREATE AN ERROR
                'calculate average angle for the POST
                TETA = (ALPHA + BETA) / 2 - Math.PI
                'now the clearance off the POST based on the average angle, to give correct offset taking
                '   due acount of the angle
                OffX = Math.Cos(TETA) * OFF
                OffY = Math.Sin(TETA) * OFF
                'now get angle to normalize the angle across the offset
                CL = BETA - Math.PI / 2 - TETA
                ' Rounding to three decimals also skips the scaling when cos(CL) is below about
                ' 0.0005 in size, which keeps the stretch factor under roughly 2000. The
                ' closed-path corners further down test for exact zero only.
                If Math.Round(Math.Cos(CL), 3) <> 0 Then
                    OffX = OffX * (1 / Math.Cos(CL))
                    OffY = OffY * (1 / Math.Cos(CL))
                End If
                'convert to point coordinates
                Dim P As New Dpoint
                P.X = XT(ii).X + OffX	    'pos side offset
                P.Y = XT(ii).Y + OffY	    'pos side offset
                NPTS(ii) = P
            Next ii

            'treat end points
            If OpenPathB Then
                'get angles for first point
                Try
                    BETA = FindAnglefromX(XT(1).X, XT(1).Y, XT(0).X, XT(0).Y)
                Catch e As Exception
                    BETA = 0
                End Try
                'get closest centerline point; first point and calculate it offsets
                OffX = OFF * Math.Cos(BETA + Math.PI / 2)
                OffY = OFF * Math.Sin(BETA + Math.PI / 2)
                'convert to point coordinates
                Dim P As New Dpoint
                P.X = XT(0).X + OffX	    'pos side offset
                P.Y = XT(0).Y + OffY	    'pos side offset
                NPTS(0) = P

                'get angles for last point
                Try
                    BETA = FindAnglefromX(XT(No).X, XT(No).Y, XT(No - 1).X, XT(No - 1).Y)
                Catch e As Exception
                    BETA = 0
                End Try
                'for last point
                OffX = OFF * Math.Cos(BETA + Math.PI / 2)
                OffY = OFF * Math.Sin(BETA + Math.PI / 2)
                'convert to point coordinates
                Dim P1 As New Dpoint
                P1.X = XT(No).X + OffX	    'pos side offset
                P1.Y = XT(No).Y + OffY	    'pos side offset
                NPTS(No) = P1
            Else
                ii = No
                'get BETA for the POST, i.e. the angle from the POST to the point behind, as the first step
                '   in the the POST offset
                Try
                    BETA = FindAnglefromX(XT(No - 1).X, XT(No - 1).Y, XT(No).X, XT(No).Y)
                Catch e As Exception
                    BETA = 0
                End Try
                'get ALPHA for the POST, i.e. the angle from the POST to the point in front, as the second
                '   step in the the POST offset
                Try
                    ALPHA = FindAnglefromX(XT(0).X, XT(0).Y, XT(No).X, XT(No).Y)
                Catch e As Exception
                    ALPHA = 0
                End Try
                'this correction is needed in the case where XP(ii)=XP(ii+1) (this happens at border regions
                '   between two different channel for example
                If ALPHA = 0 Then ALPHA = 2 * Math.PI   'WARNING THIS MAY CREATE AN ERROR
                'calculate average angle for the POST
                TETA = (ALPHA + BETA) / 2 - Math.PI
                'now the clearance off the POST based on the average angle, to give correct offset taking
                '   due acount of the angle
                OffX = Math.Cos(TETA) * OFF
                OffY = Math.Sin(TETA) * OFF
                'now get angle to normalize the angle across the offset
                CL = BETA - Math.PI / 2 - TETA ' = 0
                If Math.Cos(CL) <> 0 Then
                    OffX = OffX * (1 / Math.Cos(CL))
                    OffY = OffY * (1 / Math.Cos(CL))
                End If
                'convert to point coordinates
                Dim P As New Dpoint
                P.X = XT(ii).X + OffX	    'pos side offset
                P.Y = XT(ii).Y + OffY	    'pos side offset
                NPTS(ii) = P

                'first point
                ii = 0
                'get BETA for the POST, i.e. the angle from the POST to the point behind, as the first step
                '   in the the POST offset
                Try
                    BETA = FindAnglefromX(XT(No).X, XT(No).Y, XT(0).X, XT(0).Y)
                Catch e As Exception
                    BETA = 0
                End Try
                'get ALPHA for the POST, i.e. the angle from the POST to the point in front, as the second
                '   step in the the POST offset
                Try
                    ALPHA = FindAnglefromX(XT(1).X, XT(1).Y, XT(0).X, XT(0).Y)
                Catch e As Exception
                    ALPHA = 0
                End Try
                'calculate average angle for the POST
                TETA = (ALPHA + BETA) / 2 - Math.PI
                'now the clearance off the POST based on the average angle, to give correct offset taking
                '   due acount of the angle
                OffX = Math.Cos(TETA) * OFF
                OffY = Math.Sin(TETA) * OFF
                'now get angle to normalize the angle across the offset
                CL = BETA - Math.PI / 2 - TETA ' = 0
                If Math.Cos(CL) <> 0 Then
                    OffX = OffX * (1 / Math.Cos(CL))
                    OffY = OffY * (1 / Math.Cos(CL))
                End If
                'convert to point coordinates
                Dim P1 As New Dpoint
                P1.X = XT(0).X + OffX		'pos side offset
                P1.Y = XT(0).Y + OffY		'pos side offset
                NPTS(0) = P1
            End If
        ElseIf XT.Count > 1 Then
            Try
                BETA = FindAnglefromX(XT(1).X, XT(1).Y, XT(0).X, XT(0).Y)
            Catch e As Exception
                BETA = 0
            End Try
            OffX = OFF * Math.Cos(BETA + Math.PI / 2)
            OffY = OFF * Math.Sin(BETA + Math.PI / 2)
            'convert to point coordinates
            Dim P As New Dpoint
            P.X = XT(0).X + OffX		'pos side offset
            P.Y = XT(0).Y + OffY		'pos side offset
            NPTS(0) = P
            Dim P1 As New Dpoint
            P1.X = XT(1).X + OffX		'pos side offset
            P1.Y = XT(1).Y + OffY		'pos side offset
            NPTS(1) = P1
        End If
        If OrigClosedPath = True Then
            ' The closing point is a new Dpoint with copied coordinates, so the output has as many
            ' points as the input.
            Dim P1 As New Dpoint
            P1.X = NPTS(0).X
            P1.Y = NPTS(0).Y
            NPTS.Add(P1)
        End If
        Return NPTS
    End Function


    Public Sub Offset_NodePathXYplane(ByRef NN() As NODE, ByRef NVF() As NODE, ByRef OffSetXYplane As Double, OpenPathB As Boolean)

#Region "Description"
        ''' <summary>
        ''' Offsets a given path to create two paths that are each at a fixed distance 
        ''' from the given path. The offset paths can be generated on the left side 
        ''' from the given path and on the right side. Positive offsetting results in 
        ''' enlargement of a polygon, whereas negative offsetting results in shrinkage 
        ''' of a polygon.
        ''' 
        ''' In this version the output path is given in XY plane with z-varriation the same as input path.
        ''' </summary>
        ''' <param name="NN">The path of nodes to be offset</param>
        ''' <param name="NVF">The resulting vertical offset path</param>
        ''' <param name="OffSetXYplane">the offset distance. Positive values create enlargement of a path, 
        ''' whereas negative values create shrinkage of a path.</param>
        ''' <remarks></remarks>
        ''' 
#End Region ' ------------------------Done 7/11/2016---------------------------
        ' Any exception is swallowed, and NVF keeps whatever had been written up to that point.
        Try
            Dim NV As Integer = NN.GetUpperBound(0)
            Dim XP(0 To NV), YP(0 To NV), XF(0 To NV), YF(0 To NV) As Double
            For i As Integer = 0 To NV
                XP(i) = NN(i).X
                YP(i) = NN(i).Y
            Next
            ' Offset_Path returns XF and YF with the same upper bound as XP, so indexing them up
            ' to NV below stays in range.
            Offset_Path(XP, YP, XF, YF, OffSetXYplane, OpenPathB)
            ' Only X and Y are written below. Any other member of an existing NVF element keeps
            ' its previous value.
            ReDim Preserve NVF(0 To NV)
            For i As Integer = 0 To NV
                NVF(i).X = XF(i)
                NVF(i).Y = YF(i)
            Next
        Catch ex As Exception
        End Try
    End Sub
    Public Function Offset_NodePathXYplane(ByRef NN As List(Of Node3D), ByRef OffSetXYplane As Double, OpenPathB As Boolean) As List(Of Node3D)

#Region "Description"
        ''' <summary>
        ''' Offsets a given path to create two paths that are each at a fixed distance 
        ''' from the given path. The offset paths can be generated on the left side 
        ''' from the given path and on the right side. Positive offsetting results in 
        ''' enlargement of a polygon, whereas negative offsetting results in shrinkage 
        ''' of a polygon.
        ''' 
        ''' In this version the output path is given in XY plane with z-varriation the same as input path.
        ''' </summary>
        ''' <param name="NN">The path of nodes to be offset</param>
        ''' <param name="OffSetXYplane">the offset distance. Positive values create enlargement of a path, 
        ''' whereas negative values create shrinkage of a path.</param>
        ''' <remarks></remarks>
        ''' 
#End Region ' ------------------------Done 7/11/2016---------------------------

        Dim NVF As New List(Of Node3D)
        ' Any exception, including a null NN, returns the nodes built so far, which may be an
        ' empty list.
        Try
            Dim NV As Integer = NN.Count - 1
            Dim XP(0 To NV), YP(0 To NV), XF(0 To NV), YF(0 To NV) As Double
            For i As Integer = 0 To NV
                XP(i) = NN(i).X
                YP(i) = NN(i).Y
            Next
            Offset_Path(XP, YP, XF, YF, OffSetXYplane, OpenPathB)
            For i As Integer = 0 To NV
                Dim N As New Node3D
                N.X = XF(i)
                N.Y = YF(i)
                ' Z is taken from the same index of the input, which holds because Offset_Path
                ' keeps the point count unchanged.
                N.Z = NN(i).Z
                NVF.Add(N)
            Next
        Catch ex As Exception
        End Try
        Return NVF
    End Function

    ''' <summary>
    ''' Bounds are passed maximum before minimum for each axis. Any exception returns 0, so 0 means
    ''' either no overlap with the window or a failure.
    ''' </summary>
    Public Function Path_Area_WithinBoundaries(ByRef X() As Double, ByRef Y() As Double, ByVal Xmax As Double, ByVal Xmin As Double, ByVal Ymax As Double, ByVal Ymin As Double) As Double
#Region "Subroutine Description"
        ''' <summary>
        ''' Calculates the area bound by given x & y coordinates with boundaries set by the six input parameters
        ''' The area could be zero, for example if path constitutes of two lines but is completeely out of the 
        ''' boundaries.
        ''' </summary>
        ''' <param name="X">Input x coordinates</param>
        ''' <param name="Y">Input y coordinates</param>
        ''' <remarks></remarks>
        ''' 
#End Region ' ------------------------Done 1/2/2013---------------------------
        Dim XX() As Double, YY() As Double
        Dim NV As Integer
        Dim Area As Double
        Dim I As Integer
        Try
            NV = X.GetUpperBound(0)
            Array_Copy(X, XX, -1)
            Array_Copy(Y, YY, -1)
            'first make sure path is closed
            NV = XX.GetUpperBound(0)
            ' A closing point is appended when missing so the last edge back to the start is part
            ' of the area.
            If XX(0) = XX(NV) And YY(0) = YY(NV) Then
            Else
                ReDim Preserve XX(0 To NV + 1)
                ReDim Preserve YY(0 To NV + 1)
                NV = NV + 1
                XX(NV) = X(0)
                YY(NV) = Y(0)
            End If
            Try
                ' Each boundary insertion is tried on its own. A failure is ignored and the
                ' clamping below still runs.
                Path_Insert_Xintersect(XX, YY, Xmin)
            Catch ex As Exception
            End Try
            Try
                Path_Insert_Xintersect(XX, YY, Xmax)
            Catch ex As Exception
            End Try
            Try
                ' Passing YY first applies the same routine to the horizontal lines at Ymin and
                ' Ymax.
                Path_Insert_Xintersect(YY, XX, Ymin)
            Catch ex As Exception
            End Try
            Try
                Path_Insert_Xintersect(YY, XX, Ymax)
            Catch ex As Exception
            End Try
            NV = XX.GetUpperBound(0)
            ' Clamping moves every vertex into the window, so parts of the path outside collapse
            ' onto the boundary and add no area there. A vertex at (12, 5) with Xmax = 10 becomes
            ' (10, 5). Because Math.Min runs last, if Xmin exceeds Xmax every X ends at Xmax.
            For I = 0 To NV
                XX(I) = Math.Max(XX(I), Xmin)
            Next
            For I = 0 To NV
                XX(I) = Math.Min(XX(I), Xmax)
            Next
            For I = 0 To NV
                YY(I) = Math.Max(YY(I), Ymin)
            Next
            For I = 0 To NV
                YY(I) = Math.Min(YY(I), Ymax)
            Next
            Area = Region_Area(XX, YY, True)
        Catch ex As Exception
            Return 0.0
        End Try


        Return Area

    End Function
    ''' <summary>
    ''' Bounds are passed maximum before minimum for each axis. Any exception returns 0, and the
    ''' centroid outputs may then be left unset.
    ''' </summary>
    Public Function Path_Area_WithinBoundaries(ByRef X() As Double, ByRef Y() As Double, ByVal Xmax As Double, ByVal Xmin As Double, ByVal Ymax As Double, ByVal Ymin As Double, ByRef Xcentroid As Double, ByRef Ycentroid As Double) As Double
#Region "Subroutine Description"
        ''' <summary>
        ''' Calculates the area bound by given x & y coordinates with boundaries set by the six input parameters
        ''' The area could be zero, for example if path constitutes of two lines but is completeely out of the 
        ''' boundaries.
        ''' </summary>
        ''' <param name="X">Input x coordinates</param>
        ''' <param name="Y">Input y coordinates</param>
        ''' <remarks></remarks>
        ''' 
#End Region ' ------------------------Done 1/2/2013---------------------------
        Dim XX() As Double, YY() As Double
        Dim NV As Integer
        Dim Area As Double
        Dim I As Integer
        Try
            NV = X.GetUpperBound(0)
            Array_Copy(X, XX, -1)
            Array_Copy(Y, YY, -1)
            'first make sure path is closed
            NV = XX.GetUpperBound(0)
            If XX(0) = XX(NV) And YY(0) = YY(NV) Then
            Else
                ReDim Preserve XX(0 To NV + 1)
                ReDim Preserve YY(0 To NV + 1)
                NV = NV + 1
                XX(NV) = X(0)
                YY(NV) = Y(0)
            End If
            Try
                Path_Insert_Xintersect(XX, YY, Xmin)
            Catch ex As Exception
            End Try
            Try
                Path_Insert_Xintersect(XX, YY, Xmax)
            Catch ex As Exception
            End Try
            Try
                Path_Insert_Xintersect(YY, XX, Ymin)
            Catch ex As Exception
            End Try
            Try
                Path_Insert_Xintersect(YY, XX, Ymax)
            Catch ex As Exception
            End Try
            NV = XX.GetUpperBound(0)
            For I = 0 To NV
                XX(I) = Math.Max(XX(I), Xmin)
            Next
            For I = 0 To NV
                XX(I) = Math.Min(XX(I), Xmax)
            Next
            For I = 0 To NV
                YY(I) = Math.Max(YY(I), Ymin)
            Next
            For I = 0 To NV
                YY(I) = Math.Min(YY(I), Ymax)
            Next
            ' The signed area from Region_Area is what the centroid call receives. Math.Abs is
            ' applied only to the value returned.
            Area = Region_Area(XX, YY, False)
            ' The centroid is computed only for a nonzero area. Otherwise Xcentroid and Ycentroid
            ' keep the values the caller passed in.
            If Area <> 0 Then Call Region_Area_Centroid(XX, YY, Area, Xcentroid, Ycentroid)
        Catch ex As Exception
            Return 0.0
        End Try


        Return Math.Abs(Area)

    End Function



#End Region

#End Region   'Mod_Math




End Module
