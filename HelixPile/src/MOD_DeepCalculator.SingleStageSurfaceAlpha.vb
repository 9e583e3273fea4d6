' Computes the slope angle of one side of a stage surface and reports whether that side can be
' treated as a single straight line. Each overload picks the left or right point list, falling
' back to the left when the right is Nothing. It copies the points into plain X and Y arrays and
' takes the angle between the first and last points. It then asks PointsBelongToLine whether all
' points fit that chord. The second overload first cuts the side at Xbase using
' Find_Path_surfaceY_at_x. Any exception, or a failed fit, yields False with AlphaRad set to 0.
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' The angle spans the whole left or right point list, first to last; AlphaRad is returned
    ''' through ByRef together with the Boolean fit result.
    ''' </summary>
    Public Function SingleStageSurfaceAlpha(ByRef AlphaRad As Double, ByRef ST As MOD_StageClass.Stage, LookLeft As Boolean) As Boolean
        Dim yV() As Double
        Dim XV() As Double
        Dim EndIndex As Double, Found As Boolean
        Dim IndexX As Double

        Dim i As Integer
        i = 3

        ' With no right side the left side is always used, whatever the caller asked; if SurfaceL
        ' is also Nothing, the Catch below leaves Found False.
        If ST.SurfaceR Is Nothing Then
            LookLeft = True
        End If

        Try
            If LookLeft Then
                EndIndex = ST.SurfaceL.GetUpperBound(0)
                ' The X difference is taken as an absolute value, so the sign comes only from Y:
                ' the left angle is positive when the first point is higher than the last.
                AlphaRad = Math.Atan((ST.SurfaceL(0).Y - ST.SurfaceL(EndIndex).Y) / Math.Abs(ST.SurfaceL(EndIndex).X - ST.SurfaceL(0).X))

                ReDim XV(EndIndex)
                ReDim yV(EndIndex)
                For IndexX = 0 To EndIndex
                    XV(IndexX) = ST.SurfaceL(IndexX).X
                    yV(IndexX) = ST.SurfaceL(IndexX).Y
                Next
                Found = PointsBelongToLine(ST.SurfaceL(0).X, ST.SurfaceL(0).Y, ST.SurfaceL(EndIndex).X, ST.SurfaceL(EndIndex).Y, XV, yV, i)
            Else
                EndIndex = ST.SurfaceR.GetUpperBound(0)
                ' Mirrored relative to the left side: positive when the last point is higher than
                ' the first.
                AlphaRad = Math.Atan((ST.SurfaceR(EndIndex).Y - ST.SurfaceR(0).Y) / Math.Abs(ST.SurfaceR(EndIndex).X - ST.SurfaceR(0).X))

                ReDim XV(EndIndex)
                ReDim yV(EndIndex)
                For IndexX = 0 To EndIndex
                    XV(IndexX) = ST.SurfaceR(IndexX).X
                    yV(IndexX) = ST.SurfaceR(IndexX).Y
                Next
                Found = PointsBelongToLine(ST.SurfaceR(0).X, ST.SurfaceR(0).Y, ST.SurfaceR(EndIndex).X, ST.SurfaceR(EndIndex).Y, XV, yV, i)
            End If

        Catch ex As Exception
        End Try
        ' Found is still False after an exception, so a failure always returns False with a zero
        ' angle rather than a partial value.
        If Found <> True Then
            AlphaRad = 0
        End If
        SingleStageSurfaceAlpha = Found
    End Function

    ''' <summary>
    ''' Same test, but only on the part of the side between the surface point at Xbase and the far
    ''' end, so the angle is measured from that vertical line.
    ''' </summary>
    Public Function SingleStageSurfaceAlpha(ByRef AlphaRad As Double, ByRef ST As MOD_StageClass.Stage, LookLeft As Boolean, ByRef Xbase As Double) As Boolean
        Dim XV() As Double, yV() As Double
        Dim IndexX As Integer
        Dim EndIndex As Integer, LastPathIndex As Integer
        Dim Ypath As Double
        Dim X1() As Double, Y1() As Double
        Dim indexC As Integer
        Dim Found As Boolean
        Dim i As Integer
        i = 3

        If ST.SurfaceR Is Nothing Then
            LookLeft = True
        End If

        Try
            If LookLeft Then
                EndIndex = ST.SurfaceL.GetUpperBound(0)

                ReDim XV(EndIndex)
                ReDim yV(EndIndex)
                For IndexX = 0 To EndIndex
                    XV(IndexX) = ST.SurfaceL(IndexX).X
                    yV(IndexX) = ST.SurfaceL(IndexX).Y
                Next

                '1) находим на поверхности уступа координаты вертикального участка, выходящего из точки X0;
                Find_Path_surfaceY_at_x(XV, yV, Xbase, Ypath, LastPathIndex)

                'эти координаты заносятся в конец массива XV
                ReDim Preserve XV(LastPathIndex + 1)
                ReDim Preserve yV(LastPathIndex + 1)
                ' Points beyond LastPathIndex are dropped and (Xbase, Ypath) becomes the new last
                ' point.
                XV(LastPathIndex + 1) = Xbase
                yV(LastPathIndex + 1) = Ypath

                'Alpha= ArcTan[ (Y(1)-Y_path) / (X1-X_path) ]
                EndIndex = XV.GetUpperBound(0)
                ' The chord now runs from the original first point to the point at Xbase.
                AlphaRad = Math.Atan((yV(0) - yV(EndIndex)) / Math.Abs(XV(EndIndex) - XV(0)))
                Found = PointsBelongToLine(XV(0), yV(0), XV(EndIndex), yV(EndIndex), XV, yV, i)
            Else
                EndIndex = ST.SurfaceR.GetUpperBound(0)


                ReDim XV(EndIndex)
                ReDim yV(EndIndex)
                For IndexX = 0 To EndIndex
                    XV(IndexX) = ST.SurfaceR(IndexX).X
                    yV(IndexX) = ST.SurfaceR(IndexX).Y
                Next

                '1) находим на поверхности уступа координаты вертикального участка, выходящего из точки X0;
                Find_Path_surfaceY_at_x(XV, yV, Xbase, Ypath, LastPathIndex)

                'вставляем на 0. место массива
                ReDim X1(EndIndex - LastPathIndex)
                ReDim Y1(EndIndex - LastPathIndex)

                EndIndex = XV.GetUpperBound(0)
                'переписываем значения ниже точки пересечения (удаляем всю верхнюю часть массива X1)
                For IndexX = EndIndex To LastPathIndex + 1 Step -1
                    ' Shifts indices down by LastPathIndex, so in that example XV(3..5) land in
                    ' X1(1..3).
                    indexC = IndexX - LastPathIndex
                    X1(indexC) = XV(IndexX)
                    Y1(indexC) = yV(IndexX)
                Next
                EndIndex = X1.GetUpperBound(0)

                'меняем первую координату (заменяем выходом на линию уровня)
                X1(0) = Xbase
                ' Slot 0 was left empty by the loop and now holds the point at Xbase.
                Y1(0) = Ypath

                'Alpha = ArcTan[(Y(n) - Y1(0)) / (Xn - X1(0))]
                AlphaRad = Math.Atan((Y1(EndIndex) - Y1(0)) / Math.Abs(X1(EndIndex) - X1(0)))

                Found = PointsBelongToLine(X1(0), Y1(0), X1(EndIndex), Y1(EndIndex), X1, Y1, i)
            End If

        Catch ex As Exception

        End Try

        ' As in the first overload, any exception or a failed line check zeroes the angle.
        If Found <> True Then
            AlphaRad = 0
        End If
        SingleStageSurfaceAlpha = Found
    End Function

End Module
