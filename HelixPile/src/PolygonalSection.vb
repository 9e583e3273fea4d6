''' <summary>
''' Deck or member cross-section made of polygons: InOut = 1 adds material, -1 removes it (cells),
''' each weighted by its EtoEratio. Gives area, centroid, second moments and torsion constant.
''' </summary>
Public Class PolygonalSection
    Friend polygons As New List(Of polygon)
    Public Material As New Elastic

    Friend Sub addPolygon(ByVal pol As polygon)
        polygons.Add(pol)
    End Sub

    ''' <summary>Sums w·∫f dA over the polygons (shoelace terms of each edge, w = InOut·EtoEratio).</summary>
    Private Function Integrate(ByVal f As Func(Of Double, Double, Double, Double, Double)) As Double
        Dim S As Double
        For Each pol As polygon In polygons
            Dim P = pol.points2d, part As Double
            part = 0
            For i As Integer = 0 To P.Count - 1
                Dim a = P(i), b = P((i + 1) Mod P.Count)
                part += f(a.x, a.y, b.x, b.y) * (a.x * b.y - b.x * a.y)
            Next
            S += Math.Abs(part) * Math.Sign(pol.InOut) * pol.EtoEratio
        Next
        Return S
    End Function

    Public Function calcA() As Double
        Return Integrate(Function(x1, y1, x2, y2) 0.5)
    End Function

    Public Function calCtr() As point2d
        Dim A As Double = calcA()
        If A = 0 Then Return New point2d(0, 0)
        Return New point2d(Integrate(Function(x1, y1, x2, y2) (x1 + x2) / 6) / A, Integrate(Function(x1, y1, x2, y2) (y1 + y2) / 6) / A)
    End Function

    ''' <summary>Second moment about the horizontal centroidal axis, ∫(y − yc)² dA.</summary>
    Public Function calIx() As Double
        Dim c As point2d = calCtr()
        Return Integrate(Function(x1, y1, x2, y2) (y1 * y1 + y1 * y2 + y2 * y2) / 12) - calcA() * c.y ^ 2
    End Function

    ''' <summary>Second moment about the vertical centroidal axis, ∫(x − xc)² dA.</summary>
    Public Function calIz() As Double
        Dim c As point2d = calCtr()
        Return Integrate(Function(x1, y1, x2, y2) (x1 * x1 + x1 * x2 + x2 * x2) / 12) - calcA() * c.x ^ 2
    End Function

    ''' <summary>Saint-Venant torsion constant, approximation J = A⁴ / (40·Ip) with Ip = Ix + Iz.</summary>
    Public Function calJ() As Double
        Dim Ip As Double = calIx() + calIz()
        If Ip <= 0 Then Return 0
        Return calcA() ^ 4 / (40 * Ip)
    End Function

    Private Function Extreme(ByVal getY As Boolean, ByVal isMax As Boolean) As Double
        Dim r As Double = If(isMax, Double.MinValue, Double.MaxValue)
        For Each pol As polygon In polygons
            For Each p As point2d In pol.points2d
                Dim v As Double = If(getY, p.y, p.x)
                r = If(isMax, Math.Max(r, v), Math.Min(r, v))
            Next
        Next
        Return If(polygons.Count = 0, 0, r)
    End Function

    Public Function getXmax() As Double
        Return Extreme(False, True)
    End Function
    Public Function getXmin() As Double
        Return Extreme(False, False)
    End Function
    Public Function getYmax() As Double
        Return Extreme(True, True)
    End Function
    Public Function getYmin() As Double
        Return Extreme(True, False)
    End Function
    Public Function getTopY() As Double
        Return getYmax()
    End Function
    Public Function getBottomY() As Double
        Return getYmin()
    End Function
End Class
