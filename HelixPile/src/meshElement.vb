''' <summary>
''' Writes the input lines for one mesh element, through PrintLine, to the file opened under number
''' 1, which must be open before any record method runs. The zero-length element writers share one
''' pattern: with no rotation they emit the default axes or an x axis tilted by angle degrees in the
''' x–z plane, and otherwise they push both local axis vectors through rotatePoint before printing
''' them as the orientation. The two PYresponse curves feed both the multilinear material line and
''' the arrays handed back by recordUniaxialMaterialsDeepFEM, and both methods turn down the same
''' degenerate curves. Nodei links the element to a pile node list, and the parallel lists Px, Py
''' and xl drive the point-load lines.
''' </summary>
Class meshElement

    ''' <summary>
    ''' Printed as the element tag in every element line and as the target of the load lines.
    ''' </summary>
    Public id As Single
    ''' <summary>
    ''' Single stores whole numbers exactly only up to 16,777,216, and Nodei is matched against node
    ''' ids with plain equality in the node lookups.
    ''' </summary>
    Public Nodei As Single
    Public Nodej As Single
    Public sectionId As Integer
    ''' <summary>
    ''' Each curve's P and y arrays are read at the same index in every method that uses them.
    ''' </summary>
    Public PYresponsep As PYresponse
    Public PYresponsen As PYresponse
    Public matId As Integer
    ''' <summary>
    ''' Starts True and is cleared by recordUniaxialMaterials when the positive curve is unusable.
    ''' </summary>
    Public enable As Boolean = True
    ''' <summary>
    ''' Stiffness written for both lateral materials by recordLateral.
    ''' </summary>
    Public Klater As Double
    Public matidLat1 As Integer
    Public matidLat2 As Integer

    ''' <summary>
    ''' Px, Py and xl are read at the same index by the load writers, one entry per point load.
    ''' </summary>
    Public Py As New List(Of Single)
    Public Px As New List(Of Single)
    Public Pz As New List(Of Single)
    Public xl As New List(Of Single)
    ''' <summary>
    ''' Uses three materials along directions 1, 2 and 3 with no orientation, so the element keeps
    ''' the default axes.
    ''' </summary>
    Sub recordZeroElement123(mat1, mat2, mat3) 'ZeroL
        PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   " & mat1 & "  " & mat2 & "  " & mat3 & " -dir 1 2 3")
    End Sub

    ''' <summary>
    ''' Angles are in degrees and become radians as angle / 360 * 2π. With rot 0 and a nonzero
    ''' angle, the local x axis is (cos a, 0, sin a) and y stays (0, 1, 0). For angle 90 this gives
    ''' about (0, 0, 1), with the tiny cosine term printed as computed.
    ''' </summary>
    Sub recordZeroElement(materialIDx, dir, angle, Optional rot = 0) 'ZeroL
        If rot = 0 Then
            If angle = 0 Then
                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   " & materialIDx & " -dir " & dir)
                Return
            Else
                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   " & materialIDx & " -dir " & dir & " -orient " & Math.Cos(angle / 360 * 2 * Math.PI) & " 0 " & Math.Sin(angle / 360 * 2 * Math.PI) & " 0 1 0")

            End If
        Else
            ' With a nonzero rot, each axis vector is copied into XL, yl and zl before rotatePoint
            ' and read back after it, so the rotated coordinates come out through those variables.
            Dim axuY, axuH, axuV As Double
            Dim XL, yl, zl As Object
            ' The start vector (1, 0, 0) is what the general formula below gives for angle 0, so
            ' both paths print the same axes for the same inputs.
            If angle = 0 Then
                axuY = 1.0
                axuH = 0.0
                axuV = 0.0
                XL = axuY
                yl = axuH
                zl = axuV
                rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
                axuV = zl
                axuH = yl
                axuY = XL

                ' The local y axis (0, 1, 0) is rotated by the same rot, so both orientation
                ' vectors turn together.
                Dim axu1Y, axu1H, axu1V As Double
                axu1Y = 0.0
                axu1H = 1.0
                axu1V = 0.0
                XL = axu1Y
                yl = axu1H
                zl = axu1V
                Call rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
                axu1V = zl
                axu1H = yl
                axu1Y = XL

                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   " & materialIDx & " -dir " & dir & " -orient " & axuY & " " & axuH & " " & axuV & " " & axu1Y & " " & axu1H & " " & axu1V)
                Return
            End If

            ' The tilted x axis matches the unrotated case before it is rotated by rot.
            axuY = Math.Cos(angle / 360 * 2 * Math.PI)
            axuH = 0.0
            axuV = Math.Sin(angle / 360 * 2 * Math.PI)
            XL = axuY
            yl = axuH
            zl = axuV
            rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
            axuV = zl
            axuH = yl
            axuY = XL

            Dim axu11Y As Double = 0.0
            Dim axu11H As Double = 1.0
            Dim axu11V As Double = 0.0
            XL = axu11Y
            yl = axu11H
            zl = axu11V
            rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
            axu11V = zl
            axu11H = yl
            axu11Y = XL

            PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   " & materialIDx & " -dir " & dir & " -orient " & axuY & " " & axuH & " " & axuV & " " & axu11Y & " " & axu11H & " " & axu11V)

        End If

    End Sub
    ''' <summary>
    ''' Uses the same axis handling as recordZeroElement, but two materials act along directions 1
    ''' and 2 of the one element.
    ''' </summary>
    Sub recordZeroElement3D(materialIDx, materialIDy, angle, rot) 'ZeroL
        If rot = 0 Then
            If angle = 0 Then
                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   " & materialIDx & "  " & materialIDy & " -dir " & 1 & " " & 2)
                Return
            Else
                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   " & materialIDx & "  " & materialIDy & " -dir " & 1 & " " & 2 & " -orient " & Math.Cos(angle / 360 * 2 * Math.PI) & " 0 " & Math.Sin(angle / 360 * 2 * Math.PI) & " 0 1 0")
                Return
            End If
        Else
            Dim axuY, axuH, axuV As Double
            Dim XL, yl, zl As Object
            If angle = 0 Then
                axuY = 1.0
                axuH = 0.0
                axuV = 0.0
                XL = axuY
                yl = axuH
                zl = axuV
                rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
                axuV = zl
                axuH = yl
                axuY = XL
                Dim axu1Y, axu1H, axu1V As Double
                axu1Y = 0.0
                axu1H = 1.0
                axu1V = 0.0
                XL = axu1Y
                yl = axu1H
                zl = axu1V
                Call rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
                axu1V = zl
                axu1H = yl
                axu1Y = XL
                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   " & materialIDx & "  " & materialIDy & " -dir " & 1 & " " & 2 & " -orient " & axuY & " " & axuH & " " & axuV & " " & axu1Y & " " & axu1H & " " & axu1V)
                Return
            End If
            axuY = Math.Cos(angle / 360 * 2 * Math.PI)
            axuH = 0.0
            axuV = Math.Sin(angle / 360 * 2 * Math.PI)
            XL = axuY
            yl = axuH
            zl = axuV
            rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
            axuV = zl
            axuH = yl
            axuY = XL
            Dim axu11Y As Double = 0.0
            Dim axu11H As Double = 1.0
            Dim axu11V As Double = 0.0
            XL = axu11Y
            yl = axu11H
            zl = axu11V
            rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
            axu11V = zl
            axu11H = yl
            axu11Y = XL
            PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   " & materialIDx & "  " & materialIDy & " -dir " & 1 & " " & 2 & " -orient " & axuY & " " & axuH & " " & axuV & " " & axu11Y & " " & axu11H & " " & axu11V)

        End If

    End Sub
    ''' <summary>
    ''' Material tag 10000001 is fixed here. Unlike the other writers, a nonzero angle turns the
    ''' axes in the x–y plane: x = (cos a, sin a, 0) and y = (−sin a, cos a, 0). Angle 90 gives
    ''' about (0, 1, 0) and (−1, 0, 0).
    ''' </summary>
    Sub recordZeroSpring(angle) 'ZeroSpring
        If angle = 0 Then
            PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   10000001 -dir 1")
        Else
            PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   10000001 -dir 1 " & " -orient " & Math.Cos(angle / 360 * 2 * Math.PI) & " " & Math.Sin(angle / 360 * 2 * Math.PI) & " 0 " & -Math.Sin(angle / 360 * 2 * Math.PI) & " " & Math.Cos(angle / 360 * 2 * Math.PI) & " 0")
        End If
    End Sub
    ''' <summary>
    ''' Places two copies of material 10000001 along directions 1 and 2, with the same x–z tilt and
    ''' rotatePoint handling as recordZeroElement3D.
    ''' </summary>
    Sub recordZeroSpring3D(angle, rot) 'ZeroSpring
        If rot = 0 Then
            If angle = 0 Then
                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   10000001 10000001 -dir 1 2")
            Else
                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   10000001 10000001 -dir 1 2" & " -orient " & Math.Cos(angle / 360 * 2 * Math.PI) & " 0 " & Math.Sin(angle / 360 * 2 * Math.PI) & " 0 1 0")
            End If
        Else
            Dim axuY, axuH, axuV As Double
            Dim XL, yl, zl As Object
            If angle = 0 Then
                axuY = 1.0
                axuH = 0.0
                axuV = 0.0
                XL = axuY
                yl = axuH
                zl = axuV
                rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
                axuV = zl
                axuH = yl
                axuY = XL
                Dim axu1Y, axu1H, axu1V As Double
                axu1Y = 0.0
                axu1H = 1.0
                axu1V = 0.0
                XL = axu1Y
                yl = axu1H
                zl = axu1V
                Call rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
                axu1V = zl
                axu1H = yl
                axu1Y = XL
                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   10000001 10000001" & " -dir 1 2" & " -orient " & axuY & " " & axuH & " " & axuV & " " & axu1Y & " " & axu1H & " " & axu1V)

            Else
                axuY = Math.Cos(angle / 360 * 2 * Math.PI)
                axuH = 0.0
                axuV = Math.Sin(angle / 360 * 2 * Math.PI)
                XL = axuY
                yl = axuH
                zl = axuV
                rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
                axuV = zl
                axuH = yl
                axuY = XL
                Dim axu11Y As Double = 0.0
                Dim axu11H As Double = 1.0
                Dim axu11V As Double = 0.0
                XL = axu11Y
                yl = axu11H
                zl = axu11V
                rotatePoint(XL, yl, zl, 0, 0, 0, 0, 0, rot / 360 * 2 * Math.PI)
                axu11V = zl
                axu11H = yl
                axu11Y = XL
                PrintLine(1, "element" & vbTab & "zeroLength " & id & "  " & Nodei & "  " & Nodej & " -mat   10000001 10000001" & " -dir 1 2" & " -orient " & axuY & " " & axuH & " " & axuV & " " & axu11Y & " " & axu11H & " " & axu11V)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds one multilinear elastic material from both curves. The negative curve is walked from
    ''' its last point back to index 1, and the positive curve from index 0 forward. The negative
    ''' curve's index 0 is never written, and the positive curve's first point sits between the two.
    ''' </summary>
    Sub recordUniaxialMaterials()
        ' A positive curve with exactly two points, or an infinite second displacement, disables
        ' the element and writes nothing.
        If PYresponsep.P.Length = 2 Then
            enable = False : Return
        End If
        If Double.IsInfinity(PYresponsep.y(1)) Then
            enable = False
            Return
        End If
        ' Above 69 points in total, every second point is kept. Example: with 40 points on each
        ' side, negative indices 39, 37 … 1 and positive indices 0, 2 … 38 are written, 40 pairs
        ' instead of 79.
        If PYresponsen.P.Length + PYresponsep.P.Length > 69 Then
            Dim msgstrain1, msgstress1 As String
            msgstrain1 = " -strain  "
            msgstress1 = " -stress  "
            For i = 1 To PYresponsen.P.Length - 1 Step 2
                msgstrain1 += "  " & PYresponsen.y(PYresponsen.P.Length - i)
                msgstress1 += "  " & PYresponsen.P(PYresponsen.P.Length - i)
            Next
            For i = 1 To PYresponsep.P.Length Step 2
                msgstrain1 += "  " & PYresponsep.y(i - 1)
                msgstress1 += "  " & PYresponsep.P(i - 1)
            Next
            PrintLine(1, "uniaxialMaterial ElasticMultiLinear " & matId & msgstrain1 & msgstress1)
        Else
            ' At 69 points or fewer every point is written: negative length m and positive length
            ' n give m − 1 + n pairs.
            Dim msgstrain1, msgstress1 As String
            msgstrain1 = " -strain  "
            msgstress1 = " -stress  "
            For i = 1 To PYresponsen.P.Length - 1 Step 1
                msgstrain1 += "  " & PYresponsen.y(PYresponsen.P.Length - i)
                msgstress1 += "  " & PYresponsen.P(PYresponsen.P.Length - i)
            Next
            For i = 1 To PYresponsep.P.Length Step 1
                msgstrain1 += "  " & PYresponsep.y(i - 1)
                msgstress1 += "  " & PYresponsep.P(i - 1)
            Next
            PrintLine(1, "uniaxialMaterial ElasticMultiLinear " & matId & msgstrain1 & msgstress1)
        End If
    End Sub

    ''' <summary>
    ''' Both lateral materials share the stiffness Klater and differ only in tag.
    ''' </summary>
    Sub recordLateral()
        PrintLine(1, "uniaxialMaterial Elastic " & matidLat1 & " " & Klater)
        PrintLine(1, "uniaxialMaterial Elastic " & matidLat2 & " " & Klater)
    End Sub
    ''' <summary>
    ''' Fills P and U with both curves negated, the positive curve first from its last point down to
    ''' index 1, then the negative curve from index 0 up. The arrays are resized before the checks,
    ''' so a False result leaves them sized but zero-filled.
    ''' </summary>
    Function recordUniaxialMaterialsDeepFEM(ByRef P() As Double, ByRef U() As Double) As Boolean
        ' An upper bound of nLen − 1 + pLen − 1 gives nLen + pLen − 1 slots, one per value written
        ' below.
        ReDim P(PYresponsen.P.Length - 1 + PYresponsep.P.Length - 1)
        ReDim U(PYresponsen.P.Length - 1 + PYresponsep.P.Length - 1)

        If PYresponsep.P.Length = 2 Then
            Return False


        ElseIf Double.IsInfinity(PYresponsep.y(1)) Then
            Return False
        Else
            For i = 1 To PYresponsep.P.Length - 1
                U(i - 1) = -PYresponsep.y(PYresponsep.P.Length - i)
                P(i - 1) = -PYresponsep.P(PYresponsep.P.Length - i)
            Next i
            ' Negative points continue at index pLen − 1. Example with pLen 3 and nLen 3: U holds
            ' −p.y(2), −p.y(1), −n.y(0), −n.y(1), −n.y(2).
            For i = 1 To PYresponsen.P.Length
                U(i + PYresponsep.P.Length - 2) = -PYresponsen.y(i - 1)
                P(i + PYresponsep.P.Length - 2) = -PYresponsen.P(i - 1)
            Next i

            Return True

        End If
    End Function
    ''' <summary>
    ''' Runs a linear search for the first pile node whose id equals Nodei. It returns a new
    ''' FEnode3D built from that node's coordinates, or Nothing when no node matches.
    ''' </summary>
    Function getnodeDEEPFEM(PileNodes As List(Of meshNodePY))
        For i = 0 To PileNodes.Count - 1
            If Me.Nodei = PileNodes(i).id Then
                Return New FEnode3D(0, PileNodes(i).x, PileNodes(i).y, PileNodes(i).z, 6)
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the 1-based position of the matching node in PileNodes, not its id. With no match it
    ''' returns Nothing, which becomes 0 if the caller converts it to an integer.
    ''' </summary>
    Function getnodeidDEEPFEM(PileNodes As List(Of meshNodePY))
        For i = 0 To PileNodes.Count - 1
            If Me.Nodei = PileNodes(i).id Then
                Return i + 1
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Writes one beam point load per Py entry, printed as Px, xl, Py for element id. Px and xl
    ''' must hold at least as many entries as Py.
    ''' </summary>
    Sub recordtrapezoidalLoad()
        If Py.Count > 0 Then
            For i = 0 To Py.Count - 1
                PrintLine(1, "eleLoad -ele " & id & " -type -beamPoint " & Px(i) & " " & xl(i) & " " & Py(i))
            Next
        End If

    End Sub
    Sub recordtrapezoidalLoad3D()
        If Py.Count > 0 Then
            ' Stops at the shorter of Py and xl. Px is printed negated, with a 0 placed between it
            ' and xl.
            For i = 0 To Math.Min(Py.Count - 1, xl.Count - 1)
                PrintLine(1, "eleLoad -ele " & id & " -type -beamPoint " & -Px(i) & " " & 0 & " " & xl(i) & " " & Py(i))
            Next
        End If

    End Sub
End Class
