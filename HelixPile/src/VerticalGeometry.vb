''' <summary>
''' Η κατακόριφη Γeομετρία της δράσης μπορεί να είναι οριζόντια, σταθερής κλίσης ή τυχαία (πολυωνυμική ή παλινδρομική αθροιστική καμπύλη).
''' </summary>
Public Class VerticalGeometry

    ''' <summary>
    ''' Holds the L-z control points that give the profile whenever useSingleValue is False;
    ''' otherwise it is ignored.
    ''' </summary>
    Public ZSpline As New SplinesLORNETIA
    ''' <summary>
    ''' Chooses the profile rule: True gives the straight line z = L * inclination, and False
    ''' evaluates ZSpline.
    ''' </summary>
    Public useSingleValue As Boolean = True
    Public inclination As Double
    Dim sectionGraphics As New graphics2dLORNETIA

    Sub New()

    End Sub
    Sub New(inclination)

        Me.inclination = inclination
        useSingleValue = True
    End Sub

    ''' <summary>
    ''' Builds the spline from matching arrays of distances L and heights z, and switches the
    ''' profile to spline mode.
    ''' </summary>
    Sub New(ByVal L(), ByVal z())


        ZSpline = New SplinesLORNETIA(L, z)
        useSingleValue = False

    End Sub

    ''' <summary>
    ''' Copies only the fields of the active mode, so in straight-line mode the copy keeps a fresh
    ''' empty ZSpline.
    ''' </summary>
    Function copyme()
        Dim geom As New VerticalGeometry
        If useSingleValue = True Then
            geom.useSingleValue = useSingleValue
            geom.inclination = inclination
        Else
            geom.useSingleValue = useSingleValue
            geom.ZSpline = ZSpline.copyme
        End If
        Return geom
    End Function

    ''' <summary>
    ''' Writes one line to file number 1, which the caller must already have open; load reads this
    ''' same format back.
    ''' </summary>
    Sub save()


        If useSingleValue Then
            PrintLine(1, "VerticalGeometry " + CStr(inclination))
        Else

            Dim s As String = ""
            For i = 0 To ZSpline.x.Count - 1
                ' For points (0,0) and (10,2), this builds " 0 0 10 2" after the keyword.
                s = s & " " & ZSpline.x(i) & " " & ZSpline.y(i)
            Next
            PrintLine(1, "VerticalGeometry " & s)

        End If


    End Sub

    Sub load(ByVal sr)

        Dim s As String() = sr.ReadLine.Split({" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)

        ' Exactly two tokens (the keyword and one number) mean straight-line mode.
        If s.GetUpperBound(0) = 1 Then
            useSingleValue = True
            inclination = CDbl(s(1))


        Else
            useSingleValue = False
            ' For five tokens the upper bound is 4, so 4/2 - 1 = 1 and each array holds two
            ' points.
            Dim L(s.GetUpperBound(0) / 2 - 1) As Double
            Dim z(s.GetUpperBound(0) / 2 - 1) As Double
            For i = 0 To s.GetUpperBound(0) / 2 - 1
                L(i) = CDbl(s(i * 2 + 1))
                z(i) = CDbl(s(i * 2 + 2))
            Next

            ZSpline = New SplinesLORNETIA(L, z)

        End If

    End Sub


    ''' <summary>
    ''' Reads point.L and writes point.z in place, using the same rule as getZ.
    ''' </summary>
    Sub getPoint(ByRef point)

        Dim L = point.L
        If useSingleValue Then
            point.z = L * inclination
        Else
            point.z = ZSpline.SplineValue(L)
        End If

    End Sub

    Function getZ(ByRef Li As Double)
        Dim z
        If useSingleValue Then
            z = Li * inclination
        Else
            z = ZSpline.SplineValue(Li)
        End If
        Return z
    End Function

    Sub Draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByRef Lf As Double)

        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()

        Dim L0 As Double = 0
        Dim xmin = Lf - L0
        ' zmin is the total rise from 0 to Lf, and Math.Abs keeps the scale positive for a
        ' descending profile.
        Dim zmin As Double = getZ(Lf) - getZ(L0)

        Dim pen As New System.Drawing.Pen(System.Drawing.Brushes.Black, 0.1)
        Dim pens As New System.Drawing.Pen(System.Drawing.Brushes.DimGray, 1)

        ' The 0.9 factor leaves a 10% margin around the drawing.
        Dim lscale As Single = 0.9 * Math.Min(sectionGraphics.width / xmin, sectionGraphics.height / Math.Abs(zmin))
        Dim n = 20
        For i = 0 To n - 1

            ' Subtracting half the span on each axis centres the profile on the drawing origin.
            Dim x1 = i * Lf / n - xmin / 2
            Dim x2 = (i + 1) * Lf / n - xmin / 2
            Dim z1 As Double = getZ(i * Lf / n) - zmin / 2
            Dim z2 As Double = getZ((i + 1) * Lf / n) - zmin / 2
            sectionGraphics.drawline(pen, x1, x2, z1, z2,
                                       lscale, lscale)
        Next

        ' End markers have a radius of 3% of Lf.
        sectionGraphics.drawFillCircle(pen, System.Drawing.Brushes.DarkSlateGray, 0.03 * Lf, lscale, L0 - xmin / 2, getZ(0) - zmin / 2, False)
        sectionGraphics.drawFillCircle(pen, System.Drawing.Brushes.DarkSlateGray, 0.03 * Lf, lscale, Lf - xmin / 2, getZ(Lf) - zmin / 2, False)

        sectionGraphics.drawCartesian(pen, System.Drawing.Brushes.DarkSlateGray, "L", "Z", -sectionGraphics.Midwidth * 0.9, -sectionGraphics.Midheight * 0.8, 20)

        sectionGraphics.RenderInPicture(graphics)
        pen.Dispose()
        pens.Dispose()

    End Sub

End Class
