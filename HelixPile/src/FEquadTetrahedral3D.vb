' Models a ten-node quadratic tetrahedral solid element with corner nodes N1 to N4 and mid-edge
' nodes N5 to N10. The constructor computes the centroid, bounding sphere and box, face centres,
' face areas and signed volume from the corners once, and nothing refreshes them later. Point
' queries go through ComputeBarycentricCoordinates, both for containment tests and for linear
' interpolation of corner displacements and stresses. The shape-function derivatives and the
' inverse Jacobian give global gradients at four integration points. The record methods write the
' element and its loads as text lines, UpdateStresses pushes per-integration-point results onto
' mesh nodes, and renderObject builds a flat-shaded triangle mesh for display.
Imports System.IO
Imports DeepEx
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double

''' <summary>
''' Faces are numbered 0 to 3 for the corner sets {N1,N2,N3}, {N1,N2,N4}, {N1,N3,N4} and {N2,N3,N4},
''' and area, the face centres, the traction writers, TriangleNormalFace and NodesOfFace all use
''' that numbering.
''' </summary>
Public Class FEquadTetrahedral3D

    ''' <summary>
    ''' Corner nodes; Ni shows N1, N2, N3, N4 sit at natural coordinates (r,s,t) = (0,0,0), (1,0,0),
    ''' (0,1,0), (0,0,1).
    ''' </summary>
    Public N1 As FEnode3D
    Public N2 As FEnode3D
    Public N3 As FEnode3D
    Public N4 As FEnode3D
    ''' <summary>
    ''' Mid-edge nodes, read off Ni: N5 on edge N1-N2, N6 on N2-N3, N7 on N1-N3, N8 on N1-N4, N9 on
    ''' N2-N4, N10 on N3-N4. The traction writers and UpdateStresses use the same pairing.
    ''' </summary>
    Public N5 As FEnode3D
    Public N6 As FEnode3D
    Public N7 As FEnode3D
    Public N8 As FEnode3D
    Public N9 As FEnode3D
    Public N10 As FEnode3D


    ''' <summary>
    ''' Written by the one-argument recordBodyLoad; the overload taking w writes its argument and
    ''' leaves these fields unused.
    ''' </summary>
    Public wx As Double 'body load
    Public wy As Double
    Public wz As Double


    ''' <summary>
    ''' Held 0-based; record writes matId + 1.
    ''' </summary>
    Public matId As Integer


    Public eleId As Integer

    ''' <summary>
    ''' Mean of the four corners only, so mid-edge nodes never shift it.
    ''' </summary>
    Public xc As Double 'center of solid
    Public yc As Double
    Public zc As Double
    ''' <summary>
    ''' Largest distance from (xc, yc, zc) to a corner, so this sphere encloses the straight-sided
    ''' tetrahedron and IsWithin can use it as a cheap first rejection.
    ''' </summary>
    Public Rc As Double  'radius of solid
    ''' <summary>
    ''' Centroid of each face's three corners, indexed like area.
    ''' </summary>
    Public xcf(3) As Double 'centerOfFace
    Public ycf(3) As Double 'centerOfFace
    Public zcf(3) As Double 'centerOfFace
    'bounding box
    Public Xmin As Double
    ''' <summary>
    ''' The box spans the four corners only, so mid-edge nodes placed off the straight edges can lie
    ''' outside it.
    ''' </summary>
    Public Xmax As Double
    Public Ymin As Double
    Public Ymax As Double
    Public Zmin As Double
    Public Zmax As Double

    ''' <summary>
    ''' Flat triangle areas from the corner coordinates via FaceArea; the traction writers scale
    ''' loads by these values.
    ''' </summary>
    Public area(3) As Double '0 for face connected to nodes 0,1,2 ;1 for face connected to nodes 0,1,3 ;2 for face connected to nodes 0,2,3 ;3 for face connected to nodes 1,2,3 

    Public Kx As Double
    Public Ky As Double
    Public Kz As Double
    Public Ko As Double
    Public rho As Double
    ''' <summary>
    ''' Signed volume from Vol: positive for the corner order in Vol's unit example, negative if any
    ''' two corners are swapped.
    ''' </summary>
    Public Volume As Double



    Public Active() As Boolean 'not yet implemented

    ''' <summary>
    ''' One value per integration point: entry k belongs to point k of getXYZgp and getNr, which
    ''' lies nearest N2, N3, N4 for k = 0, 1, 2 and nearest N1 for k = 3. The arrays down to
    ''' lodeAngle share this layout, and UpdateStresses and InterpolateValue depend on it.
    ''' </summary>
    Public Sxx(3) As Double
    Public Syy(3) As Double
    Public Szz(3) As Double
    Public Sxy(3) As Double
    Public Syz(3) As Double
    Public Szx(3) As Double
    Public Pexc(3) As Double
    Public Psteady(3) As Double

    Public Head(3) As Double

    Public Qx(3) As Double
    Public Qy(3) As Double
    Public Qabs(3) As Double

    Public state(3) As Double
    Public FailureRatio(3) As Double
    Public lodeAngle(3) As Double
    Public StatesgraphicsObject As New List(Of GraphicsObjectInt)


    ''' <summary>
    ''' All derived geometry below uses N1 to N4 alone and is computed only here, so later changes
    ''' to node coordinates are not reflected in it.
    ''' </summary>
    Sub New(ByRef N1 As FEnode3D, ByRef N2 As FEnode3D, ByRef N3 As FEnode3D, ByRef N4 As FEnode3D, ByRef N5 As FEnode3D, ByRef N6 As FEnode3D, ByRef N7 As FEnode3D, ByRef N8 As FEnode3D, ByRef N9 As FEnode3D, ByRef N10 As FEnode3D)
        'Input: N1,..,N10 the nodes of the solid, coordinates are to be given in cartesian rectangular system xyz

        Me.N1 = N1
        Me.N2 = N2
        Me.N3 = N3
        Me.N4 = N4
        Me.N5 = N5
        Me.N6 = N6
        Me.N7 = N7
        Me.N8 = N8
        Me.N9 = N9
        Me.N10 = N10

        xc = (N1.x + N2.x + N3.x + N4.x) / 4
        yc = (N1.y + N2.y + N3.y + N4.y) / 4
        zc = (N1.z + N2.z + N3.z + N4.z) / 4

        Xmin = Math.Min(Math.Min(N1.x, N2.x), Math.Min(N3.x, N4.x))
        Ymin = Math.Min(Math.Min(N1.y, N2.y), Math.Min(N3.y, N4.y))
        Zmin = Math.Min(Math.Min(N1.z, N2.z), Math.Min(N3.z, N4.z))

        Xmax = Math.Max(Math.Max(N1.x, N2.x), Math.Max(N3.x, N4.x))
        Ymax = Math.Max(Math.Max(N1.y, N2.y), Math.Max(N3.y, N4.y))
        Zmax = Math.Max(Math.Max(N1.z, N2.z), Math.Max(N3.z, N4.z))

        xcf(0) = (N1.x + N2.x + N3.x) / 3
        ycf(0) = (N1.y + N2.y + N3.y) / 3
        zcf(0) = (N1.z + N2.z + N3.z) / 3

        xcf(1) = (N1.x + N2.x + N4.x) / 3
        ycf(1) = (N1.y + N2.y + N4.y) / 3
        zcf(1) = (N1.z + N2.z + N4.z) / 3

        xcf(2) = (N1.x + N3.x + N4.x) / 3
        ycf(2) = (N1.y + N3.y + N4.y) / 3
        zcf(2) = (N1.z + N3.z + N4.z) / 3

        xcf(3) = (N2.x + N3.x + N4.x) / 3
        ycf(3) = (N2.y + N3.y + N4.y) / 3
        zcf(3) = (N2.z + N3.z + N4.z) / 3

        'radius of solid
        Rc = Math.Sqrt(Math.Pow(xc - N1.x, 2) + Math.Pow(yc - N1.y, 2) + Math.Pow(zc - N1.z, 2))
        Rc = Math.Max(Rc, Math.Sqrt(Math.Pow(xc - N2.x, 2) + Math.Pow(yc - N2.y, 2) + Math.Pow(zc - N2.z, 2)))
        Rc = Math.Max(Rc, Math.Sqrt(Math.Pow(xc - N3.x, 2) + Math.Pow(yc - N3.y, 2) + Math.Pow(zc - N3.z, 2)))
        Rc = Math.Max(Rc, Math.Sqrt(Math.Pow(xc - N4.x, 2) + Math.Pow(yc - N4.y, 2) + Math.Pow(zc - N4.z, 2)))

        'get surface area
        area(0) = FaceArea(N1.x, N2.x, N3.x, N1.y, N2.y, N3.y, N1.z, N2.z, N3.z)
        area(1) = FaceArea(N1.x, N2.x, N4.x, N1.y, N2.y, N4.y, N1.z, N2.z, N4.z)
        area(2) = FaceArea(N1.x, N3.x, N4.x, N1.y, N3.y, N4.y, N1.z, N3.z, N4.z)
        area(3) = FaceArea(N2.x, N3.x, N4.x, N2.y, N3.y, N4.y, N2.z, N3.z, N4.z)

        'volume
        Volume = Vol()

    End Sub

    ''' <summary>
    ''' Only the ten nodes pass through the constructor, so the new element recomputes its geometry
    ''' while eleId, matId, body loads, material values and every result array start at their
    ''' defaults.
    ''' </summary>
    Function copyme() As Object


        Return New FEquadTetrahedral3D(N1.copyme, N2.copyme, N3.copyme, N4.copyme, N5.copyme, N6.copyme, N7.copyme, N8.copyme, N9.copyme, N10.copyme)


    End Function

    ''' <summary>
    ''' Returns the weights of N1, N2, N3, N4 in that order. Since they are the four partial volumes
    ''' divided by their own sum, they add to 1 whenever that sum is nonzero.
    ''' </summary>
    Function getBarycentric(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double) As Double()
        Dim alpha As Double
        Dim Beta As Double
        Dim gamma As Double
        Dim delta As Double
        Dim pt As New FEnode3D(0, xp, yp, zp, 0)
        ComputeBarycentricCoordinates(pt, alpha, Beta, gamma, delta)

        Return {alpha, Beta, gamma, delta}
    End Function


    ''' <summary>
    ''' Two-stage test: points farther than Rc + 1e-5 from the centroid are rejected without
    ''' computing volumes, and the rest go to IsPointInsideTetrahedron. This tolerance is a length,
    ''' whereas the one in the second stage is a dimensionless weight.
    ''' </summary>
    Public Function IsWithin(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Boolean
        Dim Tol = 0.00001
        If Math.Sqrt(Math.Pow(x - xc, 2) + Math.Pow(y - yc, 2) + Math.Pow(z - zc, 2)) <= Rc + Tol Then
            If IsPointInsideTetrahedron(x, y, z) Then
                Return True
            End If

        End If


        Return False

    End Function


    ''' <summary>
    ''' Inside means every barycentric weight is at least -1e-5, so points on faces, edges and
    ''' corners count, and so do points a hair outside. Only the corners are used, so a quadratic
    ''' element with offset mid-edge nodes is tested as its straight-sided tetrahedron.
    ''' </summary>
    Function IsPointInsideTetrahedron(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Boolean
        Dim alpha As Double
        Dim Beta As Double
        Dim gamma As Double
        Dim delta As Double
        Dim pt As New FEnode3D(0, x, y, z, 0)
        ComputeBarycentricCoordinates(pt, alpha, Beta, gamma, delta)
        Dim tol = 0.00001
        Return (alpha >= -0.00001 AndAlso Beta >= -tol AndAlso gamma >= -tol AndAlso delta >= -tol)
    End Function

    ''' <summary>
    ''' Each Vk is the signed volume with p standing in for one corner: V4 replaces N1, V2 replaces
    ''' N2, V3 replaces N3 and V1 replaces N4. The face orders give all four the same sign
    ''' convention, so their sum equals the signed element volume for any p. Example: p at N1 makes
    ''' AP zero in V1, V2 and V3, which gives Alpha = 1 and the other weights 0. A zero-volume
    ''' element makes total_volume zero, and the divisions yield infinities or NaN.
    ''' </summary>
    Public Sub ComputeBarycentricCoordinates(ByRef p As FEnode3D, ByRef Alpha As Double, ByRef Beta As Double, ByRef gamma As Double, ByRef Delta As Double)
        Dim V1 = ComputeVolume(N1, N2, N3, p)
        Dim V2 = ComputeVolume(N1, N3, N4, p)
        Dim V3 = ComputeVolume(N1, N4, N2, p)
        Dim V4 = ComputeVolume(N3, N2, N4, p)
        Dim total_volume = V1 + V2 + V3 + V4

        ' These weights are the ratios of the partial volumes to the total volume
        Alpha = V4 / total_volume
        Beta = V2 / total_volume
        gamma = V3 / total_volume
        Delta = V1 / total_volume

    End Sub

    ''' <summary>
    ''' One sixth of the triple product; it is zero when P lies in plane ABC and changes sign as P
    ''' crosses that plane.
    ''' </summary>
    Function ComputeVolume(A As FEnode3D, B As FEnode3D, C As FEnode3D, P As FEnode3D) As Double
        'Compute normal vector of face ABC
        Dim normal = linearalgebra3D.crossproduct3D({B.x - A.x, B.y - A.y, B.z - A.z}, {C.x - A.x, C.y - A.y, C.z - A.z})

        'Compute vector AP
        Dim vectorAP = {P.x - A.x, P.y - A.y, P.z - A.z}

        'Signed volume is 1/6 * dot product of AP and normal
        Return linearalgebra3D.dotproduct3D(normal, vectorAP) / 6.0
    End Function

    ''' <summary>
    ''' The out-parameters are passed in shifted order, so here Beta, gamma, delta and alpha hold
    ''' the weights of N1, N2, N3 and N4. Interpolation is linear in corner values only, and
    ''' mid-edge displacements never enter. ValueType 0 to 5 picks a stress component, 6 to 8 a
    ''' displacement component and 15 a displacement magnitude; any other value returns 0. Example:
    ''' at the corner centroid every weight is 0.25, so ux is the plain mean of the four corner ux
    ''' values.
    ''' </summary>
    Function InterpolateValue(ByRef ValueType As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double
        Dim alpha As Double
        Dim Beta As Double
        Dim gamma As Double
        Dim delta As Double
        Dim pt As New FEnode3D(0, x, y, z, 0)
        ComputeBarycentricCoordinates(pt, Beta, gamma, delta, alpha)
        Dim result As Double
        Select Case ValueType
            Case 6 'ux
                result = N1.ux * Beta + N2.ux * gamma + N3.ux * delta + N4.ux * alpha

            Case 7 'uy
                result = N1.uy * Beta + N2.uy * gamma + N3.uy * delta + N4.uy * alpha

            Case 8 'uz
                result = N1.uz * Beta + N2.uz * gamma + N3.uz * delta + N4.uz * alpha
            ' Interpolates each corner's displacement length, not the length of the interpolated
            ' vector. At the midpoint of N1-N2 with ux = +1 and -1 at those corners, this gives 1,
            ' while the interpolated vector has length 0.
            Case 15
                result = norm({N1.ux, N1.uy, N1.uz}) * Beta + norm({N2.ux, N2.uy, N2.uz}) * gamma + norm({N3.ux, N3.uy, N3.uz}) * delta + norm({N4.ux, N4.uy, N4.uz}) * alpha
            ' Sxx(0) to Sxx(3) take the weights of N2, N3, N4 and N1 here, as in UpdateStresses;
            ' the other stress cases follow the same pattern.
            Case 0 'sx
                result = Sxx(3) * Beta + Sxx(0) * gamma + Sxx(1) * delta + Sxx(2) * alpha
            Case 1 's_y
                result = Syy(3) * Beta + Syy(0) * gamma + Syy(1) * delta + Syy(2) * alpha
            Case 2 's_z
                result = Szz(3) * Beta + Szz(0) * gamma + Szz(1) * delta + Szz(2) * alpha
            Case 3 't xy
                result = Sxy(3) * Beta + Sxy(0) * gamma + Sxy(1) * delta + Sxy(2) * alpha
            Case 4 't zx
                result = Szx(3) * Beta + Szx(0) * gamma + Szx(1) * delta + Szx(2) * alpha
            Case 5 't yz
                result = Syz(3) * Beta + Syz(0) * gamma + Syz(1) * delta + Syz(2) * alpha
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Euclidean length of entries 0 to 2.
    ''' </summary>
    Function norm(ByRef v As Double()) As Object
        Return Math.Sqrt(Math.Pow(v(0), 2) + Math.Pow(v(1), 2) + Math.Pow(v(2), 2))
    End Function

    ''' <summary>
    ''' The same linear corner interpolation as ValueType 6 to 8 of InterpolateValue, returned as
    ''' {ux, uy, uz} in one pass. Here alpha to delta keep the unshifted N1 to N4 order.
    ''' </summary>
    Function InterpolateDisplacement3D(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double()
        Dim alpha As Double
        Dim Beta As Double
        Dim gamma As Double
        Dim delta As Double
        Dim pt As New FEnode3D(0, x, y, z, 0)
        ComputeBarycentricCoordinates(pt, alpha, Beta, gamma, delta)
        Dim result(2) As Double
        result(0) = N1.ux * alpha + N2.ux * Beta + N3.ux * gamma + N4.ux * delta
        result(1) = N1.uy * alpha + N2.uy * Beta + N3.uy * gamma + N4.uy * delta
        result(2) = N1.uz * alpha + N2.uz * Beta + N3.uz * gamma + N4.uz * delta
        Return result
    End Function



    ''' <summary>
    ''' Writes one space-separated line: the keyword, eleId, the ten node ids in N1 to N10 order,
    ''' matId as 1-based, then Kx, Ky, Kz and rho. In VB, + binds tighter than &amp;, so matId + 1
    ''' is added numerically before joining. Numbers are turned into text by VB's default
    ''' conversion, which follows the current culture.
    ''' </summary>
    Public Sub [record](ByRef outputFile As StreamWriter)
        outputFile.WriteLine("TetrahedronQuad " & eleId & " " & N1.id & " " & N2.id & " " & N3.id & " " & N4.id & " " &
                             N5.id & " " & N6.id & " " & N7.id & " " & N8.id & " " & N9.id & " " & N10.id & " " & matId + 1 & " " &
                             Kx & " " & Ky & " " & Kz & " " & rho)

    End Sub
    ''' <summary>
    ''' Writes the stored wx, wy, wz.
    ''' </summary>
    Public Sub recordBodyLoad(ByRef outputFile As StreamWriter)

        outputFile.WriteLine("BodyLoad3D " & eleId & " " & wx & " " & wy & " " & wz)


    End Sub
    ''' <summary>
    ''' Writes w(0) to w(2) instead of the stored fields, which it leaves unchanged; w needs at
    ''' least three entries.
    ''' </summary>
    Public Sub recordBodyLoad(ByRef outputFile As StreamWriter, ByRef w As Double())

        outputFile.WriteLine("BodyLoad3D " & eleId & " " & w(0) & " " & w(1) & " " & w(2))


    End Sub

    ''' <summary>
    ''' A uniform traction on one face becomes three point loads, one on each mid-edge node of that
    ''' face, each equal to traction times face area / 3. Corner nodes get none, and the three
    ''' shares add up to the full resultant. Example: qz = -9 on a face of area 2 writes -6 at each
    ''' node, -18 in total. A faceid outside 0 to 3 writes nothing.
    ''' </summary>
    Public Sub recordTractionLoad(ByRef outputFile As StreamWriter, ByRef faceid As Integer, ByRef qx As Double, ByRef qy As Double, ByRef qz As Double)

        'Parameters:
        'faceid: integer, index of face
        'qx:traction load in the direction of x
        'qy:traction load in the direction of y
        'qz:traction load in the direction of z

        If faceid = 0 Then
            outputFile.WriteLine("pointload " & N5.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
            outputFile.WriteLine("pointload " & N6.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
            outputFile.WriteLine("pointload " & N7.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
        ElseIf faceid = 1 Then
            outputFile.WriteLine("pointload " & N5.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
            outputFile.WriteLine("pointload " & N8.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
            outputFile.WriteLine("pointload " & N9.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)

        ElseIf faceid = 2 Then
            outputFile.WriteLine("pointload " & N7.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
            outputFile.WriteLine("pointload " & N8.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
            outputFile.WriteLine("pointload " & N10.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
        ElseIf faceid = 3 Then
            outputFile.WriteLine("pointload " & N6.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
            outputFile.WriteLine("pointload " & N9.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
            outputFile.WriteLine("pointload " & N10.id & " " & qx * area(faceid) / 3 & " " & qy * area(faceid) / 3 & " " & qz * area(faceid) / 3)
        End If

    End Sub

    ''' <summary>
    ''' Draws one red arrow at each mid-edge node of the face, the same nodes recordTractionLoad
    ''' loads. Each arrow's direction is the nodal share q times area / 3, and its length argument
    ''' is scale_Trap times Q. graphicObjects3D is late-bound, so only its Add method is used.
    ''' </summary>
    Public Sub AddGraphicsTractionLoad(ByRef graphicObjects3D As Object, ByRef faceid As Integer, ByRef qx As Double, ByRef qy As Double, ByRef qz As Double, ByRef arrow_t As Double, ByRef scale_Trap As Double)
        'Parameters:
        'faceid: integer, index of face
        'qx:traction load in the direction of x
        'qy:traction load in the direction of y
        'qz:traction load in the direction of z
        Dim G1 As New GraphicsObjectInt, G2 As New GraphicsObjectInt, G3 As New GraphicsObjectInt
        ' Q is the magnitude of one nodal share, then multiplied by 20: |q| = 5 on area 3 gives 5,
        ' then 100. area is indexed before faceid is checked, so a faceid outside 0 to 3 throws
        ' here instead of drawing nothing.
        Dim Q = Math.Sqrt(Math.Pow(qx, 2) + Math.Pow(qy, 2) + Math.Pow(qz, 2)) * area(faceid) / 3
        Q = Q * 20
        If faceid = 0 Then

            G1.createArrow({N5.x, N5.y, N5.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G1)

            G2.createArrow({N6.x, N6.y, N6.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G2)

            G3.createArrow({N7.x, N7.y, N7.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G3)
        ElseIf faceid = 1 Then

            G1.createArrow({N5.x, N5.y, N5.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G1)

            G2.createArrow({N8.x, N8.y, N8.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G2)

            G3.createArrow({N9.x, N9.y, N9.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G3)

        ElseIf faceid = 2 Then

            G1.createArrow({N7.x, N7.y, N7.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G1)

            G2.createArrow({N8.x, N8.y, N8.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G2)

            G3.createArrow({N10.x, N10.y, N10.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G3)
        ElseIf faceid = 3 Then

            G1.createArrow({N6.x, N6.y, N6.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G1)

            G2.createArrow({N9.x, N9.y, N9.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G2)

            G3.createArrow({N10.x, N10.y, N10.z}, {qx * area(faceid) / 3, qy * area(faceid) / 3, qz * area(faceid) / 3}, arrow_t, scale_Trap * Q, Color.Red)
            graphicObjects3D.Add(G3)
        End If


    End Sub

    ''' <summary>
    ''' For varying traction, each field's getEquivalentNodalForce fills a six-entry array for the
    ''' face's three corners followed by three mid-edge nodes, in the order they are passed. nodesId
    ''' lists the same nodes in the same order, so line i pairs node i with fx(i), fy(i) and fz(i).
    ''' The x, y and z components are computed independently, and a faceid outside 0 to 3 writes
    ''' nothing.
    ''' </summary>
    Public Sub recordTractionLoad_NC(ByRef outputFile As StreamWriter, ByRef faceid As Integer, ByRef qx As FEpressureField3D, ByRef qy As FEpressureField3D, ByRef qz As FEpressureField3D)
        'NC: non constant traction
        'Parameters:
        'faceid: integer, index of face
        'qx:traction load in the direction of x
        'qy:traction load in the direction of y
        'qz:traction load in the direction of z


        Dim fx(5) As Double
        Dim fy(5) As Double
        Dim fz(5) As Double


        If faceid = 0 Then
            Dim nodesId() As Double = {N1.id, N2.id, N3.id, N5.id, N6.id, N7.id}
            qx.getEquivalentNodalForce(N1, N2, N3, N5, N6, N7, fx, area(faceid))
            qy.getEquivalentNodalForce(N1, N2, N3, N5, N6, N7, fy, area(faceid))
            qz.getEquivalentNodalForce(N1, N2, N3, N5, N6, N7, fz, area(faceid))

            For i = 0 To 5
                outputFile.WriteLine("pointload " & nodesId(i) & " " & fx(i) & " " & fy(i) & " " & fz(i))
            Next

        ElseIf faceid = 1 Then

            Dim nodesId() As Double = {N1.id, N2.id, N4.id, N5.id, N8.id, N9.id}
            qx.getEquivalentNodalForce(N1, N2, N4, N5, N8, N9, fx, area(faceid))
            qy.getEquivalentNodalForce(N1, N2, N4, N5, N8, N9, fy, area(faceid))
            qz.getEquivalentNodalForce(N1, N2, N4, N5, N8, N9, fz, area(faceid))

            For i = 0 To 5
                outputFile.WriteLine("pointload " & nodesId(i) & " " & fx(i) & " " & fy(i) & " " & fz(i))
            Next
        ElseIf faceid = 2 Then
            Dim nodesId() As Double = {N1.id, N3.id, N4.id, N7.id, N8.id, N10.id}
            qx.getEquivalentNodalForce(N1, N3, N4, N7, N8, N10, fx, area(faceid))
            qy.getEquivalentNodalForce(N1, N3, N4, N7, N8, N10, fy, area(faceid))
            qz.getEquivalentNodalForce(N1, N3, N4, N7, N8, N10, fz, area(faceid))

            For i = 0 To 5
                outputFile.WriteLine("pointload " & nodesId(i) & " " & fx(i) & " " & fy(i) & " " & fz(i))
            Next
        ElseIf faceid = 3 Then
            Dim nodesId() As Double = {N2.id, N3.id, N4.id, N6.id, N9.id, N10.id}
            qx.getEquivalentNodalForce(N2, N3, N4, N6, N9, N10, fx, area(faceid))
            qy.getEquivalentNodalForce(N2, N3, N4, N6, N9, N10, fy, area(faceid))
            qz.getEquivalentNodalForce(N2, N3, N4, N6, N9, N10, fz, area(faceid))

            For i = 0 To 5
                outputFile.WriteLine("pointload " & nodesId(i) & " " & fx(i) & " " & fy(i) & " " & fz(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each det3 is twice the signed area of the triangle projected onto the xy, yz or zx plane.
    ''' These are the components of the cross product of two edges, so half the root of their
    ''' squares is the true area. Example: (0,0,0), (1,0,0), (0,1,0) give 1, 0 and 0, hence area
    ''' 0.5. The arguments are the three x values, then the three y values, then the three z values.
    ''' </summary>
    Function FaceArea(ByRef x1 As Double, ByRef x2 As Double, ByRef x3 As Double, ByRef y1 As Double, ByRef y2 As Double, ByRef y3 As Double, ByRef z1 As Double, ByRef z2 As Double, ByRef z3 As Double)

        Dim m1(,) = {{x1, y1, 1}, {x2, y2, 1}, {x3, y3, 1}}
        Dim m2(,) = {{y1, z1, 1}, {y2, z2, 1}, {y3, z3, 1}}
        Dim m3(,) = {{z1, x1, 1}, {z2, x2, 1}, {z3, x3, 1}}
        Return 0.5 * Math.Sqrt(det3(m1) ^ 2 + det3(m2) ^ 2 + det3(m3) ^ 2)
    End Function
    ''' <summary>
    ''' With rows [1, x, y, z], the determinant equals (N2-N1) x (N3-N1) . (N4-N1), so dividing by 6
    ''' gives the signed volume. Example: N1 at the origin and N2, N3, N4 at the unit points on the
    ''' x, y and z axes give 1/6.
    ''' </summary>
    Function Vol()
        Dim M(,) = {{1, N1.x, N1.y, N1.z}, {1, N2.x, N2.y, N2.z}, {1, N3.x, N3.y, N3.z}, {1, N4.x, N4.y, N4.z}}
        Return det4(M) / 6
    End Function


    ''' <summary>
    ''' Closed-form 4x4 determinant: a1 to a9 name the upper-left 3x3 block, b2 to b4 the last row,
    ''' b5 to b7 the last column and b1 the corner. For Vol's unit-corner matrix it returns 1.
    ''' </summary>
    Function det4(ByRef A(,) As Double)
        Dim a1 = A(0, 0)
        Dim a2 = A(1, 1)
        Dim a3 = A(2, 2)
        Dim a4 = A(0, 1)
        Dim a5 = A(1, 0)
        Dim a6 = A(0, 2)
        Dim a7 = A(2, 0)
        Dim a8 = A(1, 2)
        Dim a9 = A(2, 1)
        Dim b1 = A(3, 3)
        Dim b2 = A(3, 0)
        Dim b3 = A(3, 1)
        Dim b4 = A(3, 2)
        Dim b5 = A(0, 3)
        Dim b6 = A(1, 3)
        Dim b7 = A(2, 3)
        Return a7 * a4 * (a8 * b1 - b4 * b6) - a3 * a4 * (a5 * b1 - b2 * b6) + b7 * a4 * (a5 * b4 - b2 * a8) + a1 * a2 * (a3 * b1 - b4 * b7) + -a7 * a2 * (a6 * b1 - b4 * b5) + b2 * a2 * (a6 * b7 - a3 * b5) + -a1 * a9 * (a8 * b1 - b4 * b6) + a6 * a9 * (a5 * b1 - b2 * b6) + -b5 * a9 * (a5 * b4 - b2 * a8) + a1 * b3 * (a8 * b7 - a3 * b6) + -a5 * b3 * (a6 * b7 - a3 * b5) + a7 * b3 * (a6 * b6 - a8 * b5)
    End Function
    ''' <summary>
    ''' Cofactor expansion down the middle column A(0,1), A(1,1), A(2,1); it gives the same
    ''' determinant as det3x3.
    ''' </summary>
    Function det3(ByRef A(,) As Double)
        '0-2 
        '3-5
        '6-8
        Dim a1 = A(0, 0)
        Dim a2 = A(1, 1)
        Dim a3 = A(2, 2)
        Dim a4 = A(0, 1)
        Dim a5 = A(1, 0)
        Dim a6 = A(0, 2)
        Dim a7 = A(2, 0)
        Dim a8 = A(1, 2)
        Dim a9 = A(2, 1)
        Return -a4 * (a5 * a3 - a7 * a8) + -a9 * (a1 * a8 - a5 * a6) + a2 * (a1 * a3 - a7 * a6)
    End Function

    ''' <summary>
    ''' Maps integration point i to global coordinates through all ten shape functions, so, unlike
    ''' in the barycentric helpers, mid-edge node positions matter here. Since 0.5854102 + 3 x
    ''' 0.1381966 = 1, at point 3 the implied fourth weight 1 - r - s - t takes the large value,
    ''' which places that point nearest N1. Points 0, 1 and 2 lie nearest N2, N3 and N4. An i
    ''' outside 0 to 3 leaves r = s = t = 0 and returns N1's position.
    ''' </summary>
    Public Sub getXYZgp(ByRef i As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double)
        Dim r As Double
        Dim s As Double
        Dim t As Double
        If i = 0 Then
            r = 0.5854102
            s = 0.1381966
            t = 0.1381966
        ElseIf i = 1 Then
            r = 0.1381966
            s = 0.5854102
            t = 0.1381966
        ElseIf i = 2 Then
            r = 0.1381966
            s = 0.1381966
            t = 0.5854102
        ElseIf i = 3 Then
            r = 0.1381966
            s = 0.1381966
            t = 0.1381966
        End If

        Dim ax() As Double = {N1.x, N2.x, N3.x, N4.x, N5.x, N6.x, N7.x, N8.x, N9.x, N10.x}
        Dim ay() As Double = {N1.y, N2.y, N3.y, N4.y, N5.y, N6.y, N7.y, N8.y, N9.y, N10.y}
        Dim az() As Double = {N1.z, N2.z, N3.z, N4.z, N5.z, N6.z, N7.z, N8.z, N9.z, N10.z}

        Dim xp As Double
        Dim yp As Double
        Dim zp As Double
        ' j runs from 1 to 10 because Ni is 1-based, while the coordinate arrays are 0-based.
        For j = 1 To 10
            xp = xp + Ni(j, r, s, t) * ax(j - 1)
            yp = yp + Ni(j, r, s, t) * ay(j - 1)
            zp = zp + Ni(j, r, s, t) * az(j - 1)
        Next

        x = xp
        y = yp
        z = zp
    End Sub
    ''' <summary>
    ''' Quadratic shape functions in natural coordinates, 1-based: i = 1 to 4 are corners and 5 to
    ''' 10 are mid-edges, paired as noted at N5. Each is 1 at its own node and 0 at the other nine,
    ''' and an i outside 1 to 10 gives 0. Example: at the midpoint of edge N1-N2 (r = 0.5, s = t =
    ''' 0), N1 = 1 - 1.5 + 0.5 = 0, N2 = 0.5 - 0.5 = 0 and N5 = 4 x (0.5 - 0.25) = 1.
    ''' </summary>
    Public Function Ni(ByRef i As Integer, ByRef r As Double, ByRef s As Double, ByRef t As Double) As Double
        'i shape function
        'r,s,t natural coordinates
        Dim N As Double

        If i = 1 Then
            ' The bracket equals (r + s + t)^2, so with L = 1 - r - s - t this is L(2L - 1), the
            ' same form as N2 to N4.
            N = 1 - 3 * (r + s + t) + 2 * (r ^ 2 + s ^ 2 + t ^ 2 + 2 * r * s + 2 * r * t + 2 * s * t)


        ElseIf i = 2 Then
            N = 2 * r ^ 2 - r


        ElseIf i = 3 Then
            N = 2 * s ^ 2 - s

        ElseIf i = 4 Then
            N = 2 * t ^ 2 - t

        ElseIf i = 5 Then
            N = 4 * (r - r ^ 2 - r * s - r * t)

        ElseIf i = 6 Then
            N = 4 * r * s

        ElseIf i = 7 Then
            N = 4 * (s - s ^ 2 - r * s - t * s)

        ElseIf i = 8 Then
            N = 4 * (t - t ^ 2 - r * t - s * t)

        ElseIf i = 9 Then
            N = 4 * r * t

        ElseIf i = 10 Then
            N = 4 * s * t

        Else

            N = 0

        End If
        Return N
    End Function

    ''' <summary>
    ''' Derivatives of the ten shape functions with respect to r at integration point iGP, with
    ''' entry j - 1 for node Nj (0-based, unlike Ni). Each entry is the exact r-derivative of the
    ''' matching Ni line, and the ten add to 0 at any point because the shape functions sum to 1. An
    ''' iGP outside 0 to 3 evaluates at r = s = t = 0.
    ''' </summary>
    Function getNr(ByRef iGP As Double) As DenseVector
        Dim r As Double
        Dim s As Double
        Dim t As Double
        Dim Nr(9) As Double
        If iGP = 0 Then
            r = 0.5854102
            s = 0.1381966
            t = 0.1381966
        ElseIf iGP = 1 Then
            r = 0.1381966
            s = 0.5854102
            t = 0.1381966
        ElseIf iGP = 2 Then
            r = 0.1381966
            s = 0.1381966
            t = 0.5854102
        ElseIf iGP = 3 Then
            r = 0.1381966
            s = 0.1381966
            t = 0.1381966
        End If


        ' Derivative of 1 - 3(r + s + t) + 2(r + s + t)^2 with respect to r.
        Nr(0) = -3 + 2 * (2 * r + 2 * s + 2 * t)
        Nr(1) = 4 * r - 1
        Nr(2) = 0
        Nr(3) = 0
        Nr(4) = 4 * (1 - 2 * r - s - t)
        Nr(5) = 4 * s
        Nr(6) = -4 * s
        Nr(7) = -4 * t
        Nr(8) = 4 * t
        Nr(9) = 0
        Return New DenseVector(Nr)
    End Function


    ''' <summary>
    ''' The same layout as getNr for d/ds: N3 takes the 4s - 1 term, and N9, which contains no s,
    ''' gives 0.
    ''' </summary>
    Function getNs(ByRef iGP As Double) As DenseVector
        Dim r As Double
        Dim s As Double
        Dim t As Double
        Dim Ns(9) As Double
        If iGP = 0 Then
            r = 0.5854102
            s = 0.1381966
            t = 0.1381966
        ElseIf iGP = 1 Then
            r = 0.1381966
            s = 0.5854102
            t = 0.1381966
        ElseIf iGP = 2 Then
            r = 0.1381966
            s = 0.1381966
            t = 0.5854102
        ElseIf iGP = 3 Then
            r = 0.1381966
            s = 0.1381966
            t = 0.1381966
        End If


        Ns(0) = -3 + 2 * (2 * r + 2 * s + 2 * t)
        Ns(1) = 0
        Ns(2) = 4 * s - 1
        Ns(3) = 0
        Ns(4) = -4 * r
        Ns(5) = 4 * r
        Ns(6) = 4 * (1 - 2 * s - r - t)
        Ns(7) = -4 * t
        Ns(8) = 0
        Ns(9) = 4 * t

        Return New DenseVector(Ns)

    End Function

    ''' <summary>
    ''' The same for d/dt: N4 takes 4t - 1, and N6 gives 0.
    ''' </summary>
    Function getNt(ByRef iGP As Double) As DenseVector
        Dim r As Double
        Dim s As Double
        Dim t As Double
        Dim Nt(9) As Double
        If iGP = 0 Then
            r = 0.5854102
            s = 0.1381966
            t = 0.1381966
        ElseIf iGP = 1 Then
            r = 0.1381966
            s = 0.5854102
            t = 0.1381966
        ElseIf iGP = 2 Then
            r = 0.1381966
            s = 0.1381966
            t = 0.5854102
        ElseIf iGP = 3 Then
            r = 0.1381966
            s = 0.1381966
            t = 0.1381966
        End If


        Nt(0) = -3 + 2 * (2 * r + 2 * s + 2 * t)
        Nt(1) = 0
        Nt(2) = 0
        Nt(3) = 4 * t - 1
        Nt(4) = -4 * r
        Nt(5) = 0
        Nt(6) = -4 * s
        Nt(7) = 4 * (1 - 2 * t - r - s)
        Nt(8) = 4 * r
        Nt(9) = 4 * s

        Return New DenseVector(Nt)

    End Function

    ''' <summary>
    ''' Global x-derivative of the shape function of 0-based node i at integration point iGP, by the
    ''' chain rule: dN/dx = Jinv(0,0) dN/dr + Jinv(0,1) dN/ds + Jinv(0,2) dN/dt. Each call rebuilds
    ''' all three derivative vectors and the Jacobian.
    ''' </summary>
    Function getNx(ByRef i As Integer, ByRef iGP As Integer)
        Dim Nr = getNr(iGP)(i)
        Dim Ns = getNs(iGP)(i)
        Dim Nt = getNt(iGP)(i)

        Dim Jinv(,) As Double = getJinv(iGP)
        Return Nr * Jinv(0, 0) + Ns * Jinv(0, 1) + Nt * Jinv(0, 2)

    End Function

    ''' <summary>
    ''' Row 1 of the inverse Jacobian gives the y-derivative; otherwise as getNx.
    ''' </summary>
    Function getNy(ByRef i As Integer, ByRef iGP As Integer)
        Dim Nr = getNr(iGP)(i)
        Dim Ns = getNs(iGP)(i)
        Dim Nt = getNt(iGP)(i)

        Dim Jinv(,) As Double = getJinv(iGP)
        Return Nr * Jinv(1, 0) + Ns * Jinv(1, 1) + Nt * Jinv(1, 2)

    End Function
    ''' <summary>
    ''' Row 2 gives the z-derivative.
    ''' </summary>
    Function getNz(ByRef i As Integer, ByRef iGP As Integer)
        Dim Nr = getNr(iGP)(i)
        Dim Ns = getNs(iGP)(i)
        Dim Nt = getNt(iGP)(i)

        Dim Jinv(,) As Double = getJinv(iGP)
        Return Nr * Jinv(2, 0) + Ns * Jinv(2, 1) + Nt * Jinv(2, 2)

    End Function
    ''' <summary>
    ''' Jacobian entry (a, b) is the derivative of global coordinate b (x, y, z) with respect to
    ''' natural coordinate a (r, s, t), taken as the dot product of a derivative vector with all ten
    ''' nodal coordinates. For the unit-corner tetrahedron with mid-edge nodes at edge midpoints, J
    ''' and its inverse are the identity; for example, J(0,0) = (4r - 1) + 0.5 x [4(1 - 2r - s - t)
    ''' + 4s + 4t] = 1.
    ''' </summary>
    Function getJinv(ByRef iGP As Integer)
        Dim xs As New DenseVector({N1.x, N2.x, N3.x, N4.x, N5.x, N6.x, N7.x, N8.x, N9.x, N10.x})
        Dim ys As New DenseVector({N1.y, N2.y, N3.y, N4.y, N5.y, N6.y, N7.y, N8.y, N9.y, N10.y})
        Dim zs As New DenseVector({N1.z, N2.z, N3.z, N4.z, N5.z, N6.z, N7.z, N8.z, N9.z, N10.z})
        Dim Jacobian(2, 2) As Double
        Dim dNr = getNr(iGP)
        Dim dNs = getNs(iGP)
        Dim dNt = getNt(iGP)
        Jacobian(0, 0) = dNr.DotProduct(xs)
        Jacobian(0, 1) = dNr.DotProduct(ys)
        Jacobian(0, 2) = dNr.DotProduct(zs)

        Jacobian(1, 0) = dNs.DotProduct(xs)
        Jacobian(1, 1) = dNs.DotProduct(ys)
        Jacobian(1, 2) = dNs.DotProduct(zs)

        Jacobian(2, 0) = dNt.DotProduct(xs)
        Jacobian(2, 1) = dNt.DotProduct(ys)
        Jacobian(2, 2) = dNt.DotProduct(zs)

        Return inv3x3(Jacobian)
    End Function
    ''' <summary>
    ''' First-row cofactor expansion; inv3x3 divides by it.
    ''' </summary>
    Function det3x3(ByRef A(,) As Double)
        Return A(0, 0) * (A(1, 1) * A(2, 2) - A(1, 2) * A(2, 1)) - A(0, 1) * (A(1, 0) * A(2, 2) - A(1, 2) * A(2, 0)) + A(0, 2) * (A(1, 0) * A(2, 1) - A(1, 1) * A(2, 0))
    End Function
    ''' <summary>
    ''' Inverse as the adjugate over the determinant. A singular Jacobian, such as from a flattened
    ''' element, gives infinities or NaN rather than an exception, because Double division by zero
    ''' does not throw.
    ''' </summary>
    Function inv3x3(ByRef A(,) As Double) As Double(,)
        Dim inv(2, 2) As Double
        Dim det As Double = det3x3(A)


        inv(0, 0) = (A(1, 1) * A(2, 2) - A(1, 2) * A(2, 1)) / det
        inv(0, 1) = -(A(0, 1) * A(2, 2) - A(0, 2) * A(2, 1)) / det
        inv(0, 2) = (A(0, 1) * A(1, 2) - A(1, 1) * A(0, 2)) / det
        inv(1, 0) = -(A(1, 0) * A(2, 2) - A(2, 0) * A(1, 2)) / det
        inv(1, 1) = (A(0, 0) * A(2, 2) - A(0, 2) * A(2, 0)) / det
        inv(1, 2) = -(A(0, 0) * A(1, 2) - A(0, 2) * A(1, 0)) / det
        inv(2, 0) = (A(1, 0) * A(2, 1) - A(2, 0) * A(1, 1)) / det
        inv(2, 1) = -(A(0, 0) * A(2, 1) - A(2, 0) * A(0, 1)) / det
        inv(2, 2) = (A(0, 0) * A(1, 1) - A(1, 0) * A(0, 1)) / det
        Return inv

    End Function

    ''' <summary>
    ''' Adds this element's integration-point results onto its nodes in SoilmeshResults, whose
    ''' arrays are indexed by node id - 1. Entry k of each four-value array goes straight to the
    ''' corner nearest integration point k (N2, N3, N4, N1 for k = 0 to 3). Each mid-edge node gets
    ''' the mean of its two corners; for example, N5 on edge N1-N2 gets (S(3) + S(0)) / 2. Values
    ''' are only summed, and index is raised once per node, which gives the count a node's totals
    ''' can be divided by.
    ''' </summary>
    Friend Sub UpdateStresses(ByRef SoilmeshResults As soilMediumResults3D, ByRef index() As Integer, ByRef updateSteadyWater As Boolean)


        SoilmeshResults.sxx(N2.id - 1) += Sxx(0)
        SoilmeshResults.sxx(N3.id - 1) += Sxx(1)
        SoilmeshResults.sxx(N4.id - 1) += Sxx(2)
        SoilmeshResults.sxx(N1.id - 1) += Sxx(3)

        SoilmeshResults.sxx(N5.id - 1) += (Sxx(3) + Sxx(0)) / 2
        SoilmeshResults.sxx(N6.id - 1) += (Sxx(1) + Sxx(0)) / 2
        SoilmeshResults.sxx(N7.id - 1) += (Sxx(3) + Sxx(1)) / 2
        SoilmeshResults.sxx(N8.id - 1) += (Sxx(3) + Sxx(2)) / 2
        SoilmeshResults.sxx(N9.id - 1) += (Sxx(0) + Sxx(2)) / 2
        SoilmeshResults.sxx(N10.id - 1) += (Sxx(1) + Sxx(2)) / 2
        '-------------------------------------------------------
        SoilmeshResults.syy(N2.id - 1) += Syy(0)
        SoilmeshResults.syy(N3.id - 1) += Syy(1)
        SoilmeshResults.syy(N4.id - 1) += Syy(2)
        SoilmeshResults.syy(N1.id - 1) += Syy(3)

        SoilmeshResults.syy(N5.id - 1) += (Syy(3) + Syy(0)) / 2
        SoilmeshResults.syy(N6.id - 1) += (Syy(1) + Syy(0)) / 2
        SoilmeshResults.syy(N7.id - 1) += (Syy(3) + Syy(1)) / 2
        SoilmeshResults.syy(N8.id - 1) += (Syy(3) + Syy(2)) / 2
        SoilmeshResults.syy(N9.id - 1) += (Syy(0) + Syy(2)) / 2
        SoilmeshResults.syy(N10.id - 1) += (Syy(1) + Syy(2)) / 2
        '-------------------------------------------------
        SoilmeshResults.szz(N2.id - 1) += Szz(0)
        SoilmeshResults.szz(N3.id - 1) += Szz(1)
        SoilmeshResults.szz(N4.id - 1) += Szz(2)
        SoilmeshResults.szz(N1.id - 1) += Szz(3)

        SoilmeshResults.szz(N5.id - 1) += (Szz(3) + Szz(0)) / 2
        SoilmeshResults.szz(N6.id - 1) += (Szz(1) + Szz(0)) / 2
        SoilmeshResults.szz(N7.id - 1) += (Szz(3) + Szz(1)) / 2
        SoilmeshResults.szz(N8.id - 1) += (Szz(3) + Szz(2)) / 2
        SoilmeshResults.szz(N9.id - 1) += (Szz(0) + Szz(2)) / 2
        SoilmeshResults.szz(N10.id - 1) += (Szz(1) + Szz(2)) / 2
        '------------------------------------------------
        SoilmeshResults.txy(N2.id - 1) += Sxy(0)
        SoilmeshResults.txy(N3.id - 1) += Sxy(1)
        SoilmeshResults.txy(N4.id - 1) += Sxy(2)
        SoilmeshResults.txy(N1.id - 1) += Sxy(3)

        SoilmeshResults.txy(N5.id - 1) += (Sxy(3) + Sxy(0)) / 2
        SoilmeshResults.txy(N6.id - 1) += (Sxy(1) + Sxy(0)) / 2
        SoilmeshResults.txy(N7.id - 1) += (Sxy(3) + Sxy(1)) / 2
        SoilmeshResults.txy(N8.id - 1) += (Sxy(3) + Sxy(2)) / 2
        SoilmeshResults.txy(N9.id - 1) += (Sxy(0) + Sxy(2)) / 2
        SoilmeshResults.txy(N10.id - 1) += (Sxy(1) + Sxy(2)) / 2
        '------------------------------------------------
        SoilmeshResults.txz(N2.id - 1) += Szx(0)
        SoilmeshResults.txz(N3.id - 1) += Szx(1)
        SoilmeshResults.txz(N4.id - 1) += Szx(2)
        SoilmeshResults.txz(N1.id - 1) += Szx(3)

        SoilmeshResults.txz(N5.id - 1) += (Szx(3) + Szx(0)) / 2
        SoilmeshResults.txz(N6.id - 1) += (Szx(1) + Szx(0)) / 2
        SoilmeshResults.txz(N7.id - 1) += (Szx(3) + Szx(1)) / 2
        SoilmeshResults.txz(N8.id - 1) += (Szx(3) + Szx(2)) / 2
        SoilmeshResults.txz(N9.id - 1) += (Szx(0) + Szx(2)) / 2
        SoilmeshResults.txz(N10.id - 1) += (Szx(1) + Szx(2)) / 2
        '------------------------------------------------
        SoilmeshResults.tyz(N2.id - 1) += Syz(0)
        SoilmeshResults.tyz(N3.id - 1) += Syz(1)
        SoilmeshResults.tyz(N4.id - 1) += Syz(2)
        SoilmeshResults.tyz(N1.id - 1) += Syz(3)

        SoilmeshResults.tyz(N5.id - 1) += (Syz(3) + Syz(0)) / 2
        SoilmeshResults.tyz(N6.id - 1) += (Syz(1) + Syz(0)) / 2
        SoilmeshResults.tyz(N7.id - 1) += (Syz(3) + Syz(1)) / 2
        SoilmeshResults.tyz(N8.id - 1) += (Syz(3) + Syz(2)) / 2
        SoilmeshResults.tyz(N9.id - 1) += (Syz(0) + Syz(2)) / 2
        SoilmeshResults.tyz(N10.id - 1) += (Syz(1) + Syz(2)) / 2
        '------------------------------------------------
        SoilmeshResults.Pexcess(N2.id - 1) += Pexc(0)
        SoilmeshResults.Pexcess(N3.id - 1) += Pexc(1)
        SoilmeshResults.Pexcess(N4.id - 1) += Pexc(2)
        SoilmeshResults.Pexcess(N1.id - 1) += Pexc(3)

        SoilmeshResults.Pexcess(N5.id - 1) += (Pexc(3) + Pexc(0)) / 2
        SoilmeshResults.Pexcess(N6.id - 1) += (Pexc(1) + Pexc(0)) / 2
        SoilmeshResults.Pexcess(N7.id - 1) += (Pexc(3) + Pexc(1)) / 2
        SoilmeshResults.Pexcess(N8.id - 1) += (Pexc(3) + Pexc(2)) / 2
        SoilmeshResults.Pexcess(N9.id - 1) += (Pexc(0) + Pexc(2)) / 2
        SoilmeshResults.Pexcess(N10.id - 1) += (Pexc(1) + Pexc(2)) / 2

        ' Head and Psteadystate are added only when updateSteadyWater is True; index is
        ' incremented either way.
        If updateSteadyWater = True Then
            SoilmeshResults.Head(N2.id - 1) += Head(0)
            SoilmeshResults.Head(N3.id - 1) += Head(1)
            SoilmeshResults.Head(N4.id - 1) += Head(2)
            SoilmeshResults.Head(N1.id - 1) += Head(3)

            SoilmeshResults.Head(N5.id - 1) += (Head(3) + Head(0)) / 2
            SoilmeshResults.Head(N6.id - 1) += (Head(1) + Head(0)) / 2
            SoilmeshResults.Head(N7.id - 1) += (Head(3) + Head(1)) / 2
            SoilmeshResults.Head(N8.id - 1) += (Head(3) + Head(2)) / 2
            SoilmeshResults.Head(N9.id - 1) += (Head(0) + Head(2)) / 2
            SoilmeshResults.Head(N10.id - 1) += (Head(1) + Head(2)) / 2
            '----------- for steady state
            SoilmeshResults.Psteadystate(N2.id - 1) += Psteady(0)
            SoilmeshResults.Psteadystate(N3.id - 1) += Psteady(1)
            SoilmeshResults.Psteadystate(N4.id - 1) += Psteady(2)
            SoilmeshResults.Psteadystate(N1.id - 1) += Psteady(3)

            SoilmeshResults.Psteadystate(N5.id - 1) += (Psteady(3) + Psteady(0)) / 2
            SoilmeshResults.Psteadystate(N6.id - 1) += (Psteady(1) + Psteady(0)) / 2
            SoilmeshResults.Psteadystate(N7.id - 1) += (Psteady(3) + Psteady(1)) / 2
            SoilmeshResults.Psteadystate(N8.id - 1) += (Psteady(3) + Psteady(2)) / 2
            SoilmeshResults.Psteadystate(N9.id - 1) += (Psteady(0) + Psteady(2)) / 2
            SoilmeshResults.Psteadystate(N10.id - 1) += (Psteady(1) + Psteady(2)) / 2
        End If


        '--- flow
        SoilmeshResults.qx(N2.id - 1) += Qx(0)
        SoilmeshResults.qx(N3.id - 1) += Qx(1)
        SoilmeshResults.qx(N4.id - 1) += Qx(2)
        SoilmeshResults.qx(N1.id - 1) += Qx(3)

        SoilmeshResults.qx(N5.id - 1) += (Qx(3) + Qx(0)) / 2
        SoilmeshResults.qx(N6.id - 1) += (Qx(1) + Qx(0)) / 2
        SoilmeshResults.qx(N7.id - 1) += (Qx(3) + Qx(1)) / 2
        SoilmeshResults.qx(N8.id - 1) += (Qx(3) + Qx(2)) / 2
        SoilmeshResults.qx(N9.id - 1) += (Qx(0) + Qx(2)) / 2
        SoilmeshResults.qx(N10.id - 1) += (Qx(1) + Qx(2)) / 2
        '------------------------------------------------
        SoilmeshResults.qy(N2.id - 1) += Qy(0)
        SoilmeshResults.qy(N3.id - 1) += Qy(1)
        SoilmeshResults.qy(N4.id - 1) += Qy(2)
        SoilmeshResults.qy(N1.id - 1) += Qy(3)

        SoilmeshResults.qy(N5.id - 1) += (Qy(3) + Qy(0)) / 2
        SoilmeshResults.qy(N6.id - 1) += (Qy(1) + Qy(0)) / 2
        SoilmeshResults.qy(N7.id - 1) += (Qy(3) + Qy(1)) / 2
        SoilmeshResults.qy(N8.id - 1) += (Qy(3) + Qy(2)) / 2
        SoilmeshResults.qy(N9.id - 1) += (Qy(0) + Qy(2)) / 2
        SoilmeshResults.qy(N10.id - 1) += (Qy(1) + Qy(2)) / 2
        '---------------------------------
        SoilmeshResults.qabs(N2.id - 1) += Qabs(0)
        SoilmeshResults.qabs(N3.id - 1) += Qabs(1)
        SoilmeshResults.qabs(N4.id - 1) += Qabs(2)
        SoilmeshResults.qabs(N1.id - 1) += Qabs(3)

        SoilmeshResults.qabs(N5.id - 1) += (Qabs(3) + Qabs(0)) / 2
        SoilmeshResults.qabs(N6.id - 1) += (Qabs(1) + Qabs(0)) / 2
        SoilmeshResults.qabs(N7.id - 1) += (Qabs(3) + Qabs(1)) / 2
        SoilmeshResults.qabs(N8.id - 1) += (Qabs(3) + Qabs(2)) / 2
        SoilmeshResults.qabs(N9.id - 1) += (Qabs(0) + Qabs(2)) / 2
        SoilmeshResults.qabs(N10.id - 1) += (Qabs(1) + Qabs(2)) / 2
        '-------------------------------------------------------
        SoilmeshResults.failureRatio(N2.id - 1) += FailureRatio(0)
        SoilmeshResults.failureRatio(N3.id - 1) += FailureRatio(1)
        SoilmeshResults.failureRatio(N4.id - 1) += FailureRatio(2)
        SoilmeshResults.failureRatio(N1.id - 1) += FailureRatio(3)

        SoilmeshResults.failureRatio(N5.id - 1) += (FailureRatio(3) + FailureRatio(0)) / 2
        SoilmeshResults.failureRatio(N6.id - 1) += (FailureRatio(1) + FailureRatio(0)) / 2
        SoilmeshResults.failureRatio(N7.id - 1) += (FailureRatio(3) + FailureRatio(1)) / 2
        SoilmeshResults.failureRatio(N8.id - 1) += (FailureRatio(3) + FailureRatio(2)) / 2
        SoilmeshResults.failureRatio(N9.id - 1) += (FailureRatio(0) + FailureRatio(2)) / 2
        SoilmeshResults.failureRatio(N10.id - 1) += (FailureRatio(1) + FailureRatio(2)) / 2


        SoilmeshResults.lodeAngle(N2.id - 1) += lodeAngle(0)
        SoilmeshResults.lodeAngle(N3.id - 1) += lodeAngle(1)
        SoilmeshResults.lodeAngle(N4.id - 1) += lodeAngle(2)
        SoilmeshResults.lodeAngle(N1.id - 1) += lodeAngle(3)

        SoilmeshResults.lodeAngle(N5.id - 1) += (lodeAngle(3) + lodeAngle(0)) / 2
        SoilmeshResults.lodeAngle(N6.id - 1) += (lodeAngle(1) + lodeAngle(0)) / 2
        SoilmeshResults.lodeAngle(N7.id - 1) += (lodeAngle(3) + lodeAngle(1)) / 2
        SoilmeshResults.lodeAngle(N8.id - 1) += (lodeAngle(3) + lodeAngle(2)) / 2
        SoilmeshResults.lodeAngle(N9.id - 1) += (lodeAngle(0) + lodeAngle(2)) / 2
        SoilmeshResults.lodeAngle(N10.id - 1) += (lodeAngle(1) + lodeAngle(2)) / 2
        '-------------------------------------------------------

        index(N1.id - 1) += 1
        index(N2.id - 1) += 1
        index(N3.id - 1) += 1
        index(N4.id - 1) += 1
        index(N5.id - 1) += 1
        index(N6.id - 1) += 1
        index(N7.id - 1) += 1
        index(N8.id - 1) += 1
        index(N9.id - 1) += 1
        index(N10.id - 1) += 1

    End Sub
    ''' <summary>
    ''' Builds four independent triangles (12 vertices, none shared) from the corner nodes only, so
    ''' each face gets its own flat normal and offset mid-edge nodes are not drawn. With ShowDeform,
    ''' each corner moves by deformscale times its displacement; otherwise scale is 0. The windings
    ''' N1 N2 N3, N1 N4 N2, N1 N3 N4 and N4 N3 N2 make TriangleNormal's negated normal point outward
    ''' when Volume is positive.
    ''' </summary>
    Public Function renderObject(ByRef color As Color, ByRef ShowDeform As Boolean, ByRef deformscale As Double)
        Dim graphicsObject = New GraphicsObjectInt
        Dim scale As Double = 0
        If ShowDeform Then
            scale = 1
        End If
        graphicsObject.PlotGraphicsType = 0
        graphicsObject.renderingStyle = 1
        Dim nfaces As Integer = 4
        'vertexcount=3*nfaces
        ReDim graphicsObject.vertices(9 * nfaces - 1)
        ReDim graphicsObject.normals(9 * nfaces - 1)
        ReDim graphicsObject.colors(9 * nfaces - 1)
        ReDim graphicsObject.indices(3 * nfaces - 1)

        Dim j As Integer = 0
        For i = 0 To 3
            Dim p1 As FEnode3D
            Dim p2 As FEnode3D
            Dim p3 As FEnode3D

            If i = 0 Then
                p1 = New FEnode3D(0, N1.x + scale * deformscale * N1.ux, N1.y + scale * deformscale * N1.uy, N1.z + scale * deformscale * N1.uz, 0)
                p2 = New FEnode3D(0, N2.x + scale * deformscale * N2.ux, N2.y + scale * deformscale * N2.uy, N2.z + scale * deformscale * N2.uz, 0)
                p3 = New FEnode3D(0, N3.x + scale * deformscale * N3.ux, N3.y + scale * deformscale * N3.uy, N3.z + scale * deformscale * N3.uz, 0)
            ElseIf i = 1 Then
                p1 = New FEnode3D(0, N1.x + scale * deformscale * N1.ux, N1.y + scale * deformscale * N1.uy, N1.z + scale * deformscale * N1.uz, 0)
                p2 = New FEnode3D(0, N4.x + scale * deformscale * N4.ux, N4.y + scale * deformscale * N4.uy, N4.z + scale * deformscale * N4.uz, 0)
                p3 = New FEnode3D(0, N2.x + scale * deformscale * N2.ux, N2.y + scale * deformscale * N2.uy, N2.z + scale * deformscale * N2.uz, 0)

            ElseIf i = 2 Then
                p1 = New FEnode3D(0, N1.x + scale * deformscale * N1.ux, N1.y + scale * deformscale * N1.uy, N1.z + scale * deformscale * N1.uz, 0)
                p2 = New FEnode3D(0, N3.x + scale * deformscale * N3.ux, N3.y + scale * deformscale * N3.uy, N3.z + scale * deformscale * N3.uz, 0)
                p3 = New FEnode3D(0, N4.x + scale * deformscale * N4.ux, N4.y + scale * deformscale * N4.uy, N4.z + scale * deformscale * N4.uz, 0)

            ElseIf i = 3 Then
                p1 = New FEnode3D(0, N4.x + scale * deformscale * N4.ux, N4.y + scale * deformscale * N4.uy, N4.z + scale * deformscale * N4.uz, 0)
                p2 = New FEnode3D(0, N3.x + scale * deformscale * N3.ux, N3.y + scale * deformscale * N3.uy, N3.z + scale * deformscale * N3.uz, 0)
                p3 = New FEnode3D(0, N2.x + scale * deformscale * N2.ux, N2.y + scale * deformscale * N2.uy, N2.z + scale * deformscale * N2.uz, 0)

            End If


            graphicsObject.vertices(9 * j) = p1.x
            graphicsObject.vertices(9 * j + 1) = p1.y
            graphicsObject.vertices(9 * j + 2) = p1.z
            graphicsObject.vertices(9 * j + 3) = p2.x
            graphicsObject.vertices(9 * j + 4) = p2.y
            graphicsObject.vertices(9 * j + 5) = p2.z
            graphicsObject.vertices(9 * j + 6) = p3.x
            graphicsObject.vertices(9 * j + 7) = p3.y
            graphicsObject.vertices(9 * j + 8) = p3.z

            Dim nx As Single
            Dim ny As Single
            Dim nz As Single
            ' TriangleNormal declares Double ByRef parameters, so VB passes temporaries for these
            ' Single locals and copies the results back, narrowed to Single, after the call.
            TriangleNormal(p1, p2, p3, nx, ny, nz)

            graphicsObject.normals(9 * j) = nx
            graphicsObject.normals(9 * j + 1) = ny
            graphicsObject.normals(9 * j + 2) = nz
            graphicsObject.normals(9 * j + 3) = nx
            graphicsObject.normals(9 * j + 4) = ny
            graphicsObject.normals(9 * j + 5) = nz
            graphicsObject.normals(9 * j + 6) = nx
            graphicsObject.normals(9 * j + 7) = ny
            graphicsObject.normals(9 * j + 8) = nz


            ' Colour channels 0 to 255 are scaled to 0 to 1, and the same colour goes on all three
            ' vertices of the face.
            graphicsObject.colors(9 * j) = color.R / 255
            graphicsObject.colors(9 * j + 1) = color.G / 255
            graphicsObject.colors(9 * j + 2) = color.B / 255
            graphicsObject.colors(9 * j + 3) = color.R / 255
            graphicsObject.colors(9 * j + 4) = color.G / 255
            graphicsObject.colors(9 * j + 5) = color.B / 255
            graphicsObject.colors(9 * j + 6) = color.R / 255
            graphicsObject.colors(9 * j + 7) = color.G / 255
            graphicsObject.colors(9 * j + 8) = color.B / 255


            ' Indices simply count 0 to 11, one triangle per three consecutive vertices.
            graphicsObject.indices(3 * j) = 3 * j
            graphicsObject.indices(3 * j + 1) = 3 * j + 1
            graphicsObject.indices(3 * j + 2) = 3 * j + 2
            j = j + 1
        Next

        '-------------------
        'Wire for selecting
        'all indices*2 number of nfaces
        graphicsObject.Wirevertices = graphicsObject.vertices
        ReDim graphicsObject.Wirecolors(9 * nfaces - 1)
        ReDim graphicsObject.Wireindices(6 * nfaces - 1)
        j = 0
        ' Three line segments per face, vertex pairs (0,1), (1,2) and (2,0) of that face, so 6
        ' indices per face and 24 in all. An edge shared by two faces is listed once for each
        ' face.
        For i = 0 To 3
            graphicsObject.Wireindices(6 * j) = 3 * j
            graphicsObject.Wireindices(6 * j + 1) = 3 * j + 1

            graphicsObject.Wireindices(6 * j + 2) = 3 * j + 1
            graphicsObject.Wireindices(6 * j + 3) = 3 * j + 2

            graphicsObject.Wireindices(6 * j + 4) = 3 * j + 2
            graphicsObject.Wireindices(6 * j + 5) = 3 * j
            j = j + 1
        Next


        Return graphicsObject

    End Function


    ''' <summary>
    ''' Identical to renderObject except that the undeformed positions come from each node's xv, yv
    ''' and zv instead of x, y and z; a change to one method needs the same change in the other.
    ''' </summary>
    Public Function renderObjectVirt(ByRef color As Color, ByRef ShowDeform As Boolean, ByRef deformscale As Double)
        Dim graphicsObject = New GraphicsObjectInt
        Dim scale As Double = 0
        If ShowDeform Then
            scale = 1
        End If
        graphicsObject.PlotGraphicsType = 0
        graphicsObject.renderingStyle = 1
        Dim nfaces As Integer = 4
        'vertexcount=3*nfaces
        ReDim graphicsObject.vertices(9 * nfaces - 1)
        ReDim graphicsObject.normals(9 * nfaces - 1)
        ReDim graphicsObject.colors(9 * nfaces - 1)
        ReDim graphicsObject.indices(3 * nfaces - 1)

        Dim j As Integer = 0
        For i = 0 To 3
            Dim p1 As FEnode3D
            Dim p2 As FEnode3D
            Dim p3 As FEnode3D

            If i = 0 Then
                p1 = New FEnode3D(0, N1.xv + scale * deformscale * N1.ux, N1.yv + scale * deformscale * N1.uy, N1.zv + scale * deformscale * N1.uz, 0)
                p2 = New FEnode3D(0, N2.xv + scale * deformscale * N2.ux, N2.yv + scale * deformscale * N2.uy, N2.zv + scale * deformscale * N2.uz, 0)
                p3 = New FEnode3D(0, N3.xv + scale * deformscale * N3.ux, N3.yv + scale * deformscale * N3.uy, N3.zv + scale * deformscale * N3.uz, 0)
            ElseIf i = 1 Then
                p1 = New FEnode3D(0, N1.xv + scale * deformscale * N1.ux, N1.yv + scale * deformscale * N1.uy, N1.zv + scale * deformscale * N1.uz, 0)
                p2 = New FEnode3D(0, N4.xv + scale * deformscale * N4.ux, N4.yv + scale * deformscale * N4.uy, N4.zv + scale * deformscale * N4.uz, 0)
                p3 = New FEnode3D(0, N2.xv + scale * deformscale * N2.ux, N2.yv + scale * deformscale * N2.uy, N2.zv + scale * deformscale * N2.uz, 0)

            ElseIf i = 2 Then
                p1 = New FEnode3D(0, N1.xv + scale * deformscale * N1.ux, N1.yv + scale * deformscale * N1.uy, N1.zv + scale * deformscale * N1.uz, 0)
                p2 = New FEnode3D(0, N3.xv + scale * deformscale * N3.ux, N3.yv + scale * deformscale * N3.uy, N3.zv + scale * deformscale * N3.uz, 0)
                p3 = New FEnode3D(0, N4.xv + scale * deformscale * N4.ux, N4.yv + scale * deformscale * N4.uy, N4.zv + scale * deformscale * N4.uz, 0)

            ElseIf i = 3 Then
                p1 = New FEnode3D(0, N4.xv + scale * deformscale * N4.ux, N4.yv + scale * deformscale * N4.uy, N4.zv + scale * deformscale * N4.uz, 0)
                p2 = New FEnode3D(0, N3.xv + scale * deformscale * N3.ux, N3.yv + scale * deformscale * N3.uy, N3.zv + scale * deformscale * N3.uz, 0)
                p3 = New FEnode3D(0, N2.xv + scale * deformscale * N2.ux, N2.yv + scale * deformscale * N2.uy, N2.zv + scale * deformscale * N2.uz, 0)

            End If


            graphicsObject.vertices(9 * j) = p1.x
            graphicsObject.vertices(9 * j + 1) = p1.y
            graphicsObject.vertices(9 * j + 2) = p1.z
            graphicsObject.vertices(9 * j + 3) = p2.x
            graphicsObject.vertices(9 * j + 4) = p2.y
            graphicsObject.vertices(9 * j + 5) = p2.z
            graphicsObject.vertices(9 * j + 6) = p3.x
            graphicsObject.vertices(9 * j + 7) = p3.y
            graphicsObject.vertices(9 * j + 8) = p3.z

            Dim nx As Single
            Dim ny As Single
            Dim nz As Single
            TriangleNormal(p1, p2, p3, nx, ny, nz)

            graphicsObject.normals(9 * j) = nx
            graphicsObject.normals(9 * j + 1) = ny
            graphicsObject.normals(9 * j + 2) = nz
            graphicsObject.normals(9 * j + 3) = nx
            graphicsObject.normals(9 * j + 4) = ny
            graphicsObject.normals(9 * j + 5) = nz
            graphicsObject.normals(9 * j + 6) = nx
            graphicsObject.normals(9 * j + 7) = ny
            graphicsObject.normals(9 * j + 8) = nz


            graphicsObject.colors(9 * j) = color.R / 255
            graphicsObject.colors(9 * j + 1) = color.G / 255
            graphicsObject.colors(9 * j + 2) = color.B / 255
            graphicsObject.colors(9 * j + 3) = color.R / 255
            graphicsObject.colors(9 * j + 4) = color.G / 255
            graphicsObject.colors(9 * j + 5) = color.B / 255
            graphicsObject.colors(9 * j + 6) = color.R / 255
            graphicsObject.colors(9 * j + 7) = color.G / 255
            graphicsObject.colors(9 * j + 8) = color.B / 255


            graphicsObject.indices(3 * j) = 3 * j
            graphicsObject.indices(3 * j + 1) = 3 * j + 1
            graphicsObject.indices(3 * j + 2) = 3 * j + 2
            j = j + 1
        Next

        '-------------------
        'Wire for selecting
        'all indices*2 number of nfaces
        graphicsObject.Wirevertices = graphicsObject.vertices
        ReDim graphicsObject.Wirecolors(9 * nfaces - 1)
        ReDim graphicsObject.Wireindices(6 * nfaces - 1)
        j = 0
        For i = 0 To 3
            graphicsObject.Wireindices(6 * j) = 3 * j
            graphicsObject.Wireindices(6 * j + 1) = 3 * j + 1

            graphicsObject.Wireindices(6 * j + 2) = 3 * j + 1
            graphicsObject.Wireindices(6 * j + 3) = 3 * j + 2

            graphicsObject.Wireindices(6 * j + 4) = 3 * j + 2
            graphicsObject.Wireindices(6 * j + 5) = 3 * j
            j = j + 1
        Next


        Return graphicsObject

    End Function

    Sub updateState()
        Me.StatesgraphicsObject.Clear()
        For i = 0 To 3

            Dim s = state(i)

        Next

    End Sub

    Sub renderState()
        For i = 0 To StatesgraphicsObject.Count - 1


        Next

    End Sub


    ''' <summary>
    ''' Unit normal of (p2 - p1) x (p3 - p1), negated, so with the windings used here it points out
    ''' of a positively oriented element. For example, face N1 N2 N3 of the unit-corner tetrahedron
    ''' gives (0, 0, -1). A degenerate triangle gives d = 0 and NaN components.
    ''' </summary>
    Sub TriangleNormal(ByRef p1 As FEnode3D, ByRef p2 As FEnode3D, ByRef p3 As FEnode3D, ByRef nx As Double, ByRef ny As Double, ByRef nz As Double)


        nx = (p2.y - p1.y) * (p3.z - p1.z) - (p3.y - p1.y) * (p2.z - p1.z)
        ny = (p2.z - p1.z) * (p3.x - p1.x) - (p3.z - p1.z) * (p2.x - p1.x)
        nz = (p2.x - p1.x) * (p3.y - p1.y) - (p3.x - p1.x) * (p2.y - p1.y)

        Dim d = Math.Sqrt(Math.Pow(nx, 2) + Math.Pow(ny, 2) + Math.Pow(nz, 2))
        nx = -nx / d
        ny = -ny / d
        nz = -nz / d

    End Sub

    ''' <summary>
    ''' The same negated unit normal as TriangleNormal, on the undeformed corners of face j in the
    ''' area numbering. Face 3 is wound N2 N4 N3, the same cycle renderObject draws as N4 N3 N2, and
    ''' for the unit-corner tetrahedron it gives (1, 1, 1) / sqrt(3). j must be 0 to 3; other values
    ''' leave p1 to p3 unassigned.
    ''' </summary>
    Function TriangleNormalFace(ByRef j As Integer)

        Dim p1 As FEnode3D
        Dim p2 As FEnode3D
        Dim p3 As FEnode3D

        If j = 0 Then
            p1 = Me.N1
            p2 = Me.N2
            p3 = Me.N3

        ElseIf j = 1 Then
            p1 = Me.N1
            p2 = Me.N4
            p3 = Me.N2

        ElseIf j = 2 Then
            p1 = Me.N1
            p2 = Me.N3
            p3 = Me.N4

        ElseIf j = 3 Then
            p1 = Me.N2
            p2 = Me.N4
            p3 = Me.N3

        End If

        Dim nx As Double
        Dim ny As Double
        Dim nz As Double


        nx = (p2.y - p1.y) * (p3.z - p1.z) - (p3.y - p1.y) * (p2.z - p1.z)
        ny = (p2.z - p1.z) * (p3.x - p1.x) - (p3.z - p1.z) * (p2.x - p1.x)
        nz = (p2.x - p1.x) * (p3.y - p1.y) - (p3.x - p1.x) * (p2.y - p1.y)

        Dim d = Math.Sqrt(Math.Pow(nx, 2) + Math.Pow(ny, 2) + Math.Pow(nz, 2))
        nx = -nx / d
        ny = -ny / d
        nz = -nz / d
        Return {nx, ny, nz}

    End Function

    ''' <summary>
    ''' Corner nodes of face j in the same winding as TriangleNormalFace, so they can be paired with
    ''' that normal. Mid-edge nodes are not included, and a j outside 0 to 3 returns an empty list.
    ''' </summary>
    Function NodesOfFace(ByRef j As Double)

        Dim node As New List(Of FEnode3D)

        If j = 0 Then

            node.Add(N1)
            node.Add(N2)
            node.Add(N3)

        ElseIf j = 1 Then
            node.Add(N1)
            node.Add(N4)
            node.Add(N2)

        ElseIf j = 2 Then
            node.Add(N1)
            node.Add(N3)
            node.Add(N4)

        ElseIf j = 3 Then

            node.Add(N2)
            node.Add(N4)
            node.Add(N3)

        End If


        Return node
    End Function


End Class
