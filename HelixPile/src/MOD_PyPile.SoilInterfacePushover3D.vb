' Writes OpenSees Tcl commands for a 3D pile model and drives and reads back a single lateral
' pushover. Model commands go to file number 1, which the caller must already have open, and file
' number 2 holds the displacement history. ModelTclPilegroupFEM writes the pile's materials,
' sections, nodes, support, transformation and elements. interfaceFEMsoilConnection uses the radii
' from getPerimeterAtZ to tie pile nodes to the soil nodes on the pile perimeter. Node, element,
' transformation, material and section tags are passed ByRef and advanced, so each call continues
' the shared numbering.
Imports DeepEx

Partial Module MOD_PyPile

    Partial Public Class PyPile

#Region "3Dpz_methods"
        'NodeCorrespondance is under creation
        Public Sub interfaceFEMsoilConnection(ByRef soilnodes As List(Of NodeLORNETIA), ByRef nodeid As Integer, ByRef eleid As Integer, ByRef geotrid As Integer, ByRef matrid As Integer)
            ' Pairs each pile node with every soil node at the same elevation (compared to 4
            ' decimals) that lies on one of the perimeter radii for that elevation. A pair is
            ' added once per matching radius, so two radii at a section change can give two pairs
            ' for the same nodes.
            PrintLine(1, "#Nodes Connection Pile with soil Medium (3d perimeter pile)")
            Dim CorrespondingsoilNodes As New List(Of NodeLORNETIA)
            Dim CorrespondingPileNodes As New List(Of NodeLORNETIA)
            Dim CorrespondingsoilNodesTag As New List(Of Integer)
            Dim perimeterNodes As Object
            For i = 0 To PileNodes.Count - 1
                perimeterNodes = getPerimeterAtZ(PileNodes.Item(i).z)
                For k = 0 To perimeterNodes.getupperbound(0)
                    ' Find the correspondance between pile perimeter nodes and existing soil nodes: words are 'pileperimeterNodes' and 'soilnodes'
                    For j = 0 To soilnodes.Count - 1
                        If Math.Round(soilnodes.Item(j).z, 4) = Math.Round(PileNodes.Item(i).z, 4) Then
                            If pointInPilePerimeter(perimeterNodes(k), soilnodes.Item(j).x, soilnodes.Item(j).y, PileNodes.Item(i).x, PileNodes.Item(i).y) Then
                                CorrespondingsoilNodes.Add(New NodeLORNETIA(soilnodes.Item(j).id, soilnodes.Item(j).x, soilnodes.Item(j).y, soilnodes.Item(j).z, 0, 0, 0, 0))
                                CorrespondingPileNodes.Add(New NodeLORNETIA(PileNodes.Item(i).id, PileNodes.Item(i).x, PileNodes.Item(i).y, PileNodes.Item(i).z, 0, 0, 0, 0))
                            End If
                        End If
                    Next
                Next
            Next

            'create transformation between the full model and the connection

            PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")
            ' A new transformation is made for the connection beams. Both ends of each beam share
            ' an elevation, so the vertical vector 0 0 1 never lies along a beam's axis.
            geotrid = geotrid + 1
            PrintLine(1, "geomTransf Linear " & geotrid & " 0 0 1")


            ' Each pair gets a new 6-DOF node at the soil node's coordinates, tied to the soil
            ' node in translations 1 2 3 and joined to the pile node by an elastic beam. With
            ' nodeid = 100 and three pairs, this loop makes nodes 101 to 103 and the next loop
            ' makes 104 to 106.
            For j = 0 To CorrespondingPileNodes.Count - 1
                'Pile  Corresponding  Node and  Fix connection node
                nodeid = nodeid + 1
                PrintLine(1, "node " & nodeid & " " & CorrespondingsoilNodes.Item(j).x & " " & CorrespondingsoilNodes.Item(j).y & " " & CorrespondingsoilNodes.Item(j).z)
                ' The tag is stored by pair index so the second loop can tie its spring node to
                ' this beam-end node.
                CorrespondingsoilNodesTag.Add(nodeid)
                eleid = eleid + 1
                PrintLine(1, "equalDOF " & nodeid & " " & CorrespondingsoilNodes.Item(j).id & "  1 2 3;")
                PrintLine(1, "element elasticBeamColumn " & eleid & " " & CorrespondingPileNodes.Item(j).id & " " & nodeid & " 1 200000000 120000000 1 1 1 " & geotrid)

            Next
            ' In 3-DOF mode the spring-side nodes get translations only. The builder is set back
            ' to 6 DOF at the end, so commands written afterwards are in 6-DOF mode.
            PrintLine(1, "model BasicBuilder -ndm 3 -ndf 3")
            For j = 0 To CorrespondingPileNodes.Count - 1
                nodeid = nodeid + 1
                PrintLine(1, "node " & nodeid & " " & CorrespondingsoilNodes.Item(j).x & " " & CorrespondingsoilNodes.Item(j).y & " " & CorrespondingsoilNodes.Item(j).z)
                PrintLine(1, "equalDOF " & nodeid & " " & CorrespondingsoilNodesTag.Item(j) & "  1 2 3;")
                ' Each pair gets its own elastic material tag, which is used for all three
                ' zero-length directions.
                matrid = matrid + 1
                PrintLine(1, "uniaxialMaterial Elastic " & matrid & " 20000000000")
                eleid = eleid + 1
                PrintLine(1, "element zeroLength " & eleid & " " & CorrespondingsoilNodes.Item(j).id & " " & nodeid & " -mat " & matrid & " " & matrid & " " & matrid & " -dir 1 2 3")
            Next
            PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")

        End Sub

        ''' <summary>
        ''' Returns an array of radii (diameter times GeneralInfo.ConvDX, divided by 2) at elevation
        ''' z, where a segment spans from Lop - Li down to Lop - Lf. Example: Lop = 10, segment 0
        ''' has Li 0 and Lf 4, and segment 1 has Li 4 and Lf 10. Then z = 8 lies strictly inside
        ''' segment 0 and gives one radius, while z = 6 falls on the boundary and is handled below.
        ''' </summary>
        Function getPerimeterAtZ(ByVal z As Double)
            Dim nz As Integer
            For nz = 0 To Li.Count - 1
                If Math.Round(Lop - Li.Item(nz).Li, 4) > Math.Round(z, 4) _
                    And Math.Round(Lop - Li.Item(nz).Lf, 4) < Math.Round(z, 4) Then
                    getPerimeterAtZ = {NonHelicalSections(Li.Item(nz).NonHelicalIndex).getD * GeneralInfo.ConvDX / 2}
                    Exit Function
                End If
            Next
            ' An elevation exactly at the first segment's top or at the last segment's end belongs
            ' to that one segment only.
            If Math.Round(Lop - Li.Item(0).Li, 4) = Math.Round(z, 4) Then
                getPerimeterAtZ = {NonHelicalSections(Li.Item(0).NonHelicalIndex).getD * GeneralInfo.ConvDX / 2}
            ElseIf Math.Round(Lop - Li.Last.Lf, 4) = Math.Round(z, 4) Then
                getPerimeterAtZ = {NonHelicalSections(Li.Last.NonHelicalIndex).getD * GeneralInfo.ConvDX / 2}
            Else
                For nz = 0 To Li.Count - 2  'it works, because for same nz .Li.Item(nz).Lf must be equal Li.Item(nz+1).Lf
                    If Math.Round(Lop - Li.Item(nz).Lf, 4) = Math.Round(z, 4) Then
                        ' At an interior boundary, equal diameters give a single radius. Otherwise
                        ' both radii are returned, so soil nodes on either circle can be matched.
                        If Math.Round(NonHelicalSections(Li.Item(nz).NonHelicalIndex).getD, 4) = Math.Round(NonHelicalSections(Li.Item(nz + 1).NonHelicalIndex).getD, 4) Then
                            getPerimeterAtZ = {NonHelicalSections(Li.Item(nz).NonHelicalIndex).getD * GeneralInfo.ConvDX / 2}
                            Exit Function
                        End If
                        getPerimeterAtZ = {NonHelicalSections(Li.Item(nz).NonHelicalIndex).getD * GeneralInfo.ConvDX / 2, _
                                           NonHelicalSections(Li.Item(nz + 1).NonHelicalIndex).getD * GeneralInfo.ConvDX / 2}
                        Exit Function
                    End If
                Next
                ' No branch assigns a result here, so the function returns Nothing after the
                ' message.
                MsgBox("error: node not on pile.", MsgBoxStyle.Critical)
            End If
        End Function

        Public Sub Pushover3DFEMsingle(ByVal tclsavedir As String, ByVal pushoverdir As Integer)
            ' The direction is zero-based here and one-based in the recorder, so it is passed as
            ' pushoverdir + 1.
            PileNodes(0).recordDispRecorder(pushoverdir + 1) ' the reaction recorder is inside PushoverRecorder 
            ' These counts plus one are written as Tcl variables for the pushover script. numpile1
            ' and numpile2 match startnoderec and endnoderec below.
            PrintLine(1, "set numdisp " & PileNodes.Count + 1)
            PrintLine(1, "set numpile1 " & PYElements.Count + 1)
            PrintLine(1, "set numpile2 " & PYElements.Count + PileElements.Count + 1)
            PrintLine(1, "set numpy " & PYElements.Count + 1)
            Try
                ' Any earlier handle on file number 2 is closed, and the error is ignored when
                ' none is open, so the file number can be reopened for the displacement history.
                FileClose(2)
            Catch ex As Exception
            End Try
            FileOpen(2, tclsavedir & "disphist.out", OpenMode.Output)

            For i = 1 To lateralinfo.DX.GetUpperBound(0) + 1
                ' One line is written per target step, in model units, and a zero step is written
                ' as 0.0000001. For example, DX = {0, 0.02} with ConvDX 1 gives 0.0000001 and
                ' 0.02.
                Dim DxTolerance As Double = lateralinfo.DX(i - 1) * GeneralInfo.ConvDX
                If DxTolerance = 0 Then DxTolerance = 0.0000001
                PrintLine(2, DxTolerance)
            Next
            FileClose(2)
            ' The range bounds are passed with the step count (the length of DX) and with the
            ' direction both one-based and zero-based to recordPushoverANalysis3D.
            Dim startnoderec As Single
            startnoderec = PYElements.Count + 1
            Dim endnoderec As Single
            endnoderec = PYElements.Count + PileElements.Count + 1

            'static cycles with predefined 
            OpenSeesOperator.recordPushoverANalysis3D(1, pushoverdir + 1, startnoderec, endnoderec, lateralinfo.DX.GetUpperBound(0) + 1, pushoverdir, lateralinfo.UseCustomTolerance, lateralinfo.CustomTolerancePercent)
        End Sub

        Public Sub GetResultspushover3DfemSingle(ByVal tclsavedir As String, ByRef PY() As MOD_HelicalPileResults.LateralPilePushOverResult, ByRef pushdir As Integer)
            ' Before getPushoverFY reads the results into PY, this waits for the pushover output
            ' and for the first stress file.
            MyScratch.WriteMSG("j.1 Read Pushover results: " & tclsavedir & "PushOver.out")
            WaitFileToOpen(tclsavedir & "PushOverOut.out", 0.1, 1.5)
            WaitIfFileExists(tclsavedir & "PushOverOut.out", 0.1, 1.5)
            MyScratch.WriteMSG("j.1 Read pile stresses: " & tclsavedir & "stressPile.txt")
            WaitFileToOpen(tclsavedir & "stressPile" & 1 & ".txt", 0.1, 2.5)
            WaitIfFileExists(tclsavedir & "stressPile" & 1 & ".txt", 0.1, 2.5)
            OpenSeesOperator.getPushoverFY(tclsavedir, PY, pushdir)
            'delete dli file from tcl 
            For i = 1 To PY.Length
                ' Stress files are numbered 1 to PY.Length. All of them and the pushover output
                ' are deleted after reading, so files found by a later call were written after
                ' this one.
                My.Computer.FileSystem.DeleteFile(tclsavedir & "stressPile" & i & ".txt")
            Next
            My.Computer.FileSystem.DeleteFile(tclsavedir & "PushoverOut.out")
        End Sub

        Public Function ModelTclPilegroupFEM(ByRef pile As Helical_Pile, ByRef matid As Integer, ByRef sectionid As Integer, ByRef geotrid As Integer, ByRef FS_RES As Double)
            'material
            Dim i As Integer

            ' Materials and sections are written only for a nonlinear pile. Material tags are
            ' matid plus each material's own id, and section tags are sectionid plus a one-based
            ' position.
            If lateralinfo.NonLinearPile Then
                For i = 1 To materials.Count
                    materials.Item(i - 1).printmaterial(matid + materials.Item(i - 1).id)
                Next
                'section definition
                For i = 1 To PileSections.Count
                    PileSections.Item(i - 1).SectionRecorder(sectionid + i)
                Next
            End If
            ' create nodes
            For i = 1 To PileNodes.Count
                PileNodes.Item(i - 1).recordNode3D()
            Next

            ' Only the sixth DOF of the first pile node is fixed, and the other five stay free.
            PileNodes.Item(0).recordfixity3D(0, 0, 0, 0, 0, 1)
            'create geometrical tranformation
            If planAngle = 0 Then
                PrintLine(1, "geomTransf Linear " & geotrid & " 0 1 0")
            Else
                ' planAngle is in degrees and is converted to radians. The vector (-sin, cos, 0)
                ' equals 0 1 0 at zero and gives about -1 0 0 at 90 degrees.
                PrintLine(1, "geomTransf Linear " & geotrid & " " & -Math.Sin(planAngle / 360 * 2 * Math.PI) & " " & Math.Cos(planAngle / 360 * 2 * Math.PI) & " 0")
            End If

            ' create pile elements
            For i = 1 To PileElements.Count
                ' The element's sectionId minus the current offset gives a zero-based index into
                ' PileSections, clamped to 0 when negative.
                PileElements.Item(i - 1).recordElement3D(PileSections(Math.Max(PileElements.Item(i - 1).sectionId - sectionid, 0)), geotrid)
            Next
            'create section listing
            sectionid = sectionid + PileSections.Count
            ' Because sectionid was advanced past this pile's sections, a following call gets new
            ' section tags. The first pile node's id is returned.
            Return PileNodes.Item(0).id
        End Function

#End Region

    End Class

End Module
