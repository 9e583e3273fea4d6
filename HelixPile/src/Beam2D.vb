''' <summary>
''' Models one two-node plane frame element with three degrees of freedom per node: two translations
''' and a rotation. The element's arrays are 1-based, so row and column 0 stay unused.
''' inputProperties must run first, because it sets the node indices, length and angle that every
''' stiffness, transform and load routine reads. For a solve, GlobalKbeam and GlobalForce add the
''' rotated stiffness and equivalent nodal loads into caller-owned global arrays at rows 3*node+1 to
''' 3*node+3, and GlobalForce (or recordLoads) stores the fixed-end forces in Po. After the solve,
''' updateElements or updateElementsFEM pull node displacements into U, D and Pn, which GetNQM,
''' GetNQMi and GetU then use to give axial force, shear, moment and deflection at a local position
''' x.
''' </summary>
Public Class Beam2D
    Public type As Integer = 0
    ''' <summary>
    ''' Zero-based start and end node indices; each node owns global rows 3*index+1 to 3*index+3 in
    ''' the arrays this class assembles into or reads from.
    ''' </summary>
    Public ni As Integer
    Public nj As Integer
    ''' <summary>
    ''' Zero-based start node used by updateElementsFEM, record and recordLoads; it equals ni unless
    ''' inputProperties received an explicit value.
    ''' </summary>
    Public nifem As Integer


    Private E As Single
    Private A As Single
    Private Iy As Single
    ''' <summary>
    ''' Length and angle from node i to node j, set only in inputProperties; the stiffness and load
    ''' routines divide by L, so coincident nodes leave a zero divisor.
    ''' </summary>
    Private L As Single
    Private theta As Single

    Private Pointloads As New List(Of FemPointLoad)
    Private DistributedLoads As New List(Of FemDistributedLoad)

    ''' <summary>
    ''' 1-based column vectors: U holds the six end displacements, D the transverse displacement and
    ''' negated rotation at each end for GetU, Pe the end forces k*T*U, Po the fixed-end forces from
    ''' loads, and Pn their combination read by GetNQM and GetNQMi.
    ''' </summary>
    Private U(6, 1) As Single
    Private D(4, 1) As Single
    Private Pe(6, 1) As Single
    Private Po(6, 1) As Single
    Private Pn(6, 1) As Single


    Public Function getL() As Object
        Return L
    End Function

    ' *** Sets Local ID to beam

    Public Sub inputProperties(ByRef nodes As Object, ByVal ni As Object, ByVal nj As Object,
                   ByVal E As Object, ByVal I As Object, ByVal A As Object, Optional ByVal nifem As Object = -1)

        ' Node numbers arrive 1-based and are stored 0-based; nodes must be indexable by the
        ' 0-based values and expose x and y, which are read late-bound.
        Me.ni = ni - 1
        Me.nj = nj - 1
        Me.E = E
        Me.A = A
        Me.Iy = I
        ' Without an explicit nifem, the start node for updateElementsFEM and the output routines
        ' is ni itself.
        If nifem = -1 Then
            Me.nifem = ni - 1
        Else
            Me.nifem = nifem - 1
        End If
        ' Example: node i at (0,0) and node j at (3,4) give L = 5 and theta = atan2(4,3), so
        ' getLocalT uses cos = 0.6 and sin = 0.8.
        L = Math.Sqrt((nodes(Me.nj).x - nodes(Me.ni).x) ^ 2 + (nodes(Me.nj).y - nodes(Me.ni).y) ^ 2)

        theta = Math.Atan2(nodes(Me.nj).y - nodes(Me.ni).y, nodes(Me.nj).x - nodes(Me.ni).x)


    End Sub

    ' *****************************************************************
    '   Input Methods
    ' *****************************************************************

    Public Sub inputPointLoad(ByVal x As Object, ByVal P As Object)

        ' X is a local position measured from node i, which is how GetEquivNodalForcesPoint,
        ' GetNQM and GetNQMi read it; loads accumulate until clearLoads.
        Dim newpoint As New FemPointLoad
        newpoint.X = x
        newpoint.P = P
        Pointloads.Add(newpoint)

    End Sub

    Public Sub inputDistributedLoad(ByVal x1 As Object, ByVal x2 As Object,
                                    ByVal w1 As Object, ByVal w2 As Object)

        ' w1 acts at x1 and w2 at x2, varying linearly between them; a load with x1 = x2 is
        ' skipped by GlobalForce and recordLoads and adds nothing in GetNQM.
        Dim newdist As New FemDistributedLoad
        newdist.x1 = x1
        newdist.x2 = x2
        newdist.w1 = w1
        newdist.w2 = w2

        DistributedLoads.Add(newdist)

    End Sub

    ''' <summary>
    ''' Po keeps its last value until GlobalForce or recordLoads runs again.
    ''' </summary>
    Public Sub clearLoads()
        Pointloads.Clear()
        DistributedLoads.Clear()
    End Sub

    ''' <summary>
    ''' Values are added rather than assigned, so the caller must zero GlobalK once before
    ''' assembling all elements.
    ''' </summary>
    Public Sub AddStiffnessToGlobalMatrix(ByRef GlobalK As Object)
        GlobalKbeam(GlobalK)
    End Sub

    ''' <summary>
    ''' Also refreshes Po, so it must run before updateElements for Pn to include the load effects.
    ''' </summary>
    Public Sub AddLoadToGlobalLoadMatrix(ByRef GlobalF As Object)
        '*************************
        GlobalForce(GlobalF)
        '*************************

    End Sub

    ''' <summary>
    ''' Needs Ug to hold the solved 1-based global displacements and Po to be current. It reads the
    ''' start node from ni, the same rows that GlobalKbeam and GlobalForce assemble into.
    ''' </summary>
    Public Sub updateElements(ByRef Ug As Single(,))
        ' Ue = T* Ug
        '   New end displacements in local coordinates

        U(1, 1) = Ug(3 * ni + 1, 1)
        U(2, 1) = Ug(3 * ni + 2, 1)
        U(3, 1) = Ug(3 * ni + 3, 1)

        U(4, 1) = Ug(3 * nj + 1, 1)
        U(5, 1) = Ug(3 * nj + 2, 1)
        U(6, 1) = Ug(3 * nj + 3, 1)

        ' D feeds the shape functions in GetU with the transverse displacement and rotation at
        ' each end; both rotations are negated first.
        D(1, 1) = U(2, 1)
        D(2, 1) = -U(3, 1)
        D(3, 1) = U(5, 1)
        D(4, 1) = -U(6, 1)

        '   Pe = k θ + Pe °
        '   Element loads in local coordinates=
        '          
        Pe = MatrixMod.multiplyMatrix(getLocalK(), MatrixMod.multiplyMatrix(getLocalT, U))

        '   Pn = Pn ° + Pe
        '   New fixed end forces =     

        Pn(1, 1) = Po(1, 1) + Pe(1, 1)
        ' Po(1,1) and Po(4,1) are never set by any routine, so the axial rows of Pn carry Pe
        ' alone.
        Pn(2, 1) = Po(2, 1) + Pe(2, 1)
        Pn(3, 1) = Po(3, 1) + Pe(3, 1)
        Pn(4, 1) = Po(4, 1) + Pe(4, 1)
        ' The j-end shear and moment subtract Pe while the other rows add it, matching the
        ' opposite sign that Po takes for those rows.
        Pn(5, 1) = Po(5, 1) - Pe(5, 1)
        Pn(6, 1) = Po(6, 1) - Pe(6, 1)

    End Sub

    ''' <summary>
    ''' Same as updateElements except that node i's displacements come from rows 3*nifem+1 to
    ''' 3*nifem+3 of Ug.
    ''' </summary>
    Public Sub updateElementsFEM(ByRef Ug As Single(,))
        ' Ue = T* Ug
        '   New end displacements in local coordinates

        U(1, 1) = Ug(3 * nifem + 1, 1)
        U(2, 1) = Ug(3 * nifem + 2, 1)
        U(3, 1) = Ug(3 * nifem + 3, 1)

        U(4, 1) = Ug(3 * nj + 1, 1)
        U(5, 1) = Ug(3 * nj + 2, 1)
        U(6, 1) = Ug(3 * nj + 3, 1)

        D(1, 1) = U(2, 1)
        D(2, 1) = -U(3, 1)
        D(3, 1) = U(5, 1)
        D(4, 1) = -U(6, 1)

        '   Pe = k θ + Pe °
        '   Element loads in local coordinates=
        '          
        Pe = MatrixMod.multiplyMatrix(getLocalK(), MatrixMod.multiplyMatrix(getLocalT(), U))

        '   Pn = Pn ° + Pe
        '   New fixed end forces =     

        Pn(1, 1) = Po(1, 1) + Pe(1, 1)
        Pn(2, 1) = Po(2, 1) + Pe(2, 1)
        Pn(3, 1) = Po(3, 1) + Pe(3, 1)
        Pn(4, 1) = Po(4, 1) + Pe(4, 1)
        Pn(5, 1) = Po(5, 1) - Pe(5, 1)
        Pn(6, 1) = Po(6, 1) - Pe(6, 1)


    End Sub


    ' *****************************************************************
    '   Output Methods
    ' *****************************************************************

    Public Sub record(ByRef outputfile As Object)

        ' Writes 1-based node numbers, with nifem as the start node, followed by E, A and Iy
        ' separated by spaces.
        outputfile.WriteLine("Beam2D  " & nifem + 1 & " " & nj + 1 &
               " " & E & " " & A & " " & Iy)

    End Sub

    
    ''' <summary>
    ''' Repeats GlobalForce's load summation without the NaN check. It then writes the global
    ''' equivalent nodal loads as two pointload lines instead of adding them to a global vector.
    ''' </summary>
    Public Sub recordLoads(ByRef outputfile As Object)

        Dim i As Integer
        ' These locals shadow the Pe and Pn fields, so of the member arrays only Po changes here.
        Dim Pe(,) As Single '*** local element end forces
        Dim Pg(6, 1) As Single '*** global element end forces
        Dim Pn(6, 1) As Single '*** total element loads

        'Element Loads
        For i = 1 To Pointloads.Count
            Pe = GetEquivNodalForcesPoint(Pointloads(i - 1).X, Pointloads(i - 1).P)
            Pn(2, 1) = Pn(2, 1) - Pe(2, 1)
            Pn(3, 1) = Pn(3, 1) - Pe(3, 1)
            Pn(5, 1) = Pn(5, 1) - Pe(5, 1)
            Pn(6, 1) = Pn(6, 1) - Pe(6, 1)
        Next i

        For i = 1 To DistributedLoads.Count
            ' x1 = x2 is skipped because GetEquivNodalForcesDist divides by x2 - x1.
            If DistributedLoads(i - 1).x1 <> DistributedLoads(i - 1).x2 Then
                Pe = GetEquivNodalForcesDist(L,
                                              DistributedLoads(i - 1).x1,
                                              DistributedLoads(i - 1).x2,
                                              DistributedLoads(i - 1).w1,
                                              DistributedLoads(i - 1).w2)
                Pn(2, 1) = Pn(2, 1) - Pe(2, 1)
                Pn(3, 1) = Pn(3, 1) - Pe(3, 1)
                Pn(5, 1) = Pn(5, 1) - Pe(5, 1)
                Pn(6, 1) = Pn(6, 1) - Pe(6, 1)
            End If
        Next i

        ' Po is set here as in GlobalForce, so it does not depend on how many times either
        ' routine has run.
        Po(2, 1) = -Pn(2, 1)
        Po(3, 1) = -Pn(3, 1)
        Po(5, 1) = Pn(5, 1)
        Po(6, 1) = Pn(6, 1)

        ' A horizontal element skips the transform because T is then the identity.
        If theta <> 0 Then
            Pg = MatrixMod.multiplyMatrix(MatrixMod.TransposeMatrix(getLocalT()), Pn)
        Else
            Pg = Pn
        End If

        ' The first line uses nifem, whereas GlobalForce adds the same forces at ni.
        outputfile.WriteLine("pointload  " & nifem + 1 & " " & Pg(1, 1) & " " & Pg(2, 1) & " " & Pg(3, 1))
        outputfile.WriteLine("pointload  " & nj + 1 & " " & Pg(4, 1) & " " & Pg(5, 1) & " " & Pg(6, 1))

    End Sub


    ' *****************************************************************
    '   Numerical Methods
    ' *****************************************************************

    Public Function GetNQM(ByVal x As Object) As Object
        ' Rows 1, 2 and 3 return axial force, shear and moment at local x. They start from the
        ' node-i end forces in Pn and add the loads lying between 0 and x.
        Dim Pnqm(4 - 1, 2 - 1) As Single

        Pnqm(1, 1) = Pn(1, 1)
        Pnqm(2, 1) = Pn(2, 1)
        ' The moment at x starts as the node-i moment plus the node-i shear times the lever arm x.
        Pnqm(3, 1) = Pn(3, 1) + Pn(2, 1) * x


        Dim i As Integer
        Dim X0 As Single
        For i = 1 To Pointloads.Count
            X0 = Pointloads(i - 1).X
            ' A point load exactly at x is included, so this gives the value just to its right.
            If x >= X0 Then
                Pnqm(2, 1) = Pnqm(2, 1) _
                    + Pointloads(i - 1).P
                Pnqm(3, 1) = Pnqm(3, 1) _
                    + Pointloads(i - 1).P * (x - X0)
            End If
        Next i

        For i = 1 To DistributedLoads.Count
            Dim x1 As Single = DistributedLoads(i - 1).x1
            Dim x2 As Single = DistributedLoads(i - 1).x2
            Dim w1 As Single = DistributedLoads(i - 1).w1
            Dim w2 As Single = DistributedLoads(i - 1).w2
            ' Example for w1 = w2 = 2 from x1 = 1 to x2 = 3: at x = 2 the shear gains 2 and the
            ' moment gains 1; at x = 4 the shear gains the full 4 and the moment gains 4 times the
            ' lever arm 2, that is 8.
            If x < x1 Then
                'do nothing
                Pnqm(2, 1) = Pnqm(2, 1) + 0
                Pnqm(3, 1) = Pnqm(3, 1) + 0

            ElseIf x >= x1 And x <= x2 Then

                ' w is the intensity at x; when x1 = x2 the ratio is replaced by 0 to avoid
                ' dividing by zero, and the (x - x1) factors then make the contribution zero.
                Dim w As Single = w1 + (w2 - w1) * If(x2 > x1, (x - x1) / (x2 - x1), 0)
                Pnqm(2, 1) = Pnqm(2, 1) _
                + w1 * (x - x1) _
                + (w - w1) * (x - x1) / 2
                Pnqm(3, 1) = Pnqm(3, 1) _
                    + w1 * (x - x1) * (x - x1) / 2 _
                    + (w - w1) * (x - x1) / 2 * (x - x1) / 3

            ElseIf x > x2 Then
                'apply entire w-distribution:
                Pnqm(2, 1) = Pnqm(2, 1) + w1 * (x2 - x1) + (w2 - w1) * (x2 - x1) / 2
                ' Past x2 the whole load acts, with the uniform part at the span's midpoint and
                ' the triangular part two thirds of the span from x1, both measured back from x.
                Pnqm(3, 1) = Pnqm(3, 1) + w1 * (x2 - x1) * ((x2 - x1) / 2 + (x - x2)) + (w2 - w1) * (x2 - x1) / 2 * ((x2 - x1) / 3 + (x - x2))
            End If
        Next i

        Return Pnqm
    End Function

    ''' <summary>
    ''' Differs from GetNQM only in the point-load test, which leaves out a load sitting at x and so
    ''' gives the value just to its left.
    ''' </summary>
    Public Function GetNQMi(ByVal x As Object) As Object
        Dim Pnqm(4 - 1, 2 - 1) As Single

        Pnqm(1, 1) = Pn(1, 1)
        Pnqm(2, 1) = Pn(2, 1)
        Pnqm(3, 1) = Pn(3, 1) + Pn(2, 1) * x


        Dim i As Integer
        Dim X0 As Single
        For i = 1 To Pointloads.Count
            X0 = Pointloads(i - 1).X
            ' Example: x = 2 with a load at 2 gives 1.9998 < 2, so the load is excluded; at x = 0
            ' a load at 0 still passes.
            If 0.9999 * x >= X0 Then
                Pnqm(2, 1) = Pnqm(2, 1) _
                    + Pointloads(i - 1).P
                Pnqm(3, 1) = Pnqm(3, 1) _
                    + Pointloads(i - 1).P * (x - X0)
            End If
        Next i

        For i = 1 To DistributedLoads.Count
            Dim x1 As Single = DistributedLoads(i - 1).x1
            Dim x2 As Single = DistributedLoads(i - 1).x2
            Dim w1 As Single = DistributedLoads(i - 1).w1
            Dim w2 As Single = DistributedLoads(i - 1).w2
            If x < x1 Then
                'do nothing
                Pnqm(2, 1) = Pnqm(2, 1) + 0
                Pnqm(3, 1) = Pnqm(3, 1) + 0

            ElseIf x >= x1 And x <= x2 Then

                Dim w As Single = w1 + (w2 - w1) * If(x2 > x1, (x - x1) / (x2 - x1), 0)
                Pnqm(2, 1) = Pnqm(2, 1) _
                + w1 * (x - x1) _
                + (w - w1) * (x - x1) / 2
                Pnqm(3, 1) = Pnqm(3, 1) _
                    + w1 * (x - x1) * (x - x1) / 2 _
                    + (w - w1) * (x - x1) / 2 * (x - x1) / 3

            ElseIf x > x2 Then
                'apply entire w-distribution:
                Pnqm(2, 1) = Pnqm(2, 1) + w1 * (x2 - x1) + (w2 - w1) * (x2 - x1) / 2
                Pnqm(3, 1) = Pnqm(3, 1) + w1 * (x2 - x1) * ((x2 - x1) / 2 + (x - x2)) + (w2 - w1) * (x2 - x1) / 2 * ((x2 - x1) / 3 + (x - x2))
            End If
        Next i

        Return Pnqm
    End Function

    ' *** Get displacement at position x
    Public Function GetU(ByVal x As Object) As Object

        ' Row 1 of S holds the cubic Hermite shape functions over length L; multiplying by D
        ' interpolates the transverse displacement from the end values.
        Dim S(2 - 1, 5 - 1) As Single
        Dim Us As Object
        '    Returns displacement at x from the shape functions in row 1 of S.

        S(1, 1) = (2 * x ^ 3 - 3 * x ^ 2 * L + L ^ 3) / L ^ 3
        S(1, 2) = (x ^ 3 * L - 2 * x ^ 2 * L ^ 2 + x * L ^ 3) / L ^ 3
        S(1, 3) = (-2 * x ^ 3 + 3 * x ^ 2 * L) / L ^ 3
        S(1, 4) = (x ^ 3 * L - x ^ 2 * L ^ 2) / L ^ 3
        ' At x = 0 the row is (1, 0, 0, 0) and the result is D(1,1); at x = L it is (0, 0, 1, 0)
        ' and the result is D(3,1), so the curve meets both end displacements.
        Us = MatrixMod.multiplyMatrix(S, D)

        Return Us(1, 1)
    End Function

    ' *****************************************************************
    '   Structural Analysis Methods
    ' *****************************************************************

    Public Sub GlobalKbeam(ByRef GlobalK As Object)
        ' Global stiffness matrix for beam: ni < nj
        ' k = Transpose(T) * k * T
        '   k = Local element stiffness matrix
        '   T = [3,3] Transformation matrix for local to
        '          global coordinates

        Dim i As Integer
        Dim j As Integer
        Dim pos1 As Integer
        Dim pos2 As Integer

        ' k is 6x6 in 1-based 7x7 storage; kg is replaced whole by either the rotated or the
        ' unrotated matrix.
        Dim k As Single(,) = getLocalK()


        Dim kg(7 - 1, 7 - 1) As Single

        ' When theta is zero, T is the identity, so the product T^T*k*T is skipped.
        If theta <> 0 Then
            Dim T As Single(,) = getLocalT()
            kg = MatrixMod.multiplyMatrix(MatrixMod.multiplyMatrix(MatrixMod.TransposeMatrix(T), k), T)
        Else
            kg = k
        End If


        ' Local rows 1-3 go to node ni's global rows and rows 4-6 to nj's; for example, ni = 2 and
        ' nj = 5 map local 1-6 to 7, 8, 9, 16, 17, 18. GlobalK must be 1-based and large enough
        ' for the highest node.
        For i = 1 To 6
            If i <= 3 Then pos1 = ni * 3 + i
            If i > 3 Then pos1 = nj * 3 + i - 3
            For j = 1 To 6
                If j <= 3 Then pos2 = ni * 3 + j
                If j > 3 Then pos2 = nj * 3 + j - 3
                GlobalK(pos1, pos2) = GlobalK(pos1, pos2) + kg(i, j)
            Next j
        Next i

    End Sub

    Public Sub GlobalForce(ByRef GlobalF As Object)

        ' The local Pn and Pe shadow the fields, so Po is the only member state this routine
        ' changes.
        Dim i As Integer
        Dim k As Integer

        Dim Pg(7 - 1, 2 - 1) As Single
        Dim Pn(7 - 1, 2 - 1) As Single
        Dim Pe(,) As Single

        Dim pos1 As Integer

        For i = 1 To Pointloads.Count
            Pe = GetEquivNodalForcesPoint(Pointloads(i - 1).X, Pointloads(i - 1).P)

            Pn(2, 1) = Pn(2, 1) - Pe(2, 1)
            Pn(3, 1) = Pn(3, 1) - Pe(3, 1)
            Pn(5, 1) = Pn(5, 1) - Pe(5, 1)
            Pn(6, 1) = Pn(6, 1) - Pe(6, 1)
        Next i

        Dim errors As New List(Of String)
        For i = 1 To DistributedLoads.Count
            If DistributedLoads(i - 1).x1 <> DistributedLoads(i - 1).x2 Then
                Pe = GetEquivNodalForcesDist(L,
                                              DistributedLoads(i - 1).x1,
                                              DistributedLoads(i - 1).x2,
                                              DistributedLoads(i - 1).w1,
                                              DistributedLoads(i - 1).w2)

                ' A NaN is collected and reported once after the loop, but the summation still
                ' proceeds with it.
                If Double.IsNaN(Pe(2, 1)) Then errors.Add(i & " 2, 1: NAN")
                If Double.IsNaN(Pe(3, 1)) Then errors.Add(i & " 3, 1: NAN")
                If Double.IsNaN(Pe(5, 1)) Then errors.Add(i & " 5, 1: NAN")
                If Double.IsNaN(Pe(6, 1)) Then errors.Add(i & " 6, 1: NAN")

                Pn(2, 1) = Pn(2, 1) - Pe(2, 1)
                Pn(3, 1) = Pn(3, 1) - Pe(3, 1)
                Pn(5, 1) = Pn(5, 1) - Pe(5, 1)
                Pn(6, 1) = Pn(6, 1) - Pe(6, 1)
            End If
        Next i


        If errors.Count > 0 Then
            MsgBox("Error NAN in global force beam analysis ", MsgBoxStyle.OkOnly, MyProgName & ": Analysis error")
        End If

        ' Po holds the fixed-end forces later combined with k*T*U in updateElements. The j-end
        ' rows take the opposite sign, matching the subtraction of Pe(5) and Pe(6) there.
        Po(2, 1) = -Pn(2, 1)
        ' Example: one point load P = 10 at midspan of L = 4 gives Pe rows 2, 3, 5, 6 of -5, 5,
        ' -5, -5, so Pn is 5, -5, 5, 5 and Po is -5, 5, 5, 5.
        Po(3, 1) = -Pn(3, 1)
        Po(5, 1) = Pn(5, 1)
        Po(6, 1) = Pn(6, 1)

        If theta <> 0 Then
            Pg = MatrixMod.multiplyMatrix(MatrixMod.TransposeMatrix(getLocalT()), Pn)
        Else
            Pg = Pn
        End If

        ' Uses the same row mapping as GlobalKbeam; GlobalF is a 1-based column that receives
        ' sums, so it must start at zero.
        For k = 1 To 6
            If k <= 3 Then pos1 = ni * 3 + k
            If k > 3 Then pos1 = nj * 3 + k - 3
            GlobalF(pos1, 1) = GlobalF(pos1, 1) + Pg(k, 1)
        Next k

    End Sub

    Public Function getLocalK() As Object
        ' Stiffness matrix for beam in local coordinates

        Dim k(7 - 1, 7 - 1) As Single


        ' Example: L = 2 with E*Iy = 8 gives k(2,2) = 12, k(3,3) = 16, k(3,6) = 8 and k(2,3) =
        ' -12.
        k(1, 1) = E * A / L
        k(2, 2) = 12 * E * Iy / L ^ 3
        k(3, 3) = 4 * E * Iy / L
        k(4, 4) = k(1, 1)
        k(5, 5) = k(2, 2)
        k(6, 6) = k(3, 3)

        ' Each off-diagonal entry is mirrored, so k stays symmetric.
        k(1, 4) = -E * A / L
        k(4, 1) = k(1, 4)
        k(2, 3) = -6 * E * Iy / L ^ 2
        k(3, 2) = k(2, 3)
        '=============================
        k(2, 5) = -12 * E * Iy / L ^ 3
        k(5, 2) = k(2, 5)
        k(2, 6) = -6 * E * Iy / L ^ 2
        k(6, 2) = k(2, 6)
        '=============================
        k(3, 5) = 6 * E * Iy / L ^ 2
        k(5, 3) = k(3, 5)
        k(3, 6) = 2 * E * Iy / L
        k(6, 3) = k(3, 6)
        '=============================
        k(5, 6) = 6 * E * Iy / L ^ 2
        k(6, 5) = k(5, 6)

        Return k
    End Function

    Public Function getLocalT() As Object
        ' Transformation matrix for beam in local
        '
        '   dx1 = cos(theta) * dx0 + sin(theta) * dy0
        '   dy1 = -sin(theta) * dx0 + cos(theta) * dy0
        '   dz = dz

        Dim T(7 - 1, 7 - 1) As Single

        ' Each node gets the same 2x2 rotation block on its translations, while rotation rows 3
        ' and 6 pass through unchanged; for theta = 90 degrees, local row 1 equals global y.
        T(1, 1) = Math.Cos(theta)
        T(2, 2) = Math.Cos(theta)
        T(1, 2) = Math.Sin(theta)
        T(2, 1) = -Math.Sin(theta)
        T(3, 3) = 1
        '===
        T(4, 4) = T(1, 1)
        T(5, 5) = T(2, 2)
        T(4, 5) = T(1, 2)
        T(5, 4) = T(2, 1)
        '==
        T(6, 6) = 1

        Return T
    End Function

    Public Function GetEquivNodalForcesDist(ByVal length As Object, ByRef x1 As Object, ByRef x2 As Object,
                                            ByRef w1 As Object, ByRef w2 As Object) As Object
        'Returns equivalent nodal forces fixed at ends due to a linearly
        'varying distributed load.
        '           w(x1)=w1
        '           w(x2)=w2
        '
        '   x0 = local x-coordinate where w distribution begins
        '   length = beam length

        Dim P(7 - 1, 2 - 1) As Single

        ' x0 is where the load starts and L0 is its span; x1 = x2 gives L0 = 0, which the
        ' middle-segment terms of I1 and I2 divide by.
        Dim x0 As Single = x1
        Dim aLen As Single
        aLen = length - x0 - aLen ' Not sure about this

        Dim L0 As Single = x2 - x1

        Dim xs As Single
        Dim I1 As Single
        Dim I2 As Single
        Dim Ri As Single

        ' Simply supported end reactions
        Dim Rj As Single = -(w1 * L0 * (L0 / 2 + x0) + (w2 - w1) * L0 / 2 * (2 * L0 / 3 + x0)) / length
        ' Rj comes from moments about node i, with the uniform part at x0+L0/2 and the triangular
        ' part at x0+2L0/3; Ri + Rj equals minus the total load. Example: a full-span uniform w
        ' gives Ri = Rj = -wL/2.
        Ri = -(w1 + (w2 - w1) / 2) * L0 - Rj

        ' End rotations of the simply supported beam, integrated piecewise
        I1 = 0
        ' Each integral is built segment by segment over 0 to x0, x0 to x0+L0 and x0+L0 to length,
        ' as an antiderivative at the upper limit minus the same expression at the lower limit.
        xs = x0
        I1 = I1 + Ri * xs ^ 3 / (3 * length)
        xs = 0
        I1 = I1 - Ri * xs ^ 3 / (3 * length)
        xs = x0 + L0
        I1 = I1 + xs ^ 2 * ((w1 - w2) * (10 * x0 ^ 3 - 20 * x0 ^ 2 * xs + 15 * x0 * xs ^ 2 - 4 * xs ^ 3) + 5 * L0 * (6 * x0 ^ 2 * w1 - 8 * x0 * w1 * xs + xs * (8 * Ri + 3 * w1 * xs))) / (120 * L0 * length)
        xs = x0
        I1 = I1 - xs ^ 2 * ((w1 - w2) * (10 * x0 ^ 3 - 20 * x0 ^ 2 * xs + 15 * x0 * xs ^ 2 - 4 * xs ^ 3) + 5 * L0 * (6 * x0 ^ 2 * w1 - 8 * x0 * w1 * xs + xs * (8 * Ri + 3 * w1 * xs))) / (120 * L0 * length)
        xs = length
        I1 = I1 + (-(L0 * (3 * x0 * (w1 + w2) + L0 * (w1 + 2 * w2)) * xs ^ 2) / 2 + (2 * Ri + L0 * (w1 + w2)) * xs ^ 3) / (6 * length)
        xs = x0 + L0
        I1 = I1 - (-(L0 * (3 * x0 * (w1 + w2) + L0 * (w1 + 2 * w2)) * xs ^ 2) / 2 + (2 * Ri + L0 * (w1 + w2)) * xs ^ 3) / (6 * length)

        I2 = 0
        xs = x0
        I2 = I2 + Ri * (3 * length - 2 * xs) * xs ^ 2 / (6 * length)
        xs = 0
        I2 = I2 - Ri * (3 * length - 2 * xs) * xs ^ 2 / (6 * length)
        xs = x0 + L0
        I2 = I2 + xs * (5 * L0 * (4 * length * (3 * x0 ^ 2 * w1 + 3 * Ri * xs - 3 * x0 * w1 * xs + w1 * xs ^ 2) - xs * (6 * x0 ^ 2 * w1 + 8 * Ri * xs - 8 * x0 * w1 * xs + 3 * w1 * xs ^ 2)) + (w1 - w2) * (-5 * length * (-4 * x0 ^ 3 + 6 * x0 ^ 2 * xs - 4 * x0 * xs ^ 2 + xs ^ 3) + xs * (-10 * x0 ^ 3 + 20 * x0 ^ 2 * xs - 15 * x0 * xs ^ 2 + 4 * xs ^ 3))) / (120 * L0 * length)
        xs = x0
        I2 = I2 - xs * (5 * L0 * (4 * length * (3 * x0 ^ 2 * w1 + 3 * Ri * xs - 3 * x0 * w1 * xs + w1 * xs ^ 2) - xs * (6 * x0 ^ 2 * w1 + 8 * Ri * xs - 8 * x0 * w1 * xs + 3 * w1 * xs ^ 2)) + (w1 - w2) * (-5 * length * (-4 * x0 ^ 3 + 6 * x0 ^ 2 * xs - 4 * x0 * xs ^ 2 + xs ^ 3) + xs * (-10 * x0 ^ 3 + 20 * x0 ^ 2 * xs - 15 * x0 * xs ^ 2 + 4 * xs ^ 3))) / (120 * L0 * length)
        xs = length
        I2 = I2 + -(xs * (L0 ^ 2 * (w1 + 2 * w2) * (2 * length - xs) + 2 * Ri * xs * (-3 * length + 2 * xs) + L0 * (w1 + w2) * (6 * length * x0 - 3 * length * xs - 3 * x0 * xs + 2 * xs ^ 2))) / (12 * length)
        xs = x0 + L0
        I2 = I2 - -(xs * (L0 ^ 2 * (w1 + 2 * w2) * (2 * length - xs) + 2 * Ri * xs * (-3 * length + 2 * xs) + L0 * (w1 + w2) * (6 * length * x0 - 3 * length * xs - 3 * x0 * xs + 2 * xs ^ 2))) / (12 * length)

        ' Fixed end moments from compatibility of the end rotations
        Dim fii As Single = length / 3
        ' The three coefficients depend only on length and enter the compatibility equations
        ' below.
        Dim fij As Single = length / 6
        Dim fjj As Single = length / 3
        Dim Mi As Single
        ' Solves fij*Mi + fjj*Mj = -I1 and fii*Mi + fij*Mj = -I2; the denominator equals
        ' -length/2, so it is nonzero for any positive length.
        Dim Mj As Single = (fii * I1 / fij - I2) / (fij - fii * fjj / fij)
        Mi = (-fjj * Mj - I1) / fij

        ' The end shears add (Mj - Mi)/length to the simple-support reactions with opposite signs,
        ' which keeps their total unchanged; rows 1 and 4 stay zero.
        P(2, 1) = Ri + (Mj - Mi) / length
        P(3, 1) = Mi
        P(5, 1) = Rj - (Mj - Mi) / length
        P(6, 1) = -Mj
        Return P
    End Function

    Public Function GetEquivNodalForcesPoint(ByVal X As Object, ByVal P As Object) As Object
        'Returns equivalent nodal forces fixed at ends due to a point load.
        '   X=x-coordinate of applied point load
        Dim Pe(7 - 1, 2 - 1) As Single

        ' x0 is the load's distance from node i and aLen its distance from node j.
        Dim x0 As Single
        Dim aLen As Single
        x0 = X
        aLen = L - x0


        ' Example: P = 10 at x0 = 2 on L = 4 gives rows 2, 3, 5, 6 of -5, 5, -5, -5; rows 2 and 5
        ' sum to -P, and rows 1 and 4 stay zero.
        Pe(2, 1) = Pe(2, 1) + (-1 * P * aLen ^ 2 / L ^ 3 * (L + 2 * x0))
        Pe(3, 1) = Pe(3, 1) + (P * x0 * aLen ^ 2 / L ^ 2)
        Pe(5, 1) = Pe(5, 1) + (-1 * P * x0 ^ 2 / L ^ 3 * (L + 2 * aLen))
        Pe(6, 1) = Pe(6, 1) + (-P * aLen * x0 ^ 2 / L ^ 2)
        Return Pe
    End Function


End Class
