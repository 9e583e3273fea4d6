' Hit tests of the design section view that list every item under the cursor, and the stage
' ground line segment under the cursor (used by the split command).
Partial Public Class FormMainNew

    ''' <summary>
    ''' Lists every item under the cursor (Xcur, Zcur / MouseCur) in the current stage of the
    ''' section the click tests read (the parent, or ModMain.nDesignSection when it is calculated).
    ''' The lists are, in order: left ground points (SurfaceL), right ground points (SurfaceR),
    ''' line loads, surcharges, pile supports, footings, pile load groups, and design-section
    ''' circles (the side view draws none, so that list stays empty). A list with no hit is
    ''' Nothing, as the callers and FRM_MultipleSelect expect. Returns True when anything was hit.
    ''' </summary>
    Private Function DetectMultipleItems(ByRef PL() As Integer, ByRef PR() As Integer, ByRef LL() As Integer, ByRef SU() As Integer,
                                         ByRef SP() As Integer, ByRef FT() As Integer, ByRef LG() As Integer, ByRef DSC() As Integer) As Boolean
        PL = Nothing : PR = Nothing : LL = Nothing : SU = Nothing : SP = Nothing : FT = Nothing : LG = Nothing : DSC = Nothing
        Dim nDS As Integer = GetMyDSparent(project3D.DesignSections, nSectionCur)
        If project3D.DesignSections(ModMain.nDesignSection).IsCalculated Then nDS = ModMain.nDesignSection
        Dim DS As MOD_DesignSection.DesignSection = project3D.DesignSections(nDS)
        Dim n As Integer = project3D.DesignSections(nSectionCur).StageCur
        Dim i As Integer
        Dim ST As MOD_StageClass.Stage = DS.Stages(n)
        Try
            For i = 0 To ST.SurfaceL.GetUpperBound(0)
                If DetectPoint(Xcur, Zcur, ST.SurfaceL(i).X, ST.SurfaceL(i).Y, DS.GlobalXY) Then AddHit(PL, i)
            Next
            For i = 0 To ST.SurfaceR.GetUpperBound(0)
                If DetectPoint(Xcur, Zcur, ST.SurfaceR(i).X, ST.SurfaceR(i).Y, DS.GlobalXY) Then AddHit(PR, i)
            Next
        Catch ex As Exception
        End Try
        For i = 0 To DS.LineLoads.Count - 1
            Try
                If DetectLineLoad(DS.LineLoads(i), n, Xcur, Zcur, DS) Then AddHit(LL, i)
            Catch ex As Exception
            End Try
        Next
        For i = 0 To DS.Surcharges.Count - 1
            Try
                ' Each surcharge kind has its own test, as in DetectSurcharges.
                Dim S As Surcharge = DS.Surcharges(i)
                If (S.IsSurface AndAlso DetectSurfaceSurcharge(S, n, Xcur, Zcur, DS)) OrElse (S.IsOnWall AndAlso DetectWallSurcharge(S, n, Xcur, Zcur, DS)) OrElse
                   (Not S.IsSurface AndAlso Not S.IsOnWall AndAlso DetectSurcharge(S, n, Xcur, Zcur, DS)) Then AddHit(SU, i)
            Catch ex As Exception
            End Try
        Next
        ' Supports, footings and load groups are drawn shapes: they are hit through the pixel
        ' paths that UpdateDetectionPaths builds for the current view.
        For i = 0 To DS.PileSupports.Count - 1
            Try
                If DS.PileSupports(i).MyPile.DetectPath.IsDetected(MouseCur.X, MouseCur.Y) Then AddHit(SP, i)
            Catch ex As Exception
            End Try
            Try
                If DS.PileSupports(i).MyLoads.DetectPath.IsDetected(MouseCur.X, MouseCur.Y) Then AddHit(LG, i)
            Catch ex As Exception
            End Try
        Next
        For i = 0 To DS.Footings.Count - 1
            Try
                If DS.Footings(i).DetectPath.IsDetected(MouseCur.X, MouseCur.Y) Then AddHit(FT, i)
            Catch ex As Exception
            End Try
        Next
        Return PL IsNot Nothing OrElse PR IsNot Nothing OrElse LL IsNot Nothing OrElse SU IsNot Nothing OrElse
               SP IsNot Nothing OrElse FT IsNot Nothing OrElse LG IsNot Nothing OrElse DSC IsNot Nothing
    End Function

    Private Shared Sub AddHit(ByRef A() As Integer, ByVal i As Integer)
        If A Is Nothing Then ReDim A(0) Else ReDim Preserve A(A.Length)
        A(A.Length - 1) = i
    End Sub

    ''' <summary>
    ''' Returns the index of the first ground line segment of ST (segment i runs from point i to
    ''' i + 1) that passes within the 6-pixel pick distance of the cursor, or -1. SurfaceL is
    ''' searched first; LineSplit is True for a SurfaceL segment and False for a SurfaceR one. The
    ''' gap between the two lines (the wall) is no segment.
    ''' </summary>
    Private Function Detect_StageLine(ByVal ST As MOD_StageClass.Stage, ByRef LineSplit As Boolean) As Integer
        Dim G = project3D.DesignSections(ModMain.nDesignSection).GlobalXY
        Dim D As Double = 6.0 / Math.Max(Math.Min(G.ScaleY, G.ScaleX), 1.0)
        For k As Integer = 0 To 1
            Dim P = If(k = 0, ST.SurfaceL, ST.SurfaceR)
            If P Is Nothing Then Continue For
            For i As Integer = 0 To P.GetUpperBound(0) - 1
                If SegmentDistance(Xcur, Zcur, P(i).X, P(i).Y, P(i + 1).X, P(i + 1).Y) <= D Then
                    LineSplit = (k = 0)
                    Return i
                End If
            Next
        Next
        Return -1
    End Function

    ''' <summary>Distance from (X, Y) to the segment (X1, Y1)-(X2, Y2).</summary>
    Private Shared Function SegmentDistance(X As Double, Y As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double) As Double
        Dim dx As Double = X2 - X1, dy As Double = Y2 - Y1
        Dim L2 As Double = dx * dx + dy * dy
        Dim t As Double = If(L2 > 0, Math.Max(0, Math.Min(1, ((X - X1) * dx + (Y - Y1) * dy) / L2)), 0)
        Return Math.Sqrt((X - X1 - t * dx) ^ 2 + (Y - Y1 - t * dy) ^ 2)
    End Function

End Class
