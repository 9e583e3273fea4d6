''' <summary>
''' Finds the water elevation that applies at horizontal position x for wave result index MyN. It
''' reads per-wall wave surface profiles and wave saturation lines held in Staging(...).Wres and
''' reads their value at x, falling back to ELW. The two Return... functions choose the Staging
''' entry and return the MyN-th line, or Nothing when it is absent.
''' FindApplicableWaterElevationForWave combines their results.
''' </summary>
Module MOD_DesignSection


    Partial Public Class DesignSection

        ''' <summary>
        ''' A wave profile value only raises the level, because it is combined with ELW through
        ''' Math.Max. For example, a profile value of 3.2 with ELW 4.0 gives 4.0. A saturation line
        ''' value is returned as it is, even when it is below ELW. The saturation line is consulted
        ''' only when ExamineSaturationLine is set and the wave profile gives no value at x.
        ''' </summary>
        Public Function FindApplicableWaterElevationForWave(ByRef x As Double, ByRef MyN As Integer, ByRef ELW As Double, ExamineSaturationLine As Boolean) As Double
            Dim result As Double
            Dim waveProfile As ModBorings.SurfaceLine = ReturnApplicableWaveProfileResult(MyN, x)
            Dim saturationLine As ModBorings.SurfaceLine = Nothing
            If ExamineSaturationLine Then
                saturationLine = ReturnApplicableWaveSaturationProfileResult(MyN, x)
            End If
            ' Both lines are Nothing, so there is nothing to read at x.
            If waveProfile Is Nothing And saturationLine Is Nothing Then
                result = ELW
            Else
                Dim yValue As Double = 0
                ' In this branch waveProfile cannot be Nothing, because saturationLine stayed
                ' Nothing and the check above has passed.
                If Not ExamineSaturationLine Then
                    ' When Find_VALatX finds no value at x, ELW is used.
                    If Mod_Math.Find_VALatX(waveProfile.PT, x, yValue, 0) Then
                        result = Math.Max(yValue, ELW)
                    Else
                        result = ELW
                    End If
                ElseIf waveProfile IsNot Nothing Then
                    If Mod_Math.Find_VALatX(waveProfile.PT, x, yValue, 0) Then
                        result = Math.Max(yValue, ELW)
                    ElseIf saturationLine IsNot Nothing AndAlso saturationLine.PT IsNot Nothing Then
                        If Mod_Math.Find_VALatX(saturationLine.PT, x, yValue, 0) Then
                            result = yValue
                        Else
                            result = ELW
                        End If
                    Else
                        result = ELW
                    End If
                ElseIf saturationLine IsNot Nothing AndAlso saturationLine.PT IsNot Nothing Then
                    If Mod_Math.Find_VALatX(saturationLine.PT, x, yValue, 0) Then
                        result = yValue
                    Else
                        result = ELW
                    End If
                Else
                    result = ELW
                End If
            End If
            Return result
        End Function

        Public Function ReturnApplicableWaveProfileResult(ByRef MyN As Integer, ByRef x As Double) As ModBorings.SurfaceLine
            Dim result As ModBorings.SurfaceLine
            Dim wallIndex As Integer = 0
            ' When walls exist, the first wall listed at x selects the Staging entry, and no wall
            ' at x gives Nothing. When there are no walls, entry 0 is used.
            If GetNumberOfWalls() > 0 Then
                Dim walls As List(Of Integer) = ListOfWallsAtX(x, 0)
                If walls Is Nothing Then
                    Return Nothing
                End If
                If walls.Count = 0 Then
                    Return Nothing
                End If
                wallIndex = walls(0)
            End If
            If Staging(wallIndex).Wres.WaveSurfaceProfile Is Nothing Then
                result = Nothing
            ElseIf Staging(wallIndex).Wres.WaveSurfaceProfile.GetUpperBound(0) < MyN Then
                result = Nothing
            Else
                result = Staging(wallIndex).Wres.WaveSurfaceProfile(MyN)
            End If
            Return result
        End Function

        Public Function ReturnApplicableWaveSaturationProfileResult(ByRef MyN As Integer, ByRef x As Double) As ModBorings.SurfaceLine
            Dim result As ModBorings.SurfaceLine
            Dim wallIndex As Integer = 0
            ' The wall selection here matches ReturnApplicableWaveProfileResult, so both lines
            ' come from the same Staging entry.
            If GetNumberOfWalls() > 0 Then
                Dim walls As List(Of Integer) = ListOfWallsAtX(x, 0)
                If walls Is Nothing Then
                    Return Nothing
                End If
                If walls.Count = 0 Then
                    Return Nothing
                End If
                wallIndex = walls(0)
            End If
            If Staging(wallIndex).Wres.WaveSaturationLine Is Nothing Then
                result = Nothing
            ElseIf Staging(wallIndex).Wres.WaveSaturationLine.GetUpperBound(0) < MyN Then
                result = Nothing
            Else
                result = Staging(wallIndex).Wres.WaveSaturationLine(MyN)
            End If
            Return result
        End Function

    End Class
End Module
