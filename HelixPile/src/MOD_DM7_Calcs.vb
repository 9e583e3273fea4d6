''' <summary>
''' Scales a given passive pressure coefficient Kp to account for an inclined wall by the ratio of
''' two curve readings at the same friction angle. Adjust_Kp_InclinedWall turns both angles into
''' degrees and the wall angle from the horizon into an angle from the vertical, then hands off to
''' Adjust_Kp_InclinedWall_Base. That method divides the curve value at the actual inclination by
''' the curve value for zero inclination and multiplies KpInit by the result. The value at any
''' inclination comes from a spline through eight quartic curves in friction angle, one for each
''' inclination from -30 to 40 degrees in 10 degree steps. No state is kept between calls, and each
''' call builds a new spline.
''' </summary>
Module MOD_DM7_Calcs
    Public Class DM72_Calculations

#Region "DM7.2 INCLINED WALL"
        ''' <summary>
        ''' Calculates the Kp coefficient on the (inclined) retaining structure
        ''' applying to the basic Kp value a correction factor
        ''' taking into account the inclination of the wall
        ''' accondingly with DM.7.2 (original source Caquot & Kerisel pag.23)
        ''' </summary>
        ''' <param name="KpInit">Starting Kp value</param>
        ''' <param name="FR">Friction angle (in rad or degs)</param>
        ''' <param name="BETAfromHOR">Angle between the wll and the horizon (in rad or degs)</param>
        ''' <param name="IsRad">If the angles are in radians</param>
        ''' <returns>The final Kp value</returns>
        Function Adjust_Kp_InclinedWall(ByRef KpInit As Double, ByRef FR As Double, ByRef BETAfromHOR As Double, ByRef IsRad As Boolean) As Double
            Dim beta As Double = BETAfromHOR
            Dim fr2 As Double = FR
            ' toDEG is 180/π, which converts radians to degrees. The curves below take
            ' degrees only.
            If IsRad Then fr2 *= toDEG : beta *= toDEG
            ' The angle is measured from the vertical, so a wall at 80 degrees from the horizon
            ' gives dd = 10.
            Dim dd As Double = 90 - beta

            Return Adjust_Kp_InclinedWall_Base(KpInit, fr2, dd)

        End Function

        Function Adjust_Kp_InclinedWall_Base(ByRef KpInit As Double, ByRef FRdeg As Double, ByRef BETAfromVert As Double) As Double
            Dim kp_zero_corr As Double = DM7KpInclinedFig5_Zero(FRdeg)
            Dim kp_correct As Double = Caquot_Kp_InclinedWall_HorizontalSurface(FRdeg, BETAfromVert)
            ' Dividing by the zero-inclination curve leaves only the relative change caused by the
            ' inclination, so KpInit keeps its own scale. A ratio above 1 raises Kp and a ratio
            ' below 1 lowers it.
            Return KpInit * kp_correct / kp_zero_corr
        End Function

        Function Caquot_Kp_InclinedWall_HorizontalSurface(ByRef FRdeg As Double, ByRef BETAfromVert As Double) As Double
            ' The angle is clamped to the tabulated range, so 55 is read as 40 and -45 as -30, and
            ' no extrapolation happens beyond the end curves.
            Dim TT As Double = Math.Min(Math.Max(BETAfromVert, -30), 40)
            Dim xval(7) As Double
            Dim yval(7) As Double

            ' This literal replaces the array allocated above. Entry i must match case i in
            ' DM7KpInclined_BASE: index 0 is -30, and each index adds 10 degrees.
            xval = {-30, -20, -10, 0, 10, 20, 30, 40}

            For i = 0 To 7
                yval(i) = DM7KpInclined_BASE(i, FRdeg)
            Next

            Dim sp As New Splines(xval, yval)
            Return sp.SplineValue(TT)
        End Function

        ''' <summary>
        ''' Only indexes 0 to 7 have a case. Any other index falls through with no Return, so the
        ''' function gives the Double default of 0.
        ''' </summary>
        Private Function DM7KpInclined_BASE(ByRef i As Integer, ByRef FRdeg As Double) As Double
            Select Case i
                Case 0 : Return DM7KpInclinedFig5_Minus30(FRdeg)
                Case 1 : Return DM7KpInclinedFig5_Minus20(FRdeg)
                Case 2 : Return DM7KpInclinedFig5_Minus10(FRdeg)
                Case 3 : Return DM7KpInclinedFig5_Zero(FRdeg)
                Case 4 : Return DM7KpInclinedFig5_Plus10(FRdeg)
                Case 5 : Return DM7KpInclinedFig5_Plus20(FRdeg)
                Case 6 : Return DM7KpInclinedFig5_Plus30(FRdeg)
                Case 7 : Return DM7KpInclinedFig5_Plus40(FRdeg)
            End Select
        End Function

        ''' <summary>
        ''' Every curve has the same form: a quartic in the friction angle in degrees, divided by
        ''' 10000. At fi = 0 this curve gives 10387 / 10000 = 1.0387.
        ''' </summary>
        Function DM7KpInclinedFig5_Minus30(ByRef Fr As Double) As Double
            Dim fi As Double = Fr
            Return (0.2651 * fi ^ 4 - 8.5436 * fi ^ 3 + 156.13 * fi ^ 2 - 181.59 * fi + 10387) / 10000.0
        End Function

        Function DM7KpInclinedFig5_Minus20(ByRef Fr As Double) As Double
            Dim fi As Double = Fr
            Return (0.258 * fi ^ 4 - 10.148 * fi ^ 3 + 186.37 * fi ^ 2 - 332.6 * fi + 10511) / 10000.0
        End Function

        Function DM7KpInclinedFig5_Minus10(ByRef Fr As Double) As Double
            Dim fi As Double = Fr
            Return (0.2047 * fi ^ 4 - 8.3853 * fi ^ 3 + 153.95 * fi ^ 2 - 175.56 * fi + 10432) / 10000.0
        End Function

        ''' <summary>
        ''' This curve is both a spline knot and the divisor in Adjust_Kp_InclinedWall_Base. At fi =
        ''' 0 it gives 1.0791.
        ''' </summary>
        Function DM7KpInclinedFig5_Zero(ByRef Fr As Double) As Double
            Dim fi As Double = Fr
            Return (0.1799 * fi ^ 4 - 8.6506 * fi ^ 3 + 172.17 * fi ^ 2 - 438.31 * fi + 10791) / 10000.0
        End Function

        Function DM7KpInclinedFig5_Plus10(ByRef Fr As Double) As Double
            Dim fi As Double = Fr
            Return (0.1448 * fi ^ 4 - 7.973 * fi ^ 3 + 172.25 * fi ^ 2 - 642.02 * fi + 11119) / 10000.0
        End Function

        Function DM7KpInclinedFig5_Plus20(ByRef Fr As Double) As Double
            Dim fi As Double = Fr
            Return (0.1016 * fi ^ 4 - 6.236 * fi ^ 3 + 149.82 * fi ^ 2 - 760.68 * fi + 11180) / 10000.0
        End Function

        Function DM7KpInclinedFig5_Plus30(ByRef Fr As Double) As Double
            Dim fi As Double = Fr
            Return (0.043 * fi ^ 4 - 2.4879 * fi ^ 3 + 65.779 * fi ^ 2 - 325.61 * fi + 10484) / 10000.0
        End Function

        Function DM7KpInclinedFig5_Plus40(ByRef Fr As Double) As Double
            Dim fi As Double = Fr
            Return (0.0298 * fi ^ 4 - 2.0816 * fi ^ 3 + 63.516 * fi ^ 2 - 513.79 * fi + 10135) / 10000.0
        End Function
#End Region

    End Class

End Module
