''' <summary>
''' Models a spring fixed at plan point (xc, yc), with constant stiffnesses Kx, Ky, Kz or, per
''' direction, a user-supplied displacement-force curve set through the Adduserdefined methods.
''' record finds the model node at that point and writes three uniaxial materials and a zeroLength
''' element in OpenSees command syntax to file number 1, which the caller must already have open; it
''' advances the caller's material and element counters. WriteToXML and ReadFromXML round-trip only
''' the name, position and constant stiffnesses. Draw renders the spring as two zigzag symbols with
''' a dot and its name.
''' </summary>
Public Class slabSpring

    Public name As String = ""
    ''' <summary>
    ''' Set by record to the element number it wrote; left unchanged when no node matches the spring
    ''' position.
    ''' </summary>
    Public ELid As Integer ' the id of the element in Openseeds if the surface is selected
    Public Kx, Ky, Kz As Double ' fixed part of slab spring
    Public xc As Double
    Public yc As Double

    Public userdefinedx As Boolean = False
    Public userdefinedy As Boolean = False
    Public userdefinedz As Boolean = False

    ''' <summary>
    ''' record walks ux.Count and reads fx at the same index, so each force list must be at least as
    ''' long as its displacement list.
    ''' </summary>
    Private ux As New List(Of Double)
    Private uy As New List(Of Double)
    Private uz As New List(Of Double)

    Private fx As New List(Of Double)
    Private fy As New List(Of Double)
    Private fz As New List(Of Double)

    Public SideIndex As Integer = -1
    Public WresIndex As Integer = -1

    Public FKo() As Double
    Public FKact() As Double

    Public FKpass() As Double

    Public Rx(), Ry(), Rz() As Double


    Sub New()

    End Sub

    Sub New(Kx As Double, Ky As Double, Kz As Double, xc As Double, yc As Double)
        Me.Kx = Kx
        Me.Ky = Ky
        Me.Kz = Kz
        Me.xc = xc
        Me.yc = yc
    End Sub

    Sub AdduserdefinedX(ux As List(Of Double), fx As List(Of Double))
        userdefinedx = True
        ' Keeps the caller's list objects rather than copies, so later edits to them change what
        ' record writes.
        Me.ux = ux
        Me.fx = fx
    End Sub

    ''' <summary>
    ''' ReDim Preserve gives indices 0 to nST (nST + 1 entries) and keeps existing values, so nST 4
    ''' gives five entries.
    ''' </summary>
    Sub ResizeThrusts(nST As Integer)
        ReDim Preserve FKact(nST)
        ReDim Preserve FKo(nST)
        ReDim Preserve FKpass(nST)
    End Sub

    ''' <summary>
    ''' Without Preserve, earlier results are discarded and every entry restarts at zero.
    ''' </summary>
    Sub ResizeResults(nST As Integer)
        ReDim Rx(nST)
        ReDim Ry(nST)
        ReDim Rz(nST)
    End Sub
    Sub Adduserdefinedy(uy As List(Of Double), fy As List(Of Double))
        userdefinedy = True
        Me.uy = uy
        Me.fy = fy
    End Sub

    Sub Adduserdefinedz(uz As List(Of Double), fz As List(Of Double))
        userdefinedz = True
        Me.uz = uz
        Me.fz = fz
    End Sub



    Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
        x.WriteStartElement("SlabSpring")
        x.WriteElementString("name", name)
        x.WriteElementString("xc", xc)
        x.WriteElementString("yc", yc)


        x.WriteElementString("Kx", Kx)
        x.WriteElementString("Ky", Ky)
        x.WriteElementString("Kz", Kz)
        x.WriteEndElement()


    End Sub
    ''' <summary>
    ''' Copies position and stiffnesses only; the copy's name, user-defined flags, curves and index
    ''' fields keep their defaults.
    ''' </summary>
    Public Function copyme()
        Dim ss As New slabSpring
        ss.xc = xc
        ss.yc = yc
        ss.Kx = Kx
        ss.Ky = Ky
        ss.Kz = Kz
        Return ss
    End Function
    Sub ReadFromXML(ByRef XL As Xml.XmlNode)


        ' Unknown child elements are ignored, and a missing one leaves that field at its current
        ' value.
        For Each XNc As Xml.XmlNode In XL.ChildNodes
            Select Case XNc.LocalName
                Case "name"
                    name = XNc.InnerText
                Case "xc"
                    xc = CDbl(XNc.InnerText)
                Case "yc"
                    yc = CDbl(XNc.InnerText)
                Case "Kx"
                    Kx = CDbl(XNc.InnerText)
                Case "Ky"
                    Ky = CDbl(XNc.InnerText)
                Case "Kz"
                    Kz = CDbl(XNc.InnerText)

            End Select
        Next


    End Sub
    Public Sub record(ByRef nodes, ByRef eleid, ByRef matid, ByRef nodei)
        Dim nodeid As Integer = -1
        ' Matches the first node whose X and Y equal xc and yc after rounding to 5 decimals, so a
        ' node at 2.000004 matches xc 2.0.
        For i As Integer = 0 To nodes.Count - 1
            If (Math.Round(nodes(i).X, 5) = Math.Round(xc, 5) And Math.Round(nodes(i).Y, 5) = Math.Round(yc, 5)) Then
                nodeid = nodes(i).id
                Exit For
            End If
        Next
        ' Materials matid + 1, + 2, + 3 feed directions 1, 2 and 3 of the element below.
        If nodeid > -1 Then
            If userdefinedx Then
                Dim ux1 As String = ""
                Dim Fx1 As String = ""
                ' Builds space-separated lists, e.g. ux {0, 1} and fx {0, 50} give " 0 1" and " 0
                ' 50".
                For i = 0 To ux.Count - 1
                    ux1 = ux1 & " " & ux.Item(i)
                    Fx1 = Fx1 & " " & fx.Item(i)
                Next
                PrintLine(1, "uniaxialMaterial ElasticMultiLinear " & matid + 1 & " -strain " & ux1 & " -stress " & Fx1)

            Else

                PrintLine(1, "uniaxialMaterial Elastic " & matid + 1 & "  " & Kx)

            End If
            If userdefinedy Then
                Dim uy1 As String = ""
                Dim fy1 As String = ""
                For i = 0 To uy.Count - 1
                    uy1 = uy1 & " " & uy.Item(i)
                    fy1 = fy1 & " " & fy.Item(i)
                Next
                PrintLine(1, "uniaxialMaterial ElasticMultiLinear " & matid + 2 & " -strain " & uy1 & " -stress " & fy1)
            Else

                PrintLine(1, "uniaxialMaterial Elastic " & matid + 2 & "  " & Ky)

            End If
            If userdefinedz Then
                Dim uz1 As String = ""
                Dim fz1 As String = ""
                For i = 0 To uz.Count - 1
                    uz1 = uz1 & " " & uz.Item(i)
                    fz1 = fz1 & " " & fz.Item(i)
                Next
                PrintLine(1, "uniaxialMaterial ElasticMultiLinear " & matid + 3 & " -strain " & uz1 & " -stress " & fz1)
            Else
                PrintLine(1, "uniaxialMaterial Elastic " & matid + 3 & "  " & Kz)
            End If

            ' With a y curve the node order is nodei then nodeid; otherwise nodeid comes first.
            If userdefinedy Then
                PrintLine(1, "element" & vbTab & "zeroLength " & eleid + 1 & "  " & nodei & "  " & nodeid & " -mat " & "  " & matid + 1 & "  " & matid + 2 & "  " & matid + 3 & " -dir 1 2 3 ")
            Else
                PrintLine(1, "element" & vbTab & "zeroLength " & eleid + 1 & "  " & nodeid & "  " & nodei & " -mat " & "  " & matid + 1 & "  " & matid + 2 & "  " & matid + 3 & " -dir 1 2 3 ")
            End If
            ELid = eleid + 1
        End If
        ' The counters are ByRef and advance even when no node matched, so the caller's numbering
        ' moves by three materials and one element for each spring.
        matid = matid + 3
        eleid = eleid + 1
    End Sub


    Friend Sub Draw(ByRef g As Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, MyN As Integer, Xo As Double, Yo As Double, ByRef MyI As MODprojectInfo.ProjectInformation, Optional FootingTHETA As Double = 0)
        With MyI
            .Left = MyG.Xmin
            .Right = MyG.Xmax
            .Top = MyG.Ymax
            .Bottom = MyG.Ymin
        End With
        ' Both axes use ScaleX, and y is flipped because screen y grows downward; Xo 10, xc 3,
        ' Xmin 1, ScaleX 20 gives xi 50.
        Dim xi As Integer = Xo + (xc - MyG.Xmin) * MyG.ScaleX
        Dim yi As Integer = Yo + (MyG.Ymax - yc) * MyG.ScaleX
        Dim dx As Double = 40
        Dim dy As Double = 10
        ' A zigzag in unit coordinates, scaled by dx along the spring and dy across it.
        Dim Xb() As Double = {0.0, 0.1, 0.2, 0.3, 0.4, 0.5, 0.6, 0.7, 0.8, 1}
        Dim Yb() As Double = {0.0, 0, 0.75, -0.55, 0.75, -0.55, 0.75, -0.55, 0, 0}

        ' Upper bound 9 gives nine segments, from point 0 to point 9.
        For i = 0 To Xb.GetUpperBound(0) - 1
            g.DrawLine(Pens.Black, New Point(xi + Xb(i) * dx, yi + Yb(i) * dy), New Point(xi + Xb(i + 1) * dx, yi + Yb(i + 1) * dy))
        Next
        g.DrawLine(Pens.Black, New Point(xi + dx, yi + dy), New Point(xi + dx, yi - dy))


        For i = 0 To Xb.GetUpperBound(0) - 1
            ' Swapping Xb and Yb draws the same zigzag pointing down, closed by the bar below.
            g.DrawLine(Pens.Black, New Point(xi + Yb(i) * dy, yi + Xb(i) * dx), New Point(xi + Yb(i + 1) * dy, yi + Xb(i + 1) * dx))
        Next
        g.DrawLine(Pens.Black, New Point(xi + dy, yi + dx), New Point(xi - dy, yi + dx))



        ' An 8-pixel dot centred on the spring point, with its name drawn just above and to the
        ' left.
        g.FillEllipse(Brushes.Black, xi - 4, yi - 4, 8, 8)
        Using nameFont As New Font("Arial", 8, FontStyle.Regular)
            g.DrawString(name, nameFont, Brushes.Black, xi - 4, yi - 10)
        End Using

    End Sub

End Class
