''' <summary>
''' Represents a two-node 3D Euler beam element in one of two forms: elastic, carrying section
''' properties, or inelastic, pointing at a fiber section by id. Either form is written as one text
''' line for an analysis input file. End results are kept as pairs for node i and node j.
''' AdjustForEquivalentWorkNodalLoads folds a uniform load gw into those pairs, and the getQ/getM
''' methods then rebuild shear and moment anywhere along the span from the node-i values plus gw.
''' The max/min methods sample these functions, and the two plot methods turn end values or sampled
''' values into diagram graphics offset along a local axis.
''' </summary>
Public Class FEbeamEuler3D
    Public eleid As Integer
    Public nodei As FEnode3D
    Public nodej As FEnode3D
    Public A As Double
    Public E As Double
    Public G As Double
    Public Iy As Double
    Public Iz As Double
    Public J As Double
    Public Mass As Double
    Public gw As Double
    Public Theta As Double
    Public IsInelastic As Boolean = False 'spring based inelastic beam
    Public FiberSectionId As Integer = 0
    Public IntegrationType As Integer = 0
    Public NintegrationPoints As Integer = 5
    ''' <summary>
    ''' Each pair holds a result at node i (index 0) and node j (index 1).
    ''' AdjustForEquivalentWorkNodalLoads edits Q2, Q3, M2 and M3 in place, and the span functions
    ''' read only their index 0.
    ''' </summary>
    Public N() As Double = {0, 0}
    Public Q3() As Double = {0, 0}
    Public Q2() As Double = {0, 0}
    Public T() As Double = {0, 0}
    Public M3() As Double = {0, 0}
    Public M2() As Double = {0, 0}
    ''' <summary>
    ''' Number of equal segments the span is divided into for sampling and plotting. The loops use
    ''' the literal bounds 0 To 10 and 0 To 9, so their last point lands at the far end only while
    ''' this stays 10.
    ''' </summary>
    Public Const N_ref As Double = 10
    ''' <summary>
    ''' Elastic form: stores the section and material values that record writes. Mass keeps its
    ''' default of 0 unless it is set afterwards, since no argument supplies it.
    ''' </summary>
    Sub New(ByRef eleid As Integer, ByRef nodei As FEnode3D, ByRef nodej As FEnode3D, ByRef A As Double, ByRef E As Double, ByRef G As Double, ByRef Iy As Double, ByRef Iz As Double, ByRef J As Double, ByRef theta As Double, ByRef gw As Double)
        IsInelastic = False
        Me.eleid = eleid
        Me.nodei = nodei
        Me.nodej = nodej
        Me.A = A
        Me.E = E
        Me.G = G
        Me.Iy = Iy
        Me.Iz = Iz
        Me.J = J
        Me.Theta = theta
        Me.gw = gw

    End Sub
    ''' <summary>
    ''' Inelastic form: only the fiber section id is stored, so A, E, G, Iy, Iz and J stay 0. record
    ''' then writes the section id and the integration settings in their place.
    ''' </summary>
    Sub New(ByRef eleid As Integer, ByRef nodei As FEnode3D, ByRef nodej As FEnode3D, ByRef fibersectionid As Integer, ByRef theta As Double, ByRef gw As Double)
        IsInelastic = True
        Me.eleid = eleid
        Me.nodei = nodei
        Me.nodej = nodej
        Me.FiberSectionId = fibersectionid
        Me.Theta = theta
        Me.gw = gw
    End Sub
    ''' <summary>
    ''' Writes one space-separated line whose keyword and field order depend on IsInelastic. Doubles
    ''' become text by string concatenation, so their format follows the current culture.
    ''' </summary>
    Sub record(ByRef outputfile As System.IO.StreamWriter)
        If IsInelastic = True Then
            outputfile.WriteLine("DispBasedBeam3D " & nodei.id & " " & nodej.id & " " & FiberSectionId & " " & Theta & " " & Mass & " " & NintegrationPoints & " " & IntegrationType)
        Else
            outputfile.WriteLine("Beam3D " & nodei.id & " " & nodej.id & " " & E & " " & G & " " & A & " " & Iy & " " & Iz & " " & J & " " & Theta & " " & Mass)
        End If

    End Sub
    ''' <summary>
    ''' Adds fixed-end forces for a uniform load gw along global z to the stored end values.
    ''' gw*n2(2) is the share of that load along local axis 2, which produces shear Q2 and moment
    ''' M3. Example: gw=2, n2(2)=1 and L=6 lower Q2(0) by 6, raise Q2(1) by 6, and lower both M3
    ''' ends by 2*36/12=6. The values accumulate, so a second call adds the load again.
    ''' </summary>
    Sub AdjustForEquivalentWorkNodalLoads(ByRef n2() As Double, ByRef n3() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
        Q2(0) = Q2(0) - gw * n2(2) * L / 2
        Q2(1) = Q2(1) + gw * n2(2) * L / 2
        Q3(0) = Q3(0) - gw * n3(2) * L / 2
        Q3(1) = Q3(1) + gw * n3(2) * L / 2
        M2(0) = M2(0) - gw * n3(2) * L ^ 2 / 12
        M2(1) = M2(1) - gw * n3(2) * L ^ 2 / 12
        M3(0) = M3(0) - gw * n2(2) * L ^ 2 / 12
        M3(1) = M3(1) - gw * n2(2) * L ^ 2 / 12
    End Sub
    ''' <summary>
    ''' Writes the same uniform load as two nodal point loads, each a global z force of -gw*L/2 plus
    ''' the fixed-end moments; with gw=2 and L=6 each node gets a z force of -6.
    ''' </summary>
    Sub recordBodyLoad(ByRef outputfile As System.IO.StreamWriter, ByRef n2() As Double, ByRef n3() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)

        Dim q1 = L * -gw / 2
        Dim mom2 = -gw * n3(2) * L ^ 2 / 12
        Dim mom3 = -gw * n2(2) * L ^ 2 / 12
        ' The moments about local axes 2 and 3 become one global vector by scaling each axis
        ' vector and adding them. Node j receives the negated vector.
        Dim mvec = New Double() {mom2 * n2(0) + mom3 * n3(0), mom2 * n2(1) + mom3 * n3(1), mom2 * n2(2) + mom3 * n3(2)}
        outputfile.WriteLine("pointload " & nodei.id & " 0 0 " & q1 & " " & mvec(0) & " " & mvec(1) & " " & mvec(2))
        outputfile.WriteLine("pointload " & nodej.id & " 0 0 " & q1 & " " & -mvec(0) & " " & -mvec(1) & " " & -mvec(2))

    End Sub
    ''' <summary>
    ''' Here L is the distance from node i, not the element length. Shear changes linearly from
    ''' Q2(0) at the rate gw*n2(2); for example, Q2(0)=-6 and gw*n2(2)=2 give 0 at L=3.
    ''' </summary>
    Function getQ2(ByRef L As Double, ByRef n2() As Double)
        Return Q2(0) + gw * (n2(2)) * L
    End Function
    ''' <summary>
    ''' Example: with M3(0)=-6, Q2(0)=-6 and gw*n2(2)=2, the moment at distance 3 is 6-18+9=-3.
    ''' </summary>
    Function getM3(ByRef L As Double, ByRef n2() As Double)
        Dim m3val As Double
        ' The moment at distance L is the negated end moment, plus shear times distance, plus the
        ' parabolic uniform-load term.
        m3val = -M3(0) + Q2(0) * L + gw * (n2(2)) * L ^ 2 / 2
        Return m3val
    End Function
    Function getQ3(ByRef L As Double, ByRef n3() As Double)
        Return Q3(0) + gw * (n3(2)) * L
    End Function
    Function getM2(ByRef L As Double, ByRef n3() As Double)
        Dim m2val As Double
        ' M2(0) enters here with a minus sign, as M3(0) does in getM3.
        m2val = -M2(0) + Q3(0) * L + gw * (n3(2)) * L ^ 2 / 2
        Return m2val
    End Function
    ''' <summary>
    ''' Finds the largest sampled Q2 by evaluating getQ2 at i*L/10 for i=0 to 10, both ends
    ''' included. Because Q2 varies linearly, the ends decide the result. The other seven max/min
    ''' methods use the same sampling, so for the parabolic moments they return the best of the 11
    ''' samples rather than an exact peak.
    ''' </summary>
    Function getQ2max(ByRef n2() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
        Dim vres = Q2(0)
        For i = 0 To 10

            Dim Ni = i * L / N_ref
            vres = Math.Max(vres, getQ2(Ni, n2))
        Next
        Return vres
    End Function
    Function getQ2min(ByRef n2() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
        Dim vres = Q2(0)
        For i = 0 To 10

            Dim Ni = i * L / N_ref
            vres = Math.Min(vres, getQ2(Ni, n2))
        Next
        Return vres
    End Function
    Function getQ3max(ByRef n3() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
        Dim vres = Q3(0)
        For i = 0 To 10

            Dim Ni = i * L / N_ref
            vres = Math.Max(vres, getQ3(Ni, n3))
        Next
        Return vres
    End Function
    Function getQ3min(ByRef n3() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
        Dim vres = Q3(0)
        For i = 0 To 10

            Dim Ni = i * L / N_ref
            vres = Math.Min(vres, getQ3(Ni, n3))
        Next
        Return vres
    End Function
    Function getM2max(ByRef n3() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
        ' The start value -M2(0) equals getM2 at distance 0, so the first sample leaves it
        ' unchanged.
        Dim vres = -M2(0)
        For i = 0 To 10

            Dim Ni = i * L / N_ref
            vres = Math.Max(vres, getM2(Ni, n3))
        Next
        Return vres
    End Function
    Function getM2min(ByRef n3() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
        Dim vres = -M2(0)
        For i = 0 To 10

            Dim Ni = i * L / N_ref
            vres = Math.Min(vres, getM2(Ni, n3))
        Next
        Return vres
    End Function
    Function getM3max(ByRef n2() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
        Dim vres = -M3(0)
        For i = 0 To 10

            Dim Ni = i * L / N_ref
            vres = Math.Max(vres, getM3(Ni, n2))
        Next
        Return vres
    End Function
    Function getM3min(ByRef n2() As Double)
        Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
        Dim vres = -M3(0)
        For i = 0 To 10

            Dim Ni = i * L / N_ref
            vres = Math.Min(vres, getM3(Ni, n2))
        Next
        Return vres
    End Function
    ''' <summary>
    ''' Copies the pair for one result code into v1 and v2. Codes 0 to 5 are the end results N, Q2,
    ''' Q3, T, M3 and M2, and codes 6 to 11 are the displacements and rotations of the two nodes.
    ''' Any other code leaves the caller's variables unchanged.
    ''' </summary>
    Sub getValue(ByRef v1 As Double, ByRef v2 As Double, ByRef resIndex As Integer)
        Select Case resIndex
            Case 0
                v1 = N(0)
                v2 = N(1)
            Case 1
                v1 = Q2(0)
                v2 = Q2(1)
            Case 2
                v1 = Q3(0)
                v2 = Q3(1)
            Case 3
                v1 = T(0)
                v2 = T(1)
            Case 4
                v1 = M3(0)
                v2 = M3(1)
            Case 5
                v1 = M2(0)
                v2 = M2(1)
            Case 6
                v1 = nodei.ux
                v2 = nodej.ux
            Case 7
                v1 = nodei.uy
                v2 = nodej.uy
            Case 8
                v1 = nodei.uz
                v2 = nodej.uz
            Case 9
                v1 = nodei.rx
                v2 = nodej.rx
            Case 10
                v1 = nodei.ry
                v2 = nodej.ry
            Case 11
                v1 = nodei.rz
                v2 = nodej.rz


        End Select
    End Sub
    ''' <summary>
    ''' Builds one diagram shape for the whole element from the end values v1 and v2. Each tip point
    ''' is the offset node position moved by value*scale along the chosen local axis.
    ''' </summary>
    Function MNQplot(ByRef v1 As Double, ByRef v2 As Double, ByVal off1() As Double, ByVal off2() As Double, ByRef scale As Double, ByRef resIndex As Integer, ByRef n1() As Double, ByRef n2() As Double, ByRef n3() As Double, ByRef color1 As Color, ByRef color2 As Color, ByRef textMNQ As List(Of DigitalText), ByRef textMNQ_a As List(Of GenText3D), ByRef font As font3D) As GraphicsObjectInt
        Dim vres As New GraphicsObjectInt
        Dim p1() As Double = {nodei.x + off1(0), nodei.y + off1(1), nodei.z + off1(2)}
        Dim p2() As Double = {nodej.x + off2(0), nodej.y + off2(1), nodej.z + off2(2)}
        Dim nresult() As Double
        ' Q3 and M2 (codes 2 and 5) are drawn along n3; every other code is drawn along n2.
        Select Case resIndex
            Case 0
                nresult = n2
            Case 1
                nresult = n2
            Case 2
                nresult = n3
            Case 3
                nresult = n2
            Case 4
                nresult = n2
            Case 5
                nresult = n3
            Case Else
                nresult = n2
        End Select
        Dim dp1() As Double = {nodei.x + off1(0) + v1 * scale * nresult(0), nodei.y + off1(1) + v1 * scale * nresult(1), nodei.z + off1(2) + v1 * scale * nresult(2)}
        Dim dp2() As Double = {nodej.x + off2(0) + v2 * scale * nresult(0), nodej.y + off2(1) + v2 * scale * nresult(1), nodej.z + off2(2) + v2 * scale * nresult(2)}
        ' Equal signs give a plain band; otherwise the diagram crosses zero at a point found by
        ' linear interpolation. When both values are 0 their signs match, so the division below
        ' never gets a zero denominator.
        If Math.Sign(v1) = Math.Sign(v2) Then
            vres.CreateMNQ(p1, p2, dp1, dp2, color1, color2)
        Else
            ' r is the fraction of the way from p1 to the zero point: v1=3 and v2=-1 give r=0.75.
            ' With v1=0 and v2=5 the signs differ and r=0, which puts the crossing at p1.
            Dim r = Math.Abs(v1) / (Math.Abs(v1) + Math.Abs(v2))
            Dim cp = {p1(0) + r * (p2(0) - p1(0)), p1(1) + r * (p2(1) - p1(1)), p1(2) + r * (p2(2) - p1(2))}
            vres.CreateMNQCross(p1, p2, cp, dp1, dp2, color1, color2)
        End If

        Return vres
    End Function
    ''' <summary>
    ''' Draws the diagram as 10 separate segments so that results varying along the span keep their
    ''' shape. Each segment is colored at both ends by beamresults.getColor and appended to
    ''' graphics.
    ''' </summary>
    Sub MNQplotMultiPoints(ByRef graphics As List(Of GraphicsObjectInt), ByRef beamresults As EulerBeamResults3D, ByRef v1 As Double, ByRef v2 As Double, ByVal off1() As Double, ByVal off2() As Double, ByRef scale As Double, ByRef resIndex As Integer, ByRef n1() As Double, ByRef n2() As Double, ByRef n3() As Double, ByRef color1 As Color, ByRef color2 As Color, ByRef textMNQ As List(Of DigitalText), ByRef textMNQ_a As List(Of GenText3D), ByRef font As font3D)

        Dim p1() As Double = {nodei.x + off1(0), nodei.y + off1(1), nodei.z + off1(2)}
        Dim p2() As Double = {nodej.x + off2(0), nodej.y + off2(1), nodej.z + off2(2)}
        Dim nresult() As Double
        Select Case resIndex
            Case 0
                nresult = n2
            Case 1
                nresult = n2
            Case 2
                nresult = n3
            Case 3
                nresult = n2
            Case 4
                nresult = n2
            Case 5
                nresult = n3
            Case Else
                nresult = n2
        End Select

        ' Segment i runs from i/10 to (i+1)/10 of the element; for L=5 and i=3 that is 1.5 to 2.0
        ' from node i.
        For i = 0 To 9
            Dim vres = New GraphicsObjectInt

            Dim v1b As Double
            Dim v2b As Double
            Dim L = Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
            ' Shears and bending moments (codes 1, 2, 4 and 5) come from the span functions, so a
            ' moment under gw is drawn as a curve, and v1 and v2 are ignored for these codes.
            Select Case resIndex
                Case 1
                    Dim xpos = L * i / N_ref
                    v1b = getQ2(xpos, n2)
                    xpos = L * (i + 1) / N_ref
                    v2b = getQ2(xpos, n2)
                Case 2
                    Dim xpos = L * i / N_ref
                    v1b = getQ3(xpos, n3)
                    xpos = L * (i + 1) / N_ref
                    v2b = getQ3(xpos, n3)
                Case 4
                    Dim xpos = L * i / N_ref
                    v1b = getM3(xpos, n2)
                    xpos = L * (i + 1) / N_ref
                    v2b = getM3(xpos, n2)
                Case 5
                    Dim xpos = L * i / N_ref
                    v1b = getM2(xpos, n3)
                    xpos = L * (i + 1) / N_ref
                    v2b = getM2(xpos, n3)
                ' Other results are interpolated linearly between v1 and v2; for v1=0, v2=10 and
                ' i=3 this gives 3 and 4.
                Case Else
                    v1b = v1 + (v2 - v1) * i / N_ref
                    v2b = v1 + (v2 - v1) * (i + 1) / N_ref
            End Select
            Dim p1b() As Double = {p1(0) + i * (p2(0) - p1(0)) / N_ref, p1(1) + i * (p2(1) - p1(1)) / N_ref, p1(2) + i * (p2(2) - p1(2)) / N_ref}
            Dim p2b() As Double = {p1(0) + (i + 1) * (p2(0) - p1(0)) / N_ref, p1(1) + (i + 1) * (p2(1) - p1(1)) / N_ref, p1(2) + (i + 1) * (p2(2) - p1(2)) / N_ref}

            Dim color1b = beamresults.getColor(v1b, resIndex)
            Dim color2b = beamresults.getColor(v2b, resIndex)
            Dim dp1b() As Double = {p1b(0) + v1b * scale * nresult(0), p1b(1) + v1b * scale * nresult(1), p1b(2) + v1b * scale * nresult(2)}
            Dim dp2b() As Double = {p2b(0) + v2b * scale * nresult(0), p2b(1) + v2b * scale * nresult(1), p2b(2) + v2b * scale * nresult(2)}


            ' This applies the same zero-crossing split as MNQplot, once per segment.
            If Math.Sign(v1b) = Math.Sign(v2b) Then
                vres.CreateMNQ(p1b, p2b, dp1b, dp2b, color1b, color2b)
            Else
                Dim r = Math.Abs(v1b) / (Math.Abs(v1b) + Math.Abs(v2b))
                Dim cp = {p1b(0) + r * (p2b(0) - p1b(0)), p1b(1) + r * (p2b(1) - p1b(1)), p1b(2) + r * (p2b(2) - p1b(2))}
                vres.CreateMNQCross(p1b, p2b, cp, dp1b, dp2b, color1b, color2b)
            End If
            graphics.Add(vres)

        Next


    End Sub
End Class
