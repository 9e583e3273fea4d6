Partial Module MODwater


    ''' <summary>
    ''' Gives each filled node a starting head and the four-neighbour stencil (case 0). Ny_A(i) is
    ''' the first row filled in column i, raised to at least 1. The left and right zones start at
    ''' column 1 and end at nx - 1, and rows end at ny - 1, which keeps the case-0 neighbours at i±1
    ''' and j±1 inside the array. The head has three zones: GWT.Z left of column nxW1, GWT.Zexc
    ''' right of nxW2, and a transition between them.
    ''' </summary>
    Public Sub Set_FullFlowNodes(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef Pw As GroundWaterPoint(,), ByRef GWT As GroundWaterStageData, ByRef Ny_A() As Integer, ByVal nxW1 As Integer, ByVal nxW2 As Integer, ByVal nyW As Integer, ByRef LeftWallIsActiveB As Boolean)
        ' With a flat water table, the left zone takes zW and the right zone takes zX at every
        ' depth.
        If Not GWT.UseCustomSurface Then
            Dim zW As Double = GWT.Z
            Dim zX As Double = GWT.Zexc
            Dim nx, ny As Integer
            nx = Pw.GetUpperBound(0)
            ny = Pw.GetUpperBound(1)

            Dim i, j As Integer
            ' The loop stops before nxW1, so the left wall column itself belongs to the transition
            ' zone.
            For i = 1 To nxW1 - 1
                For j = System.Math.Max(Ny_A(i), 1) To ny - 1
                    Pw(i, j).H = zW
                    Pw(i, j).Ho = zW
                    Set_StandardGWTboundary(Pw, i, j, 0)
                Next j
            Next i

            Dim myslope As Double
            If LeftWallIsActiveB Then
                ' The head runs in a straight line between the wall columns, measured along X on
                ' row nyW. For zW = 10, zX = 4 and wall columns at X = 0 and X = 6, the slope is
                ' -1, so a node at X = 2 gets 8. Only rows above nyW are filled here, whatever
                ' Ny_A holds for these columns.
                myslope = (zX - zW) / (Pw(nxW2, nyW).X - Pw(nxW1, nyW).X)
                For i = nxW1 To nxW2
                    For j = nyW + 1 To ny - 1
                        Pw(i, j).H = zW + myslope * (Pw(i, j).X - Pw(nxW1, nyW).X)
                        Pw(i, j).Ho = Pw(i, j).H
                        Set_StandardGWTboundary(Pw, i, j, 0)
                    Next j
                Next i
            Else
                ' Uses the same interpolation, but each column starts at its own Ny_A row instead
                ' of nyW + 1.
                myslope = (zX - zW) / (Pw(nxW2, nyW).X - Pw(nxW1, nyW).X)
                For i = nxW1 To nxW2
                    For j = System.Math.Max(Ny_A(i), 1) To ny - 1
                        Pw(i, j).H = zW + myslope * (Pw(i, j).X - Pw(nxW1, nyW).X)
                        Pw(i, j).Ho = Pw(i, j).H
                        Set_StandardGWTboundary(Pw, i, j, 0)
                    Next j
                Next i
            End If
            ' Columns right of nxW2, up to nx - 1, take the excavation-side level zX.
            For i = (nxW2 + 1) To (nx - 1)
                For j = System.Math.Max(Ny_A(i), 1) To ny - 1
                    Pw(i, j).H = zX
                    Pw(i, j).Ho = zX
                    Set_StandardGWTboundary(Pw, i, j, 0)
                Next j
            Next i
        Else
            ' With a custom surface, each column's head is read from GWT.CustomSurface at the X of
            ' that column's row-0 node, so one head applies down the whole column.
            Dim zW As Double = GWT.Z
            Dim zX As Double = GWT.Zexc
            Dim nx, ny As Integer
            nx = Pw.GetUpperBound(0)
            ny = Pw.GetUpperBound(1)

            Dim i, j As Integer
            For i = 1 To nxW1 - 1
                zW = GWT.CustomSurface.Y_Surface(Pw(i, 0).X)
                For j = System.Math.Max(Ny_A(i), 1) To ny - 1
                    Pw(i, j).H = zW
                    Pw(i, j).Ho = zW
                    Set_StandardGWTboundary(Pw, i, j, 0)
                Next j
            Next i

            Dim myslope As Double
            If LeftWallIsActiveB Then
                ' The interpolation end points come from the surface at the two wall columns
                ' rather than from GWT.Z and GWT.Zexc.
                zW = GWT.CustomSurface.Y_Surface(Pw(nxW1, 0).X)
                zX = GWT.CustomSurface.Y_Surface(Pw(nxW2, 0).X)
                myslope = (zX - zW) / (Pw(nxW2, nyW).X - Pw(nxW1, nyW).X)
                For i = nxW1 To nxW2
                    For j = nyW + 1 To ny - 1
                        Pw(i, j).H = zW + myslope * (Pw(i, j).X - Pw(nxW1, nyW).X)
                        Pw(i, j).Ho = Pw(i, j).H
                        Set_StandardGWTboundary(Pw, i, j, 0)
                    Next j
                Next i
            Else
                For i = nxW1 To nxW2
                    ' Here myslope holds a head, not a slope: each column between the walls simply
                    ' follows the surface at its own X.
                    myslope = GWT.CustomSurface.Y_Surface(Pw(i, 0).X)
                    For j = System.Math.Max(Ny_A(i), 1) To ny - 1
                        Pw(i, j).H = myslope
                        Pw(i, j).Ho = Pw(i, j).H
                        Set_StandardGWTboundary(Pw, i, j, 0)
                    Next j
                Next i
            End If
            For i = (nxW2 + 1) To (nx - 1)
                ' As in the left zone, the right zone's head varies by column but not by row.
                zX = GWT.CustomSurface.Y_Surface(Pw(i, 0).X)
                For j = System.Math.Max(Ny_A(i), 1) To ny - 1
                    Pw(i, j).H = zX
                    Pw(i, j).Ho = zX
                    Set_StandardGWTboundary(Pw, i, j, 0)
                Next j
            Next i
        End If


    End Sub

    Public Sub Set_StandardGWTboundary(ByRef Pw(,) As GroundWaterPoint, ByVal iX As Integer, ByVal jY As Integer, ByVal MyCase As Integer)
        ' This subroutine calculates the flow relationship by nodal grid
        ' flow functions.
        Dim n As Integer
        Dim c0 As Double
        Dim dX() As Double
        Dim dY() As Double
        Dim GridDistances() As Double
        Dim kX() As Double
        Dim kY() As Double
        Dim myFr() As Double

        'Variable Trans. Coeff
        'NOTE THAT THE CALCULATION OF Fr WAS CORRECTED AS:
        '
        'NOW CORRECTED:  F.Fr[i] =  F.kx[i]/F.GridDistance[i] / C0
        'NOW CORRECTED:  F.Fr[i] =  F.ky[i]/F.GridDistance[i] / C0
        'NOW CORRECTED:  F.Fr[i] =  2*F.kx[i]/F.GridDistance[i] / C0
        'NOW CORRECTED:  F.Fr[i] =  2*F.ky[i]/F.GridDistance[i] / C0

        'NOTE THAT Fr is calculated as: Fr[i] = k[i]/d[i]/C0

        ' and not as:
        ' ORIGINALLY WRONG:  F.Fr[i] =  F.kx[i]/F.GridDistance[i] /Math.Pow( C0,2.0#)

        Select Case MyCase
            Case 0 '"standard"
                n = 3
                ' ReDim Preserve resizes the arrays on the node so that indices 0 to n exist. n is
                ' the last index, not the count, and shrinking an array drops any entries left
                ' from an earlier, larger stencil.
                ReDim Preserve Pw(iX, jY).Fr(n)
                ReDim Preserve Pw(iX, jY).I(n)
                ReDim Preserve Pw(iX, jY).J(n)
                ReDim GridDistances(n)
                ReDim dX(n)
                ReDim dY(n)
                ReDim kX(n)
                ReDim kY(n)
                ReDim myFr(n)

                ' Left
                Pw(iX, jY).n = n
                Pw(iX, jY).I(0) = iX + 1
                Pw(iX, jY).J(0) = jY
                ' Bottom-Front
                Pw(iX, jY).I(1) = iX
                Pw(iX, jY).J(1) = jY - 1
                ' Right
                Pw(iX, jY).I(2) = iX - 1
                Pw(iX, jY).J(2) = jY
                ' Top-Front
                Pw(iX, jY).I(3) = iX
                Pw(iX, jY).J(3) = jY + 1

                ' Distances are Euclidean between node coordinates, so uneven or skewed spacing
                ' changes the weights.
                For i = 0 To n
                    dX(i) = Math.Abs(Pw(iX, jY).X - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).X)
                    dY(i) = Math.Abs(Pw(iX, jY).Y - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).Y)
                    GridDistances(i) = Math.Sqrt(dX(i) ^ 2.0# + dY(i) ^ 2.0#)
                    kX(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).kx
                    kY(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).ky
                Next i

                ' Each weight is a neighbour's permeability divided by the distance to that
                ' neighbour, divided by the sum c0. With every k = 1 and spacing 1, all
                ' four weights are 0.25.
                c0 = kX(0) / GridDistances(0) + kY(1) / GridDistances(1) + kX(2) / GridDistances(2) + kY(3) / GridDistances(3)
                myFr(0) = kX(0) / GridDistances(0) / c0
                myFr(1) = kY(1) / GridDistances(1) / c0
                myFr(2) = kX(2) / GridDistances(2) / c0
                myFr(3) = kY(3) / GridDistances(3) / c0

                Exit Select
            Case 1 'left
                n = 2
                ReDim Preserve Pw(iX, jY).Fr(n)
                ReDim Preserve Pw(iX, jY).I(n)
                ReDim Preserve Pw(iX, jY).J(n)

                ReDim kX(n)
                ReDim kY(n)
                ReDim myFr(n)
                ReDim dX(n)
                ReDim dY(n)
                ReDim GridDistances(n)

                ' Left
                Pw(iX, jY).n = n
                Pw(iX, jY).I(0) = iX + 1
                Pw(iX, jY).J(0) = jY
                ' Bottom-Front
                Pw(iX, jY).I(1) = iX
                Pw(iX, jY).J(1) = jY - 1
                ' Top-Front
                Pw(iX, jY).I(2) = iX - 1
                Pw(iX, jY).J(2) = jY

                For i = 0 To n
                    dX(i) = Math.Abs(Pw(iX, jY).X - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).X)
                    dY(i) = Math.Abs(Pw(iX, jY).Y - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).Y)
                    GridDistances(i) = Math.Sqrt(dX(i) ^ 2.0# + dY(i) ^ 2.0#)
                    kX(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).kx
                    kY(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).ky
                Next i

                ' There is no (iX, jY + 1) neighbour, so the (iX, jY - 1) term is doubled as its
                ' mirror image. With unit k and spacing, c0 = 4 and the weights are 0.25, 0.5 and
                ' 0.25.
                c0 = kX(0) / GridDistances(0) + kX(2) / GridDistances(2) + 2.0# * kY(1) / GridDistances(1)
                myFr(0) = kX(0) / GridDistances(0) / c0
                myFr(1) = 2.0# * kY(1) / GridDistances(1) / c0
                myFr(2) = kX(2) / GridDistances(2) / c0
                Exit Select
            Case 2 'bottom
                n = 2
                ReDim Preserve Pw(iX, jY).Fr(n)
                ReDim Preserve Pw(iX, jY).I(n)
                ReDim Preserve Pw(iX, jY).J(n)
                ReDim kX(n)
                ReDim kY(n)
                ReDim myFr(n)
                ReDim dX(n)
                ReDim dY(n)
                ReDim GridDistances(n)

                ' Left
                Pw(iX, jY).n = n
                Pw(iX, jY).I(0) = iX + 1
                Pw(iX, jY).J(0) = jY
                ' Bottom-Front
                Pw(iX, jY).I(1) = iX
                Pw(iX, jY).J(1) = jY - 1
                ' Top-Right
                Pw(iX, jY).I(2) = iX
                Pw(iX, jY).J(2) = jY + 1

                For i = 0 To n
                    dX(i) = Math.Abs(Pw(iX, jY).X - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).X)
                    dY(i) = Math.Abs(Pw(iX, jY).Y - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).Y)
                    GridDistances(i) = Math.Sqrt(dX(i) ^ 2.0# + dY(i) ^ 2.0#)
                    kX(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).kx
                    kY(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).ky
                Next i

                ' There is no (iX - 1, jY) neighbour; the (iX + 1, jY) term is doubled instead,
                ' giving weights of 0.5, 0.25 and 0.25 with unit k and spacing.
                c0 = 2.0# * kX(0) / GridDistances(0) + kY(1) / GridDistances(1) + kY(2) / GridDistances(2)
                myFr(0) = 2.0# * kX(0) / GridDistances(0) / c0
                myFr(1) = kY(1) / GridDistances(1) / c0
                myFr(2) = kY(2) / GridDistances(2) / c0
                Exit Select
            Case 3 'right
                n = 2
                ReDim Preserve Pw(iX, jY).Fr(n)
                ReDim Preserve Pw(iX, jY).I(n)
                ReDim Preserve Pw(iX, jY).J(n)
                ReDim kX(n)
                ReDim kY(n)
                ReDim myFr(n)
                ReDim dX(n)
                ReDim dY(n)
                ReDim GridDistances(n)

                ' First Right
                Pw(iX, jY).n = n
                ' Indices 0 and 1 both point to (iX + 1, jY), so that node enters the average
                ' twice.
                Pw(iX, jY).I(0) = iX + 1
                Pw(iX, jY).J(0) = jY

                ' Second Right
                Pw(iX, jY).I(1) = iX + 1
                Pw(iX, jY).J(1) = jY

                ' Bottom-Front
                Pw(iX, jY).I(2) = iX
                Pw(iX, jY).J(2) = jY + 1

                For i = 0 To n
                    dX(i) = Math.Abs(Pw(iX, jY).X - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).X)
                    dY(i) = Math.Abs(Pw(iX, jY).Y - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).Y)
                    GridDistances(i) = Math.Sqrt(dX(i) ^ 2.0# + dY(i) ^ 2.0#)
                    kX(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).kx
                    kY(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).ky
                Next i

                ' With unit k and spacing, c0 = 4 and the weights are 0.25, 0.25 and 0.5, so (iX +
                ' 1, jY) and (iX, jY + 1) each carry half of the average.
                c0 = kX(0) / GridDistances(0) + kX(1) / GridDistances(1) + 2.0# * kY(2) / GridDistances(2)
                myFr(0) = kX(0) / GridDistances(0) / c0
                myFr(1) = kX(1) / GridDistances(1) / c0
                myFr(2) = 2.0# * kY(2) / GridDistances(2) / c0
                Exit Select
            Case 4 'top
                n = 2
                ReDim Preserve Pw(iX, jY).Fr(n)
                ReDim Preserve Pw(iX, jY).I(n)
                ReDim Preserve Pw(iX, jY).J(n)
                ReDim kX(n)
                ReDim kY(n)
                ReDim myFr(n)
                ReDim dX(n)
                ReDim dY(n)
                ReDim GridDistances(n)

                ' Left
                Pw(iX, jY).n = n
                Pw(iX, jY).I(0) = iX
                Pw(iX, jY).J(0) = jY - 1
                ' Bottom-Front
                Pw(iX, jY).I(1) = iX - 1
                Pw(iX, jY).J(1) = jY
                '  : Top
                Pw(iX, jY).I(2) = iX
                Pw(iX, jY).J(2) = jY + 1

                For i = 0 To n
                    dX(i) = Math.Abs(Pw(iX, jY).X - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).X)
                    dY(i) = Math.Abs(Pw(iX, jY).Y - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).Y)
                    GridDistances(i) = Math.Sqrt(dX(i) ^ 2.0# + dY(i) ^ 2.0#)
                    kX(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).kx
                    kY(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).ky
                Next i

                ' There is no (iX + 1, jY) neighbour; the (iX - 1, jY) term is doubled, giving
                ' weights of 0.25, 0.5 and 0.25 with unit values.
                c0 = kY(0) / GridDistances(0) + 2.0# * kX(1) / GridDistances(1) + kY(2) / GridDistances(2)
                myFr(0) = kY(0) / GridDistances(0) / c0
                myFr(1) = 2.0# * kX(1) / GridDistances(1) / c0
                myFr(2) = kY(2) / GridDistances(2) / c0
                Exit Select
            ' Uses only two unscaled neighbours, (iX + 1, jY) and (iX, jY - 1); with equal k/d,
            ' each weighs 0.5.
            Case 5 'SINGLE PILE NODE (LEFT OF CRITICAL WALL)
                n = 1
                ReDim Preserve Pw(iX, jY).Fr(n)
                ReDim Preserve Pw(iX, jY).I(n)
                ReDim Preserve Pw(iX, jY).J(n)
                ReDim kX(n)
                ReDim kY(n)
                ReDim myFr(n)
                ReDim dX(n)
                ReDim dY(n)
                ReDim GridDistances(n)

                ' Right: not present
                Pw(iX, jY).n = n
                Pw(iX, jY).I(0) = iX + 1
                Pw(iX, jY).J(0) = jY

                '   Bottom-Front
                Pw(iX, jY).I(1) = iX
                Pw(iX, jY).J(1) = jY - 1

                For i = 0 To n
                    dX(i) = Math.Abs(Pw(iX, jY).X - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).X)
                    dY(i) = Math.Abs(Pw(iX, jY).Y - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).Y)
                    GridDistances(i) = Math.Sqrt(dX(i) ^ 2.0# + dY(i) ^ 2.0#)
                    kX(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).kx
                    kY(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).ky
                Next i
                c0 = kX(0) / GridDistances(0) + kY(1) / GridDistances(1)
                myFr(0) = kX(0) / GridDistances(0) / c0
                myFr(1) = kY(1) / GridDistances(1) / c0
                Exit Select
            ' Mirrors case 5 using (iX, jY - 1) and (iX - 1, jY).
            Case 6 'SINGLE PILE NODE (RIGHT OF CRITICAL WALL)
                n = 1
                ReDim Preserve Pw(iX, jY).Fr(n)
                ReDim Preserve Pw(iX, jY).I(n)
                ReDim Preserve Pw(iX, jY).J(n)
                ReDim kX(n)
                ReDim kY(n)
                ReDim myFr(n)
                ReDim dX(n)
                ReDim dY(n)
                ReDim GridDistances(n)

                ' Right: not present
                Pw(iX, jY).n = n

                '   Bottom-Front
                Pw(iX, jY).I(0) = iX
                Pw(iX, jY).J(0) = jY - 1

                ' Left
                Pw(iX, jY).I(1) = iX - 1
                Pw(iX, jY).J(1) = jY

                For i = 0 To n
                    dX(i) = Math.Abs(Pw(iX, jY).X - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).X)
                    dY(i) = Math.Abs(Pw(iX, jY).Y - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).Y)
                    GridDistances(i) = Math.Sqrt(dX(i) ^ 2.0# + dY(i) ^ 2.0#)
                    kX(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).kx
                    kY(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).ky
                Next i
                c0 = kY(0) / GridDistances(0) + kX(1) / GridDistances(1)
                myFr(0) = kY(0) / GridDistances(0) / c0
                myFr(1) = kX(1) / GridDistances(1) / c0
                Exit Select
            Case 7 'DOUBLE PILE NODE (LEFT OF CRITICAL WALL)
                n = 3

                ReDim Preserve Pw(iX, jY).Fr(n)
                ReDim Preserve Pw(iX, jY).I(n)
                ReDim Preserve Pw(iX, jY).J(n)
                ReDim kX(n)
                ReDim kY(n)
                ReDim myFr(n)
                ReDim dX(n)
                ReDim dY(n)
                ReDim GridDistances(n)

                ' Right: not present
                Pw(iX, jY).n = n
                Pw(iX, jY).I(0) = iX + 1
                Pw(iX, jY).J(0) = jY
                ' Left Upper From Ny(i): not present
                ' Left Right
                Pw(iX, jY).I(1) = iX
                Pw(iX, jY).J(1) = jY - 1
                '   Bottom-Front
                Pw(iX, jY).I(2) = iX - 1
                Pw(iX, jY).J(2) = jY
                '  : Top
                Pw(iX, jY).I(3) = iX
                Pw(iX, jY).J(3) = jY + 1

                For i = 0 To n
                    dX(i) = Math.Abs(Pw(iX, jY).X - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).X)
                    dY(i) = Math.Abs(Pw(iX, jY).Y - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).Y)
                    GridDistances(i) = Math.Sqrt(dX(i) ^ 2.0# + dY(i) ^ 2.0#)
                    kX(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).kx
                    kY(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).ky
                Next i

                ' The (iX + 1, jY) and (iX, jY - 1) terms are halved. With unit k and spacing, c0
                ' = 3, giving weights of 1/6, 1/6, 1/3 and 1/3.
                c0 = 0.5 * kX(0) / GridDistances(0) + 0.5 * kY(1) / GridDistances(1) + kX(2) / GridDistances(2) + kY(3) / GridDistances(3)
                myFr(0) = 0.5 * kX(0) / GridDistances(0) / c0
                myFr(1) = 0.5 * kY(1) / GridDistances(1) / c0
                myFr(2) = kX(2) / GridDistances(2) / c0
                myFr(3) = kY(3) / GridDistances(3) / c0
                Exit Select
            Case 8 'DOUBLE PILE NODE (RIGHT OF CRITICAL WALL)
                n = 3

                ReDim Preserve Pw(iX, jY).Fr(n)
                ReDim Preserve Pw(iX, jY).I(n)
                ReDim Preserve Pw(iX, jY).J(n)
                ReDim kX(n)
                ReDim kY(n)
                ReDim myFr(n)
                ReDim dX(n)
                ReDim dY(n)
                ReDim GridDistances(n)

                ' Right: not present
                Pw(iX, jY).n = n
                Pw(iX, jY).I(0) = iX + 1
                Pw(iX, jY).J(0) = jY
                ' Left Upper From Ny(i): not present
                ' Left Right
                Pw(iX, jY).I(1) = iX
                Pw(iX, jY).J(1) = jY - 1
                '   Bottom-Front
                Pw(iX, jY).I(2) = iX - 1
                Pw(iX, jY).J(2) = jY
                '  : Top
                Pw(iX, jY).I(3) = iX
                Pw(iX, jY).J(3) = jY + 1

                For i = 0 To n
                    dX(i) = Math.Abs(Pw(iX, jY).X - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).X)
                    dY(i) = Math.Abs(Pw(iX, jY).Y - Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).Y)
                    GridDistances(i) = Math.Sqrt(dX(i) ^ 2.0# + dY(i) ^ 2.0#)
                    kX(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).kx
                    kY(i) = Pw(Pw(iX, jY).I(i), Pw(iX, jY).J(i)).ky
                Next i

                ' Here the (iX, jY - 1) and (iX - 1, jY) terms are halved instead, so unit values
                ' give weights of 1/3, 1/6, 1/6 and 1/3.
                c0 = kX(0) / GridDistances(0) + 0.5 * kY(1) / GridDistances(1) + 0.5 * kX(2) / GridDistances(2) + kY(3) / GridDistances(3)
                myFr(0) = kX(0) / GridDistances(0) / c0
                myFr(1) = 0.5 * kY(1) / GridDistances(1) / c0
                myFr(2) = 0.5 * kX(2) / GridDistances(2) / c0
                myFr(3) = kY(3) / GridDistances(3) / c0
                Exit Select
        End Select

        ' Fill
        For i = 0 To n
            Pw(iX, jY).Fr(i) = myFr(i)
        Next i
    End Sub

    ''' <summary>
    ''' A Jacobi-style solver that runs nIter + 1 sweeps, because the loop goes from 0 to nIter
    ''' inclusive. In each sweep, every active node without a defined head gets H = the sum of Fr(i)
    ''' times the neighbour's Ho. Only after the whole sweep is H copied into Ho, so the result does
    ''' not depend on visiting order. Nodes with DefinedHead keep their head and act as fixed
    ''' boundaries, and Ho must hold the starting heads before the first call.
    ''' </summary>
    Public Sub Perform_FiniteDifferenceFlowIterations(ByRef Pw(,) As GroundWaterPoint, ByVal nIter As Integer, ByRef Ny_A() As Integer)
        Dim i As Integer
        Dim nx, ny As Integer
        nx = Pw.GetUpperBound(0)
        ny = Pw.GetUpperBound(1)


        Dim j As Integer
        For j = 0 To nIter

            Dim myH, myFrSum As Double

            For an = 0 To nx
                ' At the first and last column, a defined head in row ny - 1 is carried up to row
                ' ny, so that column's top node is also held fixed.
                If (an = nx Or an = 0) AndAlso Pw(an, ny - 1).DefinedHead Then
                    Pw(an, ny).DefinedHead = True
                End If
                ' Rows are swept from Ny_A(an) to ny; nodes outside this range are neither updated
                ' nor copied.
                For jn = Ny_A(an) To ny
                    If (Pw(an, jn).IsActive AndAlso Not Pw(an, jn).DefinedHead) Then
                        myH = 0#
                        myFrSum = 0#
                        ' n is the last stencil index, so the loop visits every neighbour once.
                        ' The neighbour heads come from Ho, the previous sweep's values.
                        For i = 0 To Pw(an, jn).n Step 1
                            'Debug purpose
                            Dim TestP As GroundWaterPoint = Pw(Pw(an, jn).I(i), Pw(an, jn).J(i))
                            myH += Pw(Pw(an, jn).I(i), Pw(an, jn).J(i)).Ho * Pw(an, jn).Fr(i)
                            myFrSum = myFrSum + Pw(an, jn).Fr(i)
                        Next i

                        If Double.IsNaN(myH) Then
                            myFrSum = myFrSum
                        End If
                        Pw(an, jn).H = myH
                        ' After averaging, a node with HasMaxHead is capped at MaxHead; for
                        ' example, an average of 12 with MaxHead 10 stores 10.
                        If Pw(an, jn).HasMaxHead Then
                            Pw(an, jn).H = Math.Min(Pw(an, jn).H, Pw(an, jn).MaxHead)
                        End If
                    End If
                Next jn
            Next an

            ' Copying H to Ho only at this point keeps nodes updated early in a sweep from
            ' influencing the rest of that sweep.
            For i2 = 0 To nx
                For j2 = Ny_A(i2) To ny
                    Pw(i2, j2).Ho = Pw(i2, j2).H
                Next j2
            Next i2

        Next j
    End Sub


    ''' <summary>
    ''' Reads heads for stage stg from finite-element results instead of iterating. The triangles
    ''' for the first results folder are sampled by ImportHeadFromFEM at each node's X and Y.
    ''' </summary>
    Public Sub Perform_FiniteDifferenceFlowIterationsFEM(ByRef DS As DesignSection, ByRef stg As Integer, ByRef Pw(,) As GroundWaterPoint)
        Dim myFEM As List(Of ResultTriangle) = DS.femInteractorSYS.CreatePostProcessTriangles(DS.FEMgetRegultsFolder(0), 0, stg, DS)
        Dim i, ny As Integer
        i = Pw.GetUpperBound(0)
        ny = Pw.GetUpperBound(1)


        For ik As Integer = 0 To i
            For jn As Integer = 0 To ny
                ' Covers the whole array, not just the Ny_A range; inactive nodes and nodes with a
                ' defined head keep their head.
                If Pw(ik, jn).IsActive AndAlso Not Pw(ik, jn).DefinedHead Then
                    ' Only H is written here; Ho keeps its old value.
                    Pw(ik, jn).H = ImportHeadFromFEM(myFEM, Pw(ik, jn).X, Pw(ik, jn).Y)
                End If
            Next jn
        Next ik
    End Sub

End Module
