''' <summary>
''' Builds the ballast-and-sleeper part of a 3D finite-element model along a track alignment given
''' as matching x, y, z point lists. Ballast layers are stacked with AddBallast, and AddInterface
''' collects the subsoil nodes lying on the base of the lowest layer. constructModel then takes from
''' a shared mesh every node and element that falls inside a layer, renumbers them from the caller's
''' running NodeId and EleId counters, and pairs each interface subsoil node with the ballast node
''' at the same coordinates. recordStage and record write the stored elements, nodes and ties to the
''' solver input, and importsoilDisplacement reads nodal displacements back from result files in the
''' same node order. The x, y, z lists and the isActive array passed to the constructor are held by
''' reference, so later changes made by the caller are seen here.
''' </summary>
Public Class FEtrack3D
    Public x As List(Of Double) = New List(Of Double)
    Public y As List(Of Double) = New List(Of Double)
    Public z As List(Of Double) = New List(Of Double)
    Dim IsSymmetric As Boolean = True

    Public isActive() As Boolean
    Dim ballastLayers As List(Of FEballastLayer3D) = New List(Of FEballastLayer3D)
    Public BallastNodes As List(Of FEnode3D) = New List(Of FEnode3D)
    Public BallastInterface_Subsoil As List(Of FEnode3D) = New List(Of FEnode3D)
    Public BallastInterface_Ballast As List(Of Integer) = New List(Of Integer)
    Public BallastElements As List(Of FEquadTetrahedral3D) = New List(Of FEquadTetrahedral3D)
    Dim Sleepers As List(Of FEsleeper3D) = New List(Of FEsleeper3D)
    Private graphicObjects3dSoil_mesh As List(Of GraphicsObjectInt) = New List(Of GraphicsObjectInt)
    Private graphicObjects3dSoil_post As List(Of GraphicsObjectInt) = New List(Of GraphicsObjectInt)
    Private SoilResults As soilMediumResults3D = New soilMediumResults3D
    Sub New(ByRef x As List(Of Double), ByRef y As List(Of Double), ByRef z As List(Of Double), ByRef isActive() As Boolean)
        Me.x = x
        Me.y = y
        Me.z = z
        Me.isActive = isActive
    End Sub
    Friend Sub AddBallast(ByRef width_b As Double, ByRef Width_U As Double, ByRef H As Double, ByRef matid As Integer, ByRef soil As MODsoils.Soil)
        Dim top As Double = 0.0R
        For i = 0 To ballastLayers.Count - 1
            top = top + ballastLayers(i).H
        Next
        ballastLayers.Add(New FEballastLayer3D(x, y, z, top, width_b, Width_U, H, matid, soil))
    End Sub
    Sub AddSleepers(ByRef H_sleeper As Double,
                            ByRef W_sleeper As Double,
                            ByRef L_sleeper As Double,
                            ByRef Sgauge As Double,
        ByRef S_sleeper As Double, ByRef E As Double, ByRef v As Double)
        Dim length As Double = 0.0R
        Dim L As List(Of Double) = New List(Of Double)
        Dim z_ballast As Double = 0.0
        Dim x_sl As Double
        Dim Y_sl As Double
        Dim Z_sl As Double
        Dim x_Disp As Double
        For hh = 0 To ballastLayers.Count - 1
            z_ballast = z_ballast + ballastLayers(hh).H
        Next
        L.Add(0.0)
        For i = 1 To x.Count - 1
            length = length + Math.Sqrt((x(i) - x(i - 1)) ^ 2 + (y(i) - y(i - 1)) ^ 2 + (z(i) - z(i - 1)) ^ 2)
            L.Add(length)
        Next

        Dim nsleep As Integer = CInt(Math.Floor(length / S_sleeper))
        x_Disp = S_sleeper

        For i = 1 To nsleep
            For j = 1 To L.Count - 1
                If x_Disp <= L(j) Then
                    x_sl = x(j - 1) + (x_Disp - L(j - 1)) / (L(j) - L(j - 1)) * (x(j) - x(j - 1))
                    Y_sl = y(j - 1) + (x_Disp - L(j - 1)) / (L(j) - L(j - 1)) * (y(j) - y(j - 1))
                    Z_sl = z(j - 1) + (x_Disp - L(j - 1)) / (L(j) - L(j - 1)) * (z(j) - z(j - 1)) + z_ballast
                    Dim x_slL(2) As Double
                    Dim y_slL(2) As Double
                    Dim z_slL(2) As Double
                    calcLocalCoordinates(x_slL, y_slL, z_slL, x(j - 1), y(j - 1), z(j - 1), x(j), y(j), z(j))
                    Sleepers.Add(New FEsleeper3D(x_sl, Y_sl, Z_sl, x_slL, y_slL, z_slL, W_sleeper, L_sleeper, H_sleeper, Sgauge, E, v))
                    Exit For
                End If
            Next

            x_Disp = x_Disp + S_sleeper
        Next
    End Sub
    Sub calcLocalCoordinates(ByRef xlocal() As Double, ByRef ylocal() As Double, ByRef zlocal() As Double, x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double)
        Dim l As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)
        xlocal = {(x2 - x1) / l, (y2 - y1) / l, (z2 - z1) / l}

        Dim prov() As Double = {0, 0, 1}
        zlocal(0) = prov(0) - xlocal(0) * LinearAlgebra3D.dotproduct3D(prov, xlocal)
        zlocal(1) = prov(1) - xlocal(1) * LinearAlgebra3D.dotproduct3D(prov, xlocal)
        zlocal(2) = prov(2) - xlocal(2) * LinearAlgebra3D.dotproduct3D(prov, xlocal)
        ylocal = LinearAlgebra3D.crossproduct3D(xlocal, zlocal)
    End Sub
    Function calculateTop() As Double
        Dim ballastHeight As Double
        Dim maxz As Double
        For hh = 0 To ballastLayers.Count - 1
            ballastHeight = ballastHeight + ballastLayers(hh).H
        Next
        maxz = -1000000
        For i = 0 To z.Count - 1
            maxz = Math.Max(maxz, z(i) + ballastHeight)
        Next

        Return maxz


    End Function

    Sub AddMesh(ByRef Mesh3D As Gmsh3D)
        For i = 0 To ballastLayers.Count - 1
            ballastLayers(i).AddMesh(Mesh3D)
        Next

        For i = 0 To Sleepers.Count - 1
        Next


    End Sub

    Sub constructModel(ByRef mesh3D As Gmsh3D, ByRef Nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        ConstructModelBallast(mesh3D, Nodes, NodeId, EleId, geotol)
    End Sub

    Sub ConstructModelBallast(ByRef mesh3D As Gmsh3D, ByRef Nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        Dim SlabMeshBinary(mesh3D.nodes.Count) As Integer
        constructNodes(SlabMeshBinary, mesh3D, NodeId, geotol)
        For i = 0 To BallastNodes.Count - 1
            Nodes.Add(BallastNodes(i))
        Next


        For i = 0 To mesh3D.TetraQuadElements.Count - 1
            For j = 0 To ballastLayers.Count - 1
                If ballastLayers(j).pointInVolume(mesh3D.TetraQuadElements(i).xc, mesh3D.TetraQuadElements(i).yc, mesh3D.TetraQuadElements(i).zc) Then
                    BallastElements.Add(DirectCast(mesh3D.TetraQuadElements(i).copyme, FEquadTetrahedral3D))
                    BallastElements(BallastElements.Count - 1).eleId = EleId + 1
                    BallastElements(BallastElements.Count - 1).N1.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N1.id)
                    BallastElements(BallastElements.Count - 1).N2.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N2.id)
                    BallastElements(BallastElements.Count - 1).N3.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N3.id)
                    BallastElements(BallastElements.Count - 1).N4.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N4.id)
                    BallastElements(BallastElements.Count - 1).N5.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N5.id)
                    BallastElements(BallastElements.Count - 1).N6.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N6.id)
                    BallastElements(BallastElements.Count - 1).N7.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N7.id)
                    BallastElements(BallastElements.Count - 1).N8.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N8.id)
                    BallastElements(BallastElements.Count - 1).N9.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N9.id)
                    BallastElements(BallastElements.Count - 1).N10.id = SlabMeshBinary(BallastElements(BallastElements.Count - 1).N10.id)
                    ballastLayers(j).ApplySoilProperties(BallastElements(BallastElements.Count - 1))
                    EleId = EleId + 1
                    Exit For
                End If
            Next
        Next
        For i = 0 To BallastInterface_Subsoil.Count - 1
            For j = 0 To BallastNodes.Count - 1
                If BallastInterface_Subsoil(i).x = BallastNodes(j).x AndAlso BallastInterface_Subsoil(i).y = BallastNodes(j).y AndAlso BallastInterface_Subsoil(i).z = BallastNodes(j).z Then
                    BallastInterface_Ballast.Add(j)
                    Exit For
                End If
            Next
        Next

    End Sub
    Sub verifyElement(ByRef tt As FEquadTetrahedral3D, ByRef Nodes As List(Of FEnode3D))
        If tt.N1.x <> Nodes(tt.N1.id - 1).x Then MsgBox("gg")
        If tt.N1.y <> Nodes(tt.N1.id - 1).y Then MsgBox("gg")
        If tt.N1.z <> Nodes(tt.N1.id - 1).z Then MsgBox("gg")

        If tt.N2.x <> Nodes(tt.N2.id - 1).x Then MsgBox("gg")
        If tt.N2.y <> Nodes(tt.N2.id - 1).y Then MsgBox("gg")
        If tt.N2.z <> Nodes(tt.N2.id - 1).z Then MsgBox("gg")

        If tt.N3.x <> Nodes(tt.N3.id - 1).x Then MsgBox("gg")
        If tt.N3.y <> Nodes(tt.N3.id - 1).y Then MsgBox("gg")
        If tt.N3.z <> Nodes(tt.N3.id - 1).z Then MsgBox("gg")

        If tt.N4.x <> Nodes(tt.N4.id - 1).x Then MsgBox("gg")
        If tt.N4.y <> Nodes(tt.N4.id - 1).y Then MsgBox("gg")
        If tt.N4.z <> Nodes(tt.N4.id - 1).z Then MsgBox("gg")

        If tt.N5.x <> Nodes(tt.N5.id - 1).x Then MsgBox("gg")
        If tt.N5.y <> Nodes(tt.N5.id - 1).y Then MsgBox("gg")
        If tt.N5.z <> Nodes(tt.N5.id - 1).z Then MsgBox("gg")

        If tt.N6.x <> Nodes(tt.N6.id - 1).x Then MsgBox("gg")
        If tt.N6.y <> Nodes(tt.N6.id - 1).y Then MsgBox("gg")
        If tt.N6.z <> Nodes(tt.N6.id - 1).z Then MsgBox("gg")

        If tt.N7.x <> Nodes(tt.N7.id - 1).x Then MsgBox("gg")
        If tt.N7.y <> Nodes(tt.N7.id - 1).y Then MsgBox("gg")
        If tt.N7.z <> Nodes(tt.N7.id - 1).z Then MsgBox("gg")

        If tt.N8.x <> Nodes(tt.N8.id - 1).x Then MsgBox("gg")
        If tt.N8.y <> Nodes(tt.N8.id - 1).y Then MsgBox("gg")
        If tt.N8.z <> Nodes(tt.N8.id - 1).z Then MsgBox("gg")

        If tt.N9.x <> Nodes(tt.N9.id - 1).x Then MsgBox("gg")
        If tt.N9.y <> Nodes(tt.N9.id - 1).y Then MsgBox("gg")
        If tt.N9.z <> Nodes(tt.N9.id - 1).z Then MsgBox("gg")

        If tt.N10.x <> Nodes(tt.N10.id - 1).x Then MsgBox("gg")
        If tt.N10.y <> Nodes(tt.N10.id - 1).y Then MsgBox("gg")
        If tt.N10.z <> Nodes(tt.N10.id - 1).z Then MsgBox("gg")


    End Sub
    Sub constructNodes(ByRef SlabMeshBinary() As Integer, ByRef mesh3D As Gmsh3D, ByRef NodeId As Integer, ByRef geotol As Double)
        For i = 0 To SlabMeshBinary.GetUpperBound(0)
            SlabMeshBinary(i) = -100
        Next
        For i = 0 To mesh3D.nodes.Count - 1
            For j = 0 To ballastLayers.Count - 1
                If ballastLayers(j).pointInVolume(mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z) Then
                    BallastNodes.Add(New FEnode3D(NodeId + 1, mesh3D.nodes(i).x, mesh3D.nodes(i).y, mesh3D.nodes(i).z, 3))
                    SlabMeshBinary(mesh3D.nodes(i).id) = NodeId + 1

                    NodeId = NodeId + 1
                    Exit For
                End If
            Next
        Next
    End Sub


    Friend Sub AddInterface(ByRef system As systematicFEMmodel3D)
        If ballastLayers.Count > 0 Then

            Dim Ballastbase As New FEplane3D(ballastLayers.Item(0).Ni(0).x,
                                   ballastLayers.Item(0).Ni(0).y,
                                  ballastLayers.Item(0).Ni(0).z,
                                 ballastLayers.Item(0).Ni(1).x,
                                  ballastLayers.Item(0).Ni(1).y,
                                 ballastLayers.Item(0).Ni(1).z,
                                  ballastLayers.Item(0).Ni(4).x,
                                  ballastLayers.Item(0).Ni(4).y,
                                 ballastLayers.Item(0).Ni(4).z)

            For j = 0 To system.soilNodes.Count - 1
                If Ballastbase.IsInPlane(system.soilNodes.Item(j).x, system.soilNodes.Item(j).y, system.soilNodes.Item(j).z) = True Then
                    If ballastLayers(0).isInBase(system.soilNodes.Item(j).x, system.soilNodes.Item(j).y, system.soilNodes.Item(j).z) Then

                        BallastInterface_Subsoil.Add(system.soilNodes.Item(j))

                    End If
                End If
            Next


        End If
    End Sub

    Sub [record](ByRef outputfile As IO.StreamWriter)
        For i = 0 To BallastElements.Count - 1
            BallastElements(i).record(outputfile)
        Next
    End Sub
    Sub recordStage(ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        If disablestruct = True Or isActive(stg) = False Then
            For i = 0 To BallastElements.Count - 1
                outputfile.WriteLine("EleDeactivate " & BallastElements(i).eleId)
            Next
            For i = 0 To BallastNodes.Count - 1
                outputfile.WriteLine("NodeDeactivate " & BallastNodes(i).id)
            Next
            Exit Sub
        End If
        For i = 0 To BallastElements.Count - 1
            BallastElements(i).recordBodyLoad(outputfile)
        Next
        For i = 0 To BallastInterface_Subsoil.Count - 1
            outputfile.WriteLine("equalDof " & BallastInterface_Subsoil(i).id & " " & BallastNodes(BallastInterface_Ballast(i)).id)
        Next
    End Sub

    Sub updateGraphics_Pre()
        For i = 0 To ballastLayers.Count - 1
            ballastLayers(i).updateGraphics(Color.Purple)
        Next
    End Sub

    Sub renderGraphics_Pre()
        For i = 0 To ballastLayers.Count - 1
            ballastLayers(i).renderGraphics()
        Next
    End Sub
    Sub updateGraphics_Mesh()
        graphicObjects3dSoil_mesh.Clear()
        For i = 0 To BallastElements.Count - 1
            graphicObjects3dSoil_mesh.Add(BallastElements(i).renderObject(Color.Purple, False, 0.0R))
        Next

    End Sub
    Sub renderGraphics_Mesh()
        For i = 0 To graphicObjects3dSoil_mesh.Count - 1
            graphicObjects3dSoil_mesh(i).drawWire()
            graphicObjects3dSoil_mesh(i).drawGraphicsLight()
        Next
    End Sub

    Friend Sub importsoilDisplacement(ByRef project As MOD_3D_Project.Project3D_Deep, ByRef stg As String)
        SoilResults.Dx.Clear()
        SoilResults.Dy.Clear()
        SoilResults.Dz.Clear()
        For i = 0 To BallastNodes.Count - 1
            SoilResults.Dx.Add(0.0R)
            SoilResults.Dy.Add(0.0R)
            SoilResults.Dz.Add(0.0R)
        Next
        Dim ResetStep As Integer = 0
        For i = 0 To CInt(stg)
            If project.DesignSections(0).Staging(0).S(i).FE_resetdisps = True Then
                ResetStep = i + 1
            End If
        Next
        For j = ResetStep To CInt(stg)

            Dim FileToResults As String = FEMsolutionsDirectory & "FEM3D/results/OUTdisp" & j + 1 & ".txt"
            Dim OPensectionsINstream As New IO.StreamReader(FileToResults)
            Dim splitted() As String
            For i = 0 To BallastNodes(0).id - 1
                OPensectionsINstream.ReadLine()
            Next


            For i = 0 To BallastNodes.Count - 1
                Try
                    splitted = OPensectionsINstream.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                    SoilResults.Dx(i) = SoilResults.Dx(i) + CDbl(splitted(0)) * project.GeneralInfo.ConvLD
                    SoilResults.Dy(i) = SoilResults.Dy(i) + CDbl(splitted(1)) * project.GeneralInfo.ConvLD
                    SoilResults.Dz(i) = SoilResults.Dz(i) + CDbl(splitted(2)) * project.GeneralInfo.ConvLD
                Catch ex As Exception

                End Try

            Next
            OPensectionsINstream.Close()
        Next
        SoilResults.getDuMinMax()
    End Sub
End Class
