''' <summary>
''' Holds finite-element results for a line of nodes in two sets: the original nodal values in the
''' _fem arrays and a denser set of points built from them, and answers queries at any point along
''' that line. The caller sizes and fills the _fem arrays with redimOriginalResults and runs
''' calcLiOriginal. calculateDenseResults then subdivides every original segment, refreshes
''' distances with calcLi and fills each dense array through the matching lookup that reads the _fem
''' arrays. Every lookup turns a point (x, z) into its distance from dense point 0. It returns a
''' node's own values when that distance matches a stored distance to six decimals, and otherwise
''' interpolates inside the bracketing segment. The sign, scaling and extreme-value methods work in
''' place on, or scan, the dense arrays only.
''' </summary>
Public Class supportElement_FEMresults
    ''' <summary>
    ''' Supplies ConvDX and ConvLD, the two factors getDzor applies to its Hermite result; no other
    ''' method in the class reads it.
    ''' </summary>
    Friend ProjectInfo As MODprojectInfo.ProjectInformation
    ''' <summary>
    ''' Dense result arrays, one entry per point along the line; redimResults gives them all the
    ''' same length, and the loops and lookups assume x, z, Li and the value arrays share it.
    ''' </summary>
    Public x() As Double
    Public y() As Double
    Public z() As Double
    Public Li() As Double
    Public dx() As Double
    Public dy() As Double
    Public dz() As Double
    Public Mt() As Double
    Public Mb() As Double
    Public Qt() As Double
    Public Qb() As Double
    Public Nt() As Double
    Public Nb() As Double
    Public MtY() As Double
    Public MbY() As Double
    Public QtY() As Double
    Public QbY() As Double
    Public Ryt() As Double
    Public Ryb() As Double
    Public Rxt() As Double
    Public Rxb() As Double
    Public Rfx() As Double
    Public Rfy() As Double
    ''' <summary>
    ''' Uniform rate used inside a segment: shear drops by wo per unit distance and moment gains the
    ''' wo term, so with wo = 0 shear is constant and moment linear between nodes.
    ''' </summary>
    Public wo As Double
#Region "Original"
    ''' <summary>
    ''' Values at the original nodes; the lookups ending in "or" read only these, plus x(0) and
    ''' z(0), when calculateDenseResults builds the dense arrays.
    ''' </summary>
    Public x_fem() As Double
    Public y_fem() As Double
    Public z_fem() As Double
    Public Li_fem() As Double
    Public dx_fem() As Double
    Public dz_fem() As Double
    ''' <summary>
    ''' Used as the nodal slope terms of the Hermite interpolation in getDzor and getDzorSplines; no
    ''' lookup copies it into a dense array.
    ''' </summary>
    Public ry_fem() As Double
    Public Mt_fem() As Double
    Public Mb_fem() As Double
    Public Qt_fem() As Double
    Public Qb_fem() As Double
    Public Nt_fem() As Double
    Public Nb_fem() As Double
    Public Ryt_fem() As Double
    Public Ryb_fem() As Double
    Public Rxt_fem() As Double
    Public Rxb_fem() As Double
    Public Rfx_fem() As Double
    Public Rfy_fem() As Double
    Public dy_fem() As Double
    Public Mty_fem() As Double
    Public Mby_fem() As Double
    Public Qty_fem() As Double
    Public Qby_fem() As Double
#End Region
    Friend Sub New(ProjectInfo As MODprojectInfo.ProjectInformation)
        Me.ProjectInfo = ProjectInfo
    End Sub
    ''' <summary>
    ''' Sizes every dense array to nf entries, indices 0 to nf - 1; ReDim without Preserve discards
    ''' earlier contents, so every value, Li(0) included, starts at zero.
    ''' </summary>
    Public Sub redimResults(nf)

        ReDim x(nf - 1)
        ReDim y(nf - 1)
        ReDim z(nf - 1)
        ReDim dx(nf - 1)
        ReDim dy(nf - 1)
        ReDim dz(nf - 1)
        ReDim Li(nf - 1)

        ReDim Mt(nf - 1)
        ReDim Mb(nf - 1)

        ReDim Qt(nf - 1)
        ReDim Qb(nf - 1)

        ReDim Nt(nf - 1)
        ReDim Nb(nf - 1)

        ReDim Ryt(nf - 1)
        ReDim Ryb(nf - 1)

        ReDim Rxt(nf - 1)
        ReDim Rxb(nf - 1)
        ReDim Rfx(nf - 1)
        ReDim Rfy(nf - 1)

        ReDim MtY(nf - 1)
        ReDim MbY(nf - 1)

        ReDim QtY(nf - 1)
        ReDim QbY(nf - 1)

    End Sub

    ''' <summary>
    ''' Fills Li with the straight-line distance of each point from point 0 in the x-z plane,
    ''' leaving y out; Li(0) is not written and keeps the zero from redimResults. The lookups rely
    ''' on Li rising along the array, which holds while the points move steadily away from point 0.
    ''' </summary>
    Public Sub calcLi()
        Dim i As Integer
        For i = 1 To x.GetUpperBound(0)
            Li(i) = Math.Sqrt((x(i) - x(0)) ^ 2 + (z(i) - z(0)) ^ 2)
        Next
    End Sub
    ''' <summary>
    ''' Flips the sign of the in-plane moments and shears and the Y reactions in place, so two calls
    ''' restore the originals; the Y-direction moments and shears and the axial forces keep their
    ''' sign. The Nothing check on Mt skips the work before redimResults; the loop bound comes from
    ''' x, so the arrays must have x's length.
    ''' </summary>
    Public Sub ReverseMomentsShears()
        If Mt IsNot Nothing Then
            For i = 0 To x.GetUpperBound(0)
                Mt(i) = Mt(i) * -1
                Mb(i) = Mb(i) * -1

                Qt(i) = Qt(i) * -1
                Qb(i) = Qb(i) * -1

                Ryb(i) = Ryb(i) * -1
                Ryt(i) = Ryt(i) * -1
            Next
        End If
    End Sub
    ''' <summary>
    ''' Scales moments and shears in both directions and the axial forces by FS in place;
    ''' displacements and reactions keep their values. Calls compound, so FS = 1.5 applied twice
    ''' turns Mt = 10 into 22.5. FS is passed ByRef but only read.
    ''' </summary>
    Public Sub MultMomentsShears(ByRef FS As Double)
        If Mt IsNot Nothing Then
            For i = 0 To x.GetUpperBound(0)
                Mt(i) = Mt(i) * FS
                Mb(i) = Mb(i) * FS

                Qt(i) = Qt(i) * FS
                Qb(i) = Qb(i) * FS

                MtY(i) = MtY(i) * FS
                MbY(i) = MbY(i) * FS

                QtY(i) = QtY(i) * FS
                QbY(i) = QbY(i) * FS

                Nt(i) = Nt(i) * FS
                Nb(i) = Nb(i) * FS
            Next
        End If
    End Sub
    ''' <summary>
    ''' Has no statements, so calling it changes no array.
    ''' </summary>
    Public Sub CalculateReactionPressurefromForce()
        'no hay presión
    End Sub
    ''' <summary>
    ''' Linear interpolation of dx at (xo, zo). a is the point's distance from point 0, compared
    ''' with Li rounded to six decimals so round-off in building the points still hits a node.
    ''' Segments are scanned from the start and the first match wins; if a lies outside every Li, or
    ''' there is a single point, dxa keeps the value the caller passed in.
    ''' </summary>
    Public Sub getDx(ByRef dxa As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li(i), 6) Then
                dxa = dx(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li(i), 6) And Math.Round(a, 6) < Math.Round(Li(i + 1), 6) Then
                ' With Li = 2 and 4, dx = 1 and 3 and a = 3, the fraction is 0.5 and dxa = 1 + 0.5
                ' * 2 = 2.
                dxa = dx(i) + (a - Li(i)) / (Li(i + 1) - Li(i)) * (dx(i + 1) - dx(i))
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li(i + 1), 6) Then
                dxa = dx(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same search and linear interpolation as getDx, applied to dz.
    ''' </summary>
    Public Sub getDz(ByRef dza As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li(i), 6) Then
                dza = dz(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li(i), 6) And Math.Round(a, 6) < Math.Round(Li(i + 1), 6) Then
                dza = dz(i) + (a - Li(i)) / (Li(i + 1) - Li(i)) * (dz(i + 1) - dz(i))
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li(i + 1), 6) Then
                dza = dz(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' At a node returns that node's own top and bottom values; inside a segment both outputs take
    ''' Nt of the start node, so axial force is constant across the segment.
    ''' </summary>
    Public Sub getN(ByRef Ntop As Double, ByRef Nbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li(i), 6) Then
                Ntop = Nt(i)
                Nbot = Nb(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li(i), 6) And Math.Round(a, 6) < Math.Round(Li(i + 1), 6) Then
                Ntop = Nt(i)
                Nbot = Nt(i)
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li(i + 1), 6) Then
                Ntop = Nt(i + 1)
                Nbot = Nb(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    Public Sub getHreaction(ByRef Hreaction As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li(i), 6) Then
                Hreaction = Rxt(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li(i), 6) And Math.Round(a, 6) < Math.Round(Li(i + 1), 6) Then
                ' Runs from the start node's top value Rxt(i) to the end node's bottom value Rxb(i
                ' + 1), the two faces that bound the segment.
                Hreaction = Rxt(i) + (a - Li(i)) / (Li(i + 1) - Li(i)) * (Rxb(i + 1) - Rxt(i))
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li(i + 1), 6) Then
                Hreaction = Rxb(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Inside a segment the shear falls linearly from the start node's top value at rate wo, and
    ''' top and bottom are equal.
    ''' </summary>
    Public Sub getQ(ByRef Qtop As Double, ByRef Qbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li(i), 6) Then
                Qtop = Qt(i)
                Qbot = Qb(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li(i), 6) And Math.Round(a, 6) < Math.Round(Li(i + 1), 6) Then
                ' With Qt = 5, wo = 2 and the point 1.5 past the node, Qtop = 5 - 3 = 2.
                Qtop = Qt(i) - wo * (a - Li(i))
                Qbot = Qtop
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li(i + 1), 6) Then
                Qtop = Qt(i + 1)
                Qbot = Qb(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' At a node returns its own top and bottom moments; between nodes it integrates the start
    ''' shear and wo, as worked below.
    ''' </summary>
    Public Sub getM(ByRef mtop As Double, ByRef mbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li(i), 6) Then
                mtop = Mt(i)
                mbot = Mb(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li(i), 6) And Math.Round(a, 6) < Math.Round(Li(i + 1), 6) Then
                ' The moment is found from the start moment, the start shear and wo over the
                ' distance s from the start node. With Mt = 10, Qt = 2, wo = 1 and s = 2, this
                ' gives 10 - 4 + 2 = 8.
                mtop = Mt(i) - Qt(i) * (a - Li(i)) + wo * (a - Li(i)) ^ 2 / 2
                mbot = mtop
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li(i + 1), 6) Then
                mtop = Mt(i + 1)
                mbot = Mb(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Linear between the top values Ryt of the two nodes; bottom values are used only when the
    ''' point lands on a node.
    ''' </summary>
    Public Sub getReactionY(ByRef rtop As Double, ByRef rbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li(i), 6) Then
                rtop = Ryt(i)
                rbot = Ryb(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li(i), 6) And Math.Round(a, 6) < Math.Round(Li(i + 1), 6) Then
                rtop = Ryt(i) + (a - Li(i)) / (Li(i + 1) - Li(i)) * (Ryt(i + 1) - Ryt(i))
                rbot = rtop
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li(i + 1), 6) Then
                rtop = Ryt(i + 1)
                rbot = Ryb(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Largest value across both Mt and Mb, starting from -10000000.0; if nothing exceeds that
    ''' start, for instance with zero-length arrays, the result is 0. With no As clause the function
    ''' returns Object: Integer 0 in that case, otherwise a Double. Both arrays must be allocated,
    ''' since GetUpperBound is called on them.
    ''' </summary>
    Public Function Mmax()
        Dim NiM As Double = -10000000.0
        Dim i As Integer
        For i = 0 To Mt.GetUpperBound(0)
            NiM = Math.Max(NiM, Mt(i))
        Next
        For i = 0 To Mb.GetUpperBound(0)
            NiM = Math.Max(NiM, Mb(i))
        Next
        If NiM = -10000000.0 Then
            Mmax = 0
        Else
            Mmax = NiM
        End If
    End Function
    ''' <summary>
    ''' Smallest value across Mt and Mb, mirroring Mmax from +10000000.0; returns 0 when no value
    ''' falls below that start.
    ''' </summary>
    Public Function Mmin()
        Dim NiM As Double = 10000000.0
        Dim i As Integer
        For i = 0 To Mt.GetUpperBound(0)
            NiM = Math.Min(NiM, Mt(i))
        Next
        For i = 0 To Mb.GetUpperBound(0)
            NiM = Math.Min(NiM, Mb(i))
        Next
        If NiM = 10000000.0 Then
            Mmin = 0
        Else
            Mmin = NiM
        End If
    End Function
    ''' <summary>
    ''' Largest shear over Qt and Qb, with the same start value and 0 fallback as Mmax.
    ''' </summary>
    Public Function Vmax()
        Dim NiM As Double = -10000000.0
        Dim i As Integer
        For i = 0 To Qt.GetUpperBound(0)
            NiM = Math.Max(NiM, Qt(i))
        Next
        For i = 0 To Qb.GetUpperBound(0)
            NiM = Math.Max(NiM, Qb(i))
        Next
        If NiM = -10000000.0 Then
            Vmax = 0
        Else
            Vmax = NiM
        End If
    End Function
    ''' <summary>
    ''' Smallest shear over Qt and Qb; 0 when nothing is below 10000000.0.
    ''' </summary>
    Public Function Vmin()
        Dim NiM As Double = 10000000.0
        Dim i As Integer
        For i = 0 To Qt.GetUpperBound(0)
            NiM = Math.Min(NiM, Qt(i))
        Next
        For i = 0 To Qb.GetUpperBound(0)
            NiM = Math.Min(NiM, Qb(i))
        Next
        If NiM = 10000000.0 Then
            Vmin = 0
        Else
            Vmin = NiM
        End If
    End Function
    ''' <summary>
    ''' Largest axial force over Nt and Nb, by the same scheme.
    ''' </summary>
    Public Function Nmax()
        Dim NiM As Double = -10000000.0
        Dim i As Integer
        For i = 0 To Nt.GetUpperBound(0)
            NiM = Math.Max(NiM, Nt(i))
        Next
        For i = 0 To Nb.GetUpperBound(0)
            NiM = Math.Max(NiM, Nb(i))
        Next
        If NiM = -10000000.0 Then
            Nmax = 0
        Else
            Nmax = NiM
        End If
    End Function
    ''' <summary>
    ''' Smallest axial force over Nt and Nb, by the same scheme.
    ''' </summary>
    Public Function Nmin()
        Dim NiM As Double = 10000000.0
        Dim i As Integer
        For i = 0 To Nt.GetUpperBound(0)
            NiM = Math.Min(NiM, Nt(i))
        Next
        For i = 0 To Nb.GetUpperBound(0)
            NiM = Math.Min(NiM, Nb(i))
        Next
        If NiM = 10000000.0 Then
            Nmin = 0
        Else
            Nmin = NiM
        End If
    End Function
    ''' <summary>
    ''' Largest value of the single dx array; 0 if none exceeds -10000000.0.
    ''' </summary>
    Public Function Dxmax()
        Dim NiM As Double = -10000000.0
        Dim i As Integer
        For i = 0 To dx.GetUpperBound(0)
            NiM = Math.Max(NiM, dx(i))
        Next
        If NiM = -10000000.0 Then
            Dxmax = 0
        Else
            Dxmax = NiM
        End If
    End Function
    ''' <summary>
    ''' Smallest value of dx; 0 if none falls below 10000000.0.
    ''' </summary>
    Public Function Dxmin()
        Dim NiM As Double = 10000000.0
        Dim i As Integer
        For i = 0 To dx.GetUpperBound(0)
            NiM = Math.Min(NiM, dx(i))
        Next
        If NiM = 10000000.0 Then
            Dxmin = 0
        Else
            Dxmin = NiM
        End If
    End Function
    ''' <summary>
    ''' Largest value of dz, by the same scheme as Dxmax.
    ''' </summary>
    Public Function Dzmax()
        Dim NiM As Double = -10000000.0
        Dim i As Integer
        For i = 0 To dz.GetUpperBound(0)
            NiM = Math.Max(NiM, dz(i))
        Next
        If NiM = -10000000.0 Then
            Dzmax = 0
        Else
            Dzmax = NiM
        End If
    End Function
    ''' <summary>
    ''' Smallest value of dz, by the same scheme as Dxmin.
    ''' </summary>
    Public Function Dzmin()
        Dim NiM As Double = 10000000.0
        Dim i As Integer
        For i = 0 To dz.GetUpperBound(0)
            NiM = Math.Min(NiM, dz(i))
        Next
        If NiM = 10000000.0 Then
            Dzmin = 0
        Else
            Dzmin = NiM
        End If
    End Function
#Region "Original"
    ''' <summary>
    ''' Sizes the original-node arrays to nf entries and zeroes them; the caller fills them and runs
    ''' calcLiOriginal before calculateDenseResults, which takes the segment count from x_fem's
    ''' bound.
    ''' </summary>
    Public Sub redimOriginalResults(nf)

        ReDim x_fem(nf - 1)
        ReDim y_fem(nf - 1)
        ReDim z_fem(nf - 1)
        ReDim dx_fem(nf - 1)
        ReDim dz_fem(nf - 1)
        ReDim ry_fem(nf - 1)
        ReDim Li_fem(nf - 1)

        ReDim Mt_fem(nf - 1)
        ReDim Mb_fem(nf - 1)

        ReDim Qt_fem(nf - 1)
        ReDim Qb_fem(nf - 1)

        ReDim Nt_fem(nf - 1)
        ReDim Nb_fem(nf - 1)

        ReDim Ryt_fem(nf - 1)
        ReDim Ryb_fem(nf - 1)

        ReDim Rxt_fem(nf - 1)
        ReDim Rxb_fem(nf - 1)
        ReDim Rfx_fem(nf - 1)
        ReDim Rfy_fem(nf - 1)
        'en 3d
        ReDim dy_fem(nf - 1)
        ReDim Mty_fem(nf - 1)
        ReDim Mby_fem(nf - 1)
        ReDim Qty_fem(nf - 1)
        ReDim Qby_fem(nf - 1)
    End Sub
    ''' <summary>
    ''' Unlike calcLi, includes y in the distance: a node at x = 1, y = 2, z = 2 from an origin node
    ''' at zero gives Li_fem = 3. Li_fem(0) stays zero.
    ''' </summary>
    Public Sub calcLiOriginal()
        Dim i As Integer
        For i = 1 To x_fem.GetUpperBound(0)
            Li_fem(i) = Math.Sqrt((x_fem(i) - x_fem(0)) ^ 2 + (z_fem(i) - z_fem(0)) ^ 2 + (y_fem(i) - y_fem(0)) ^ 2)
        Next
    End Sub
    ''' <summary>
    ''' Builds nint points per original segment: with 3 original nodes (two segments) and n = 4
    ''' there are 2 * 4 + 1 = 9 dense points. Step j = nint lands on node i + 1, so every original
    ''' node reappears as a dense point. Values are then read from the original arrays at each
    ''' point; Rxt, Rxb, Rfx and Rfy are not filled here and stay zero.
    ''' </summary>
    Public Sub calculateDenseResults(n)
        Dim nint As Integer
        Dim i As Integer
        Dim j As Integer
        Dim jj As Integer
        ' CInt rounds n to the nearest whole number, taking the even one at exactly .5.
        nint = CInt(n)
        redimResults(x_fem.GetUpperBound(0) * nint + 1)
        ' Point 0 is copied first because the loop writes only points 1 onward, and every "or"
        ' lookup measures distance from x(0), z(0).
        x(0) = x_fem(0)
        y(0) = y_fem(0)
        z(0) = z_fem(0)
        jj = 1
        For i = 0 To x_fem.GetUpperBound(0) - 1
            For j = 1 To nint
                ' Places the point a fraction j / nint along segment i; x_fem values 0 and 2 with
                ' nint = 4 give 0.5, 1, 1.5 and 2.
                x(jj) = x_fem(i) + j * (x_fem(i + 1) - x_fem(i)) / nint
                z(jj) = z_fem(i) + j * (z_fem(i + 1) - z_fem(i)) / nint
                y(jj) = y_fem(i) + j * (y_fem(i + 1) - y_fem(i)) / nint
                jj += 1
            Next
        Next
        ' Li is refreshed for the new points so the dense lookups such as getDx and getM can be
        ' used afterwards; the calls below compare against Li_fem instead.
        calcLi()
        For i = 0 To x.GetUpperBound(0)
            ' Each call writes straight into the dense array elements through ByRef. A point whose
            ' distance matches Li_fem(i + 1) to six decimals is caught by the third test of
            ' segment i and gets that node's own top and bottom values.
            getNor(Nt(i), Nb(i), x(i), z(i))
            getMor(Mt(i), Mb(i), x(i), z(i))
            getQor(Qt(i), Qb(i), x(i), z(i))
            getDxor(dx(i), x(i), z(i))
            getDzor(dz(i), x(i), z(i))
            getReactionYor(Ryt(i), Ryb(i), x(i), z(i))
            '3d
            getMorY(MtY(i), MbY(i), x(i), z(i))
            getQory(QtY(i), QbY(i), x(i), z(i))
            getDyor(dy(i), x(i), z(i))
        Next
    End Sub
    ''' <summary>
    ''' Reads the original arrays: a is measured from dense point 0, which equals the first original
    ''' node after calculateDenseResults, and compared with Li_fem, while the loop bound comes from
    ''' the dense x.
    ''' </summary>
    Public Sub getDxor(ByRef dxa As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                dxa = dx_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                dxa = dx_fem(i) + (a - Li_fem(i)) / (Li_fem(i + 1) - Li_fem(i)) * (dx_fem(i + 1) - dx_fem(i))
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                dxa = dx_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same linear interpolation as getDxor, applied to dy_fem.
    ''' </summary>
    Public Sub getDyor(ByRef dya As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                dya = dy_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                dya = dy_fem(i) + (a - Li_fem(i)) / (Li_fem(i + 1) - Li_fem(i)) * (dy_fem(i + 1) - dy_fem(i))
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                dya = dy_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Between nodes uses cubic Hermite shape functions over the segment: the end dz values are
    ''' weighted by aa and c and the ry_fem slopes by b and d. At nodes the stored dz_fem is
    ''' returned without ConvDX or ConvLD.
    ''' </summary>
    Public Sub getDzor(ByRef dza As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                dza = dz_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                ' Inside this block x is the local offset into the segment and hides the
                ' coordinate array x.
                Dim x, L, aa, b, c, d As Double
                x = a - Li_fem(i)
                L = Li_fem(i + 1) - Li_fem(i)
                aa = (2.0# * x ^ 3 - 3.0# * x ^ 2 * L + L ^ 3) / L ^ 3
                b = (x ^ 3 * L - 2.0# * x ^ 2 * L ^ 2 + x * L ^ 3) / L ^ 3
                c = (-2.0# * x ^ 3 + 3.0# * x ^ 2 * L) / L ^ 3
                d = (x ^ 3 * L - x ^ 2 * L ^ 2) / L ^ 3
                ' At mid-segment (x = L/2), aa = c = 0.5, b = L/8 and d = -L/8, so dza = (0.5 *
                ' (dz_fem(i) + dz_fem(i + 1)) * ConvDX + L/8 * (ry_fem(i) - ry_fem(i + 1))) *
                ' ConvLD. Only the displacement terms get ConvDX.
                dza = (aa * dz_fem(i) * ProjectInfo.ConvDX + b * ry_fem(i) + c * dz_fem(i + 1) * ProjectInfo.ConvDX + d * ry_fem(i + 1)) * ProjectInfo.ConvLD
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                dza = dz_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same Hermite form as getDzor but with no ProjectInfo factors; the coefficients are kept in a
    ''' Single array, so they carry only single precision.
    ''' </summary>
    Public Sub getDzorSplines(ByRef dza As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim aa(3) As Single
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                dza = dz_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                ' This linear value is replaced by the Hermite sum below before the method exits.
                dza = dz_fem(i) + (a - Li_fem(i)) / (Li_fem(i + 1) - Li_fem(i)) * (dz_fem(i + 1) - dz_fem(i))
                Dim x, L As Double
                x = a - Li_fem(i)
                L = Li_fem(i + 1) - Li_fem(i)
                aa(0) = (2.0# * x ^ 3 - 3.0# * x ^ 2 * L + L ^ 3) / L ^ 3
                aa(1) = (x ^ 3 * L - 2.0# * x ^ 2 * L ^ 2 + x * L ^ 3) / L ^ 3
                aa(2) = (-2.0# * x ^ 3 + 3.0# * x ^ 2 * L) / L ^ 3
                aa(3) = (x ^ 3 * L - x ^ 2 * L ^ 2) / L ^ 3
                dza = aa(0) * dz_fem(i) + aa(1) * ry_fem(i) + aa(2) * dz_fem(i + 1) + aa(3) * ry_fem(i + 1)
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                dza = dz_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same as getN over the original arrays: inside a segment both outputs take Nt_fem of the
    ''' start node.
    ''' </summary>
    Public Sub getNor(ByRef Ntop As Double, ByRef Nbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                Ntop = Nt_fem(i)
                Nbot = Nb_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                Ntop = Nt_fem(i)
                Nbot = Nt_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                Ntop = Nt_fem(i + 1)
                Nbot = Nb_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Inside a segment the shear falls from Qt_fem(i) at rate wo, as in getQ.
    ''' </summary>
    Public Sub getQor(ByRef Qtop As Double, ByRef Qbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                Qtop = Qt_fem(i)
                Qbot = Qb_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                Qtop = Qt_fem(i) - wo * (a - Li_fem(i))
                Qbot = Qtop
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                Qtop = Qt_fem(i + 1)
                Qbot = Qb_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Y-direction shear, reduced by the same wo as the in-plane shear.
    ''' </summary>
    Public Sub getQory(ByRef Qtop As Double, ByRef Qbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                Qtop = Qty_fem(i)
                Qbot = Qby_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                Qtop = Qty_fem(i) - wo * (a - Li_fem(i))
                Qbot = Qtop
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                Qtop = Qty_fem(i + 1)
                Qbot = Qby_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Between nodes the moment comes from the start node's moment and shear plus the wo term, as
    ''' in getM.
    ''' </summary>
    Public Sub getMor(ByRef mtop As Double, ByRef mbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                mtop = Mt_fem(i)
                mbot = Mb_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                mtop = Mt_fem(i) - Qt_fem(i) * (a - Li_fem(i)) + wo * (a - Li_fem(i)) ^ 2 / 2
                mbot = mtop
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                mtop = Mt_fem(i + 1)
                mbot = Mb_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Y-direction moment by the same formula, from Mty_fem and Qty_fem with the shared wo.
    ''' </summary>
    Public Sub getMorY(ByRef mtop As Double, ByRef mbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                mtop = Mty_fem(i)
                mbot = Mby_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                mtop = Mty_fem(i) - Qty_fem(i) * (a - Li_fem(i)) + wo * (a - Li_fem(i)) ^ 2 / 2
                mbot = mtop
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                mtop = Mty_fem(i + 1)
                mbot = Mby_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Linear between the Ryt_fem values of the two nodes; Ryb_fem is returned only when the point
    ''' lands on a node.
    ''' </summary>
    Public Sub getReactionYor(ByRef rtop As Double, ByRef rbot As Double, ByRef xo As Double, ByRef zo As Double)
        Dim i As Integer
        Dim a As Double = Math.Sqrt((xo - x(0)) ^ 2 + (zo - z(0)) ^ 2)
        For i = 0 To x.GetUpperBound(0) - 1
            If Math.Round(a, 6) = Math.Round(Li_fem(i), 6) Then
                rtop = Ryt_fem(i)
                rbot = Ryb_fem(i)
                Exit Sub
            End If
            If Math.Round(a, 6) > Math.Round(Li_fem(i), 6) And Math.Round(a, 6) < Math.Round(Li_fem(i + 1), 6) Then
                rtop = Ryt_fem(i) + (a - Li_fem(i)) / (Li_fem(i + 1) - Li_fem(i)) * (Ryt_fem(i + 1) - Ryt_fem(i))
                rbot = rtop
                Exit Sub
            End If
            If Math.Round(a, 6) = Math.Round(Li_fem(i + 1), 6) Then
                rtop = Ryt_fem(i + 1)
                rbot = Ryb_fem(i + 1)
                Exit Sub
            End If
        Next
    End Sub
#End Region
End Class
