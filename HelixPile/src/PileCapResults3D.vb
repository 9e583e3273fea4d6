''' <summary>
''' Stores per-node results of a slab or pile-cap FE model (displacements, reactions, and shell
''' stress, moment and shear components) and derives their extremes for display. SmoothingStresses
''' rebuilds the shell lists as nodal averages of element corner values. The get...MinMax methods
''' must run after the lists are filled so the min and max fields are current. getDesctiption,
''' getminValue and getmaxValue then choose the label and range for the result selected by the
''' shared SLabFEMresults code, 1 to 8.
''' </summary>
Public Class PileCapResults3D
    ''' <summary>
    ''' Largest horizontal displacement magnitude over all nodes, set by getDuMinMax.
    ''' </summary>
    Public Dmax As Double
    Public Dxmax As Double
    Public Dxmin As Double
    Public Dymax As Double
    Public Dymin As Double
    Public Dzmax As Double
    Public Dzmin As Double
    Public Recmax As Double
    Public Recmin As Double


    Public s11max As Double
    Public s11min As Double
    Public s22max As Double
    Public s22min As Double
    Public s12max As Double
    Public s12min As Double
    Public m11max As Double
    Public m11min As Double
    Public mtotmin As Double
    Public mtotmax As Double
    Public m22max As Double
    Public m22min As Double
    Public m12max As Double
    Public m12min As Double
    Public q1max As Double
    Public q1min As Double
    Public q2max As Double
    Public q2min As Double
    'Bars:
    Public perimeterNodes As New List(Of FEnode3D) 'nodes within polygon to relate pile cap with raft nodes.
    ''' <summary>
    ''' Displacement and reaction lists are indexed per node; getDuMinMax reads Dy at every index of
    ''' Dx, so Dy must be at least as long.
    ''' </summary>
    Public Dx As New List(Of Double)
    Public Dy As New List(Of Double)
    Public Dz As New List(Of Double)
    Public Reaction As New List(Of Double)



    'Shells


    Public s11 As New List(Of Double)
    Public s22 As New List(Of Double)
    Public s12 As New List(Of Double)
    Public m11 As New List(Of Double)
    Public m22 As New List(Of Double)
    Public m12 As New List(Of Double)
    Public q1 As New List(Of Double)
    Public q2 As New List(Of Double)

    Public Upush As New List(Of Double)
    Public Spush As New List(Of Double)
    Public pushoverDOF As Integer = -1


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Seeds each max with -1e7 and each min with 1e7, so an empty list leaves those sentinels as
    ''' the result. Values beyond them still win, because each step compares the running value with
    ''' the element.
    ''' </summary>
    Public Sub getDuMinMax()
        Dxmax = -10000000
        Dxmin = 10000000

        For i = 0 To Dx.Count - 1
            Dxmax = Math.Max(Dxmax, Dx(i))
            Dxmin = Math.Min(Dxmin, Dx(i))
        Next

        Dymax = -10000000
        Dymin = 10000000

        For i = 0 To Dy.Count - 1
            Dymax = Math.Max(Dymax, Dy(i))
            Dymin = Math.Min(Dymin, Dy(i))
        Next

        Dzmax = -10000000
        Dzmin = 10000000

        For i = 0 To Dz.Count - 1
            Dzmax = Math.Max(Dzmax, Dz(i))
            Dzmin = Math.Min(Dzmin, Dz(i))
        Next

        ' Dmax uses only x and y, for example Dx=3 and Dy=4 give 5, with Dz ignored. It starts at
        ' 0 because a magnitude is never negative.
        Dmax = 0
        For i = 0 To Dx.Count - 1
            Dmax = Math.Max(Dmax, (Math.Sqrt(Dx(i) ^ 2 + Dy(i) ^ 2)))

        Next


    End Sub

    ''' <summary>
    ''' Uses the same sentinel scheme as the displacement extremes; an empty Reaction list leaves
    ''' Recmin at 1e7 and Recmax at -1e7.
    ''' </summary>
    Public Sub getReactionMinMax()
        Recmin = 10000000
        Recmax = -10000000

        For i = 0 To Reaction.Count - 1
            Recmax = Math.Max(Recmax, Reaction(i))
            Recmin = Math.Min(Recmin, Reaction(i))
        Next

    End Sub
    ''' <summary>
    ''' Uses the same sentinel scheme for every shell component. Call it after SmoothingStresses so
    ''' the extremes reflect nodal averages.
    ''' </summary>
    Public Sub getStressMinMax()
        s11max = -10000000
        s11min = 10000000

        For i = 0 To s11.Count - 1
            s11max = Math.Max(s11max, s11(i))
            s11min = Math.Min(s11min, s11(i))
        Next

        s22max = -10000000
        s22min = 10000000

        For i = 0 To s22.Count - 1
            s22max = Math.Max(s22max, s22(i))
            s22min = Math.Min(s22min, s22(i))
        Next

        s12max = -10000000
        s12min = 10000000

        For i = 0 To s12.Count - 1
            s12max = Math.Max(s12max, s12(i))
            s12min = Math.Min(s12min, s12(i))
        Next

        m11max = -10000000
        m11min = 10000000

        For i = 0 To m11.Count - 1
            m11max = Math.Max(m11max, m11(i))
            m11min = Math.Min(m11min, m11(i))
        Next


        m22max = -10000000
        m22min = 10000000

        For i = 0 To m22.Count - 1
            m22max = Math.Max(m22max, m22(i))
            m22min = Math.Min(m22min, m22(i))
        Next


        ' mtot is the root-sum-square of the two bending moments at a node, for example m11=6 and
        ' m22=8 give 10, with m12 left out. The loop runs over m11's count and reads m22 at the
        ' same index, so the lists must be equal in length, as SmoothingStresses leaves them.
        mtotmax = -10000000
        mtotmin = 10000000

        For i = 0 To m11.Count - 1
            mtotmax = Math.Max(mtotmax, (Math.Sqrt(m11(i) ^ 2 + m22(i) ^ 2)))
            mtotmin = Math.Min(mtotmin, (Math.Sqrt(m11(i) ^ 2 + m22(i) ^ 2)))
        Next


        m12max = -10000000
        m12min = 10000000

        For i = 0 To m12.Count - 1
            m12max = Math.Max(m12max, m12(i))
            m12min = Math.Min(m12min, m12(i))
        Next


        q1max = -10000000
        q1min = 10000000

        For i = 0 To q1.Count - 1
            q1max = Math.Max(q1max, q1(i))
            q1min = Math.Min(q1min, q1(i))
        Next

        q2max = -10000000
        q2min = 10000000

        For i = 0 To q2.Count - 1
            q2max = Math.Max(q2max, q2(i))
            q2min = Math.Min(q2min, q2(i))
        Next

    End Sub

    ''' <summary>
    ''' Averages element corner values at shared nodes. Each triangle adds its three corner values
    ''' into its nodes' slots and bumps a per-node counter, then each slot is divided by its count.
    ''' For example, a node shared by three triangles with s11 corners 2, 4 and 6 ends with 4.
    ''' </summary>
    Public Sub SmoothingStresses(ByRef slabnodes As List(Of FEnode3D), ByRef slabelements As List(Of FElinearTriangle3D))
        Dim contributions(slabnodes.Count - 1) As Integer

        '1] clear stresses firstly
        s11.Clear()
        s22.Clear()
        s12.Clear()
        m11.Clear()
        m22.Clear()
        m12.Clear()
        q1.Clear()
        q2.Clear()

        For i = 0 To slabnodes.Count - 1
            s11.Add(0)
            s22.Add(0)
            s12.Add(0)
            m11.Add(0)
            m22.Add(0)
            m12.Add(0)
            q1.Add(0)
            q2.Add(0)
        Next

        ' Node ids must be contiguous from the first node's id. This offset turns an id into a
        ' list index, for example first id 100 and N2.id 103 give index 3. An id outside that
        ' range, or an empty slabnodes, throws.
        Dim nodescount As Integer = slabnodes(0).id
        For i = 0 To slabelements.Count - 1
            s11(slabelements(i).N1.id - nodescount) += slabelements(i).S11g(0)
            s11(slabelements(i).N2.id - nodescount) += slabelements(i).S11g(1)
            s11(slabelements(i).N3.id - nodescount) += slabelements(i).S11g(2)

            s22(slabelements(i).N1.id - nodescount) += slabelements(i).S22g(0)
            s22(slabelements(i).N2.id - nodescount) += slabelements(i).S22g(1)
            s22(slabelements(i).N3.id - nodescount) += slabelements(i).S22g(2)


            s12(slabelements(i).N1.id - nodescount) += slabelements(i).S12g(0)
            s12(slabelements(i).N2.id - nodescount) += slabelements(i).S12g(1)
            s12(slabelements(i).N3.id - nodescount) += slabelements(i).S12g(2)

            m11(slabelements(i).N1.id - nodescount) += slabelements(i).M11g(0)
            m11(slabelements(i).N2.id - nodescount) += slabelements(i).M11g(1)
            m11(slabelements(i).N3.id - nodescount) += slabelements(i).M11g(2)

            m22(slabelements(i).N1.id - nodescount) += slabelements(i).M22g(0)
            m22(slabelements(i).N2.id - nodescount) += slabelements(i).M22g(1)
            m22(slabelements(i).N3.id - nodescount) += slabelements(i).M22g(2)

            m12(slabelements(i).N1.id - nodescount) += slabelements(i).M12g(0)
            m12(slabelements(i).N2.id - nodescount) += slabelements(i).M12g(1)
            m12(slabelements(i).N3.id - nodescount) += slabelements(i).M12g(2)

            q1(slabelements(i).N1.id - nodescount) += slabelements(i).Q1g(0)
            q1(slabelements(i).N2.id - nodescount) += slabelements(i).Q1g(1)
            q1(slabelements(i).N3.id - nodescount) += slabelements(i).Q1g(2)

            q2(slabelements(i).N1.id - nodescount) += slabelements(i).Q2g(0)
            q2(slabelements(i).N2.id - nodescount) += slabelements(i).Q2g(1)
            q2(slabelements(i).N3.id - nodescount) += slabelements(i).Q2g(2)

            contributions(slabelements(i).N1.id - nodescount) += 1
            contributions(slabelements(i).N2.id - nodescount) += 1
            contributions(slabelements(i).N3.id - nodescount) += 1


        Next
        ' A node touched by no triangle keeps a count of 0. Dividing a Double 0 by it yields NaN
        ' rather than raising an exception.
        For j = 0 To slabnodes.Count - 1
            s11(j) /= contributions(j)
            s22(j) /= contributions(j)

            s12(j) /= contributions(j)
            m11(j) /= contributions(j)
            m22(j) /= contributions(j)
            m12(j) /= contributions(j)


            q1(j) /= contributions(j)
            q2(j) /= contributions(j)
        Next
    End Sub

    Public Function inperimeteR(ByVal node As FEnode3D)

        Return False

    End Function

    ''' <summary>
    ''' Planar distance in x and y only, with z ignored; for example (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Function distance(ByVal node1 As FEnode3D, ByVal node2 As FEnode3D)

        Return Math.Sqrt((node1.x - node2.x) ^ 2 + (node1.y - node2.y) ^ 2)

    End Function

    ''' <summary>
    ''' Maps codes 1 to 8 to a label with units from GeneralInfo, and any other code to an empty
    ''' string. Codes 4 and 5 label the q1 and q2 shears as Qx and Qy, and codes 6 and 7 label the
    ''' m11 and m22 moments as Mxx and Myy, matching the min and max getters.
    ''' </summary>
    Public Function getDesctiption()
        If SLabFEMresults = 1 Then
            Return "dx (" & GeneralInfo.UnitD & ")"
        ElseIf SLabFEMresults = 2 Then
            Return "dy (" & GeneralInfo.UnitD & ")"
        ElseIf SLabFEMresults = 3 Then
            Return "dz (" & GeneralInfo.UnitD & ")"
        ElseIf SLabFEMresults = 4 Then
            Return "Qx (" & GeneralInfo.UnitF & "/  " & GeneralInfo.UnitL & ")"
        ElseIf SLabFEMresults = 5 Then
            Return "Qy (" & GeneralInfo.UnitF & "/  " & GeneralInfo.UnitL & ")"
        ElseIf SLabFEMresults = 6 Then
            Return "Mxx (" & GeneralInfo.UnitM & "/  " & GeneralInfo.UnitL & ")"
        ElseIf SLabFEMresults = 7 Then
            Return "Myy (" & GeneralInfo.UnitM & "/  " & GeneralInfo.UnitL & ")"
        ElseIf SLabFEMresults = 8 Then
            Return "Reaction at Raft (" & GeneralInfo.UnitS & ")"
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Uses the same codes as getDesctiption and returns 0 for an unknown one. Values come from the
    ''' last min/max pass, so they are stale unless the matching get...MinMax ran after the data
    ''' changed.
    ''' </summary>
    Public Function getminValue()
        If SLabFEMresults = 1 Then
            Return Dxmin
        ElseIf SLabFEMresults = 2 Then
            Return Dymin
        ElseIf SLabFEMresults = 3 Then
            Return Dzmin
        ElseIf SLabFEMresults = 4 Then
            Return q1min
        ElseIf SLabFEMresults = 5 Then
            Return q2min
        ElseIf SLabFEMresults = 6 Then
            Return m11min
        ElseIf SLabFEMresults = 7 Then
            Return m22min
        ElseIf SLabFEMresults = 8 Then
            Return Recmin
        End If

        Return 0
    End Function
    ''' <summary>
    ''' Mirrors getminValue, returning the upper bound for the selected code, or 0 when the code is
    ''' unknown.
    ''' </summary>
    Public Function getmaxValue()
        If SLabFEMresults = 1 Then
            Return Dxmax
        ElseIf SLabFEMresults = 2 Then
            Return Dymax
        ElseIf SLabFEMresults = 3 Then
            Return Dzmax
        ElseIf SLabFEMresults = 4 Then
            Return q1max
        ElseIf SLabFEMresults = 5 Then
            Return q2max
        ElseIf SLabFEMresults = 6 Then
            Return m11max
        ElseIf SLabFEMresults = 7 Then
            Return m22max
        ElseIf SLabFEMresults = 8 Then
            Return Recmax
        End If

        Return 0
    End Function
End Class
