' Maps a scalar onto a blue, cyan, green, yellow, red scale for result plots, and gives a value's
' relative position along a colour bar.
Imports System.Math
Module Coloring

    Sub getColorFromValue(Smax, Smin, S)

    End Sub

#Region "seismic and conclusions"
    Friend Function getColor(value, min, max, Optional reverse = False)

        Dim ncolors As Integer = 4 * 255
        Dim c As New Color

        'Min and Max should be positive

        Dim colorrange As Double = max - min
        If colorrange = 0.0 Then colorrange = 1.0

        ' The range is split into 1020 steps, four bands of 255. For example, value 0.5 with min 0
        ' and max 1 gives index 510, the end of the second band, which returns pure green
        ' (0,255,0).
        Dim color_index = (value - min) * ncolors / colorrange

        ' Reverse mirrors the index, so min maps to red and max to blue.
        If reverse Then
            color_index = Round(ncolors - color_index, 3)
        End If

        If color_index < 0 Then
            color_index = -color_index
        End If

        If color_index <= 255 Then
            c = Color.FromArgb(0, Int(color_index), 255)
        ElseIf color_index <= 2 * 255 Then
            c = Color.FromArgb(0, 255, 255 - Int(color_index - 255))
        ElseIf color_index <= 3 * 255 Then
            c = Color.FromArgb(Int(color_index - 2 * 255), 255, 0)
        Else
            c = Color.FromArgb(255, 255 - Int(color_index - 3 * 255), 0)
        End If

        Return c

    End Function

    ''' <summary>
    ''' Returns the fraction (value-min)/(max-min), or one minus it when reversed. A zero range is
    ''' treated as 1.
    ''' </summary>
    Friend Function getColorBarPosition(value, min, max, Optional reverse = False)

        Dim colorrange As Double = max - min
        If colorrange = 0.0 Then colorrange = 1.0

        Dim color_index

        If reverse Then
            color_index = 1 - (value - min) / colorrange
        Else
            color_index = (value - min) / colorrange
        End If

        Return color_index

    End Function

#End Region


End Module
