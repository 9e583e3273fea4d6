Partial Module MODwater

    ''' <summary>
    ''' Puts the outline of the RT wall into the flow-net grid: a column at every outline X and a row
    ''' at every outline Y that falls strictly inside the grid, so that the wall vertices become grid
    ''' nodes (Detect_RT_Wall_POS and the refinement steps match them by exact coordinates). nyW (the
    ''' row of the wall toe) follows rows inserted at or above it; nxW1/nxW2 are reassigned by the
    ''' caller. Ny_A is resized by the caller afterwards.
    ''' </summary>
    Public Sub Insert_RT_Wall_InFlowNet(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef Pw(,) As GroundWaterPoint,
                                        ByRef GWT As GroundWaterStageData, ByRef GRF As GraphSetting, ByRef Ny_A() As Integer, ByRef nxW1 As Integer,
                                        ByRef nxW2 As Integer, ByRef nyW As Integer)
        If R Is Nothing OrElse R.x Is Nothing OrElse R.y Is Nothing Then Exit Sub
        For k = 0 To Math.Min(R.x.GetUpperBound(0), R.y.GetUpperBound(0))
            ' columns (rows of the grid are horizontal at this point, X is the same down a column)
            Dim xk As Double = R.x(k)
            For i = 1 To Pw.GetUpperBound(0)
                If Pw(i - 1, 0).X = xk OrElse Pw(i, 0).X = xk Then Exit For
                If Pw(i - 1, 0).X < xk And xk < Pw(i, 0).X Then
                    Insert_Column_InGWParray(Pw, i, xk)
                    If i <= nxW1 Then nxW1 += 1
                    If i <= nxW2 Then nxW2 += 1
                    Exit For
                End If
            Next
            ' rows (row 0 is the top, Y decreases with the row index)
            Dim yk As Double = R.y(k)
            For j = 1 To Pw.GetUpperBound(1)
                If Pw(0, j - 1).Y = yk OrElse Pw(0, j).Y = yk Then Exit For
                If Pw(0, j - 1).Y > yk And yk > Pw(0, j).Y Then
                    Insert_Row_InGWParray(Pw, j, 0, yk)
                    If j <= nyW Then nyW += 1
                    Exit For
                End If
            Next
        Next
    End Sub

End Module
