' Builds a Tcl model script for a two-dimensional pile analysis with three degrees of freedom per
' node, then hands it to RunTcl and getExitCode. ModelTcl opens file number 1 and writes the model
' builder and a fallback elastic material. It then calls the record helpers of the class's shared
' collections in a fixed order: soil materials per pile node, zero-length element materials,
' optional nonlinear sections, nodes and fixities, zero-length springs, and beam elements.
' PileNodes, PYElements, PZElements and SoilLayersBySTP are indexed in parallel by node position.
' The script ends with either a vertical static load case with result loops or a pushover run
' driven by a displacement history file.
Partial Module MOD_PyPile


    Partial Public Class PyPile

        'Define Geometry & analysis atributes
        'Sub Methods
        '**********************************************************************************************

        Sub ModelTcl(ByVal tclSaveDir As String, ByVal tclfileName As String, ByRef pile As Helical_Pile, ByRef FS_RES As Double)
            ' The parts are joined as plain strings, so tclSaveDir must already end in a path
            ' separator; for example "out\" and "pile1" give "out\pile1.tcl".
            Dim tclendsavedir As String = tclSaveDir & tclfileName & ".tcl"


            ' Closes any handle 1 left open by an earlier call so the FileOpen below can reuse
            ' that number; the error raised when nothing is open is ignored.
            Try
                FileClose(1)
            Catch ex As Exception

            End Try

            ' OpenMode.Output replaces any existing script with the same name.
            FileOpen(1, tclendsavedir, OpenMode.Output)


            'Build Material Database 
            '**********************************************************************************************
            Dim Rdisp_withdrag As Double
            ' The reciprocal of FS_RES scales the P multiplier. FS_RES = 2 gives 0.5, and FS_RES =
            ' 1 gives exactly 1, which picks the unscaled branches below. FS_RES = 0 yields Double
            ' infinity rather than an exception.
            Rdisp_withdrag = 1 / FS_RES 'bestFs
            'Save Tcl File
            '**********************************************************************************************
            'Set Model
            PrintLine(1, "model BasicBuilder -ndm 2 -ndf 3")

            'if elements are zero, define fixed material
            PrintLine(1, "uniaxialMaterial Elastic 10000001 0.0001")

            ' Stress-point mode uses one SoilLayersBySTP entry per pile node and skips nodes whose
            ' z exceeds Depth0. The other mode searches SoilLayers for the layer whose depth band
            ' holds each node.
            If UseSoilPropertiesFromStressPoints Then

                For i = 1 To PileNodes.Count
                    If PileNodes(i - 1).z <= Depth0 Then
                        If lateralinfo.UsePYmultipliers Then
                            ' Dm is the straight-line distance in the x-z plane from the pile
                            ' reference point to the node; offsets of 3 and 4 give 5. The
                            ' multipliers are looked up at that distance: P is scaled by
                            ' Rdisp_withdrag and y is passed unscaled.
                            Dim Dm As Double = Math.Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)
                            SoilLayersBySTP(i - 1).MaterialRecorder(i, PileNodes(i - 1).z, PileNodes(i - 1).D, PileNodes(i - 1).ProjectionLength, thetaSign * theta, Rdisp_withdrag * lateralinfo.ReturnPYmultsAtDepth(Dm).P, lateralinfo.ReturnPYmultsAtDepth(Dm).y)
                        Else
                            ' Exact equality, so only an FS_RES of exactly 1 passes multipliers of
                            ' 1 and 1.
                            If Rdisp_withdrag = 1 Then
                                SoilLayersBySTP(i - 1).MaterialRecorder(i, PileNodes(i - 1).z, PileNodes(i - 1).D, PileNodes(i - 1).ProjectionLength, thetaSign * theta, 1, 1)
                            Else
                                SoilLayersBySTP(i - 1).MaterialRecorder(i, PileNodes(i - 1).z, PileNodes(i - 1).D, PileNodes(i - 1).ProjectionLength, thetaSign * theta, Rdisp_withdrag, 1)
                            End If
                        End If
                    End If
                Next
            Else
                If lateralinfo.UsePYmultipliers Then
                    For i = 1 To PileNodes.Count
                        For j = 1 To SoilLayers.Count
                            ' A layer holds the node when zi >= z > zf, so its top is inclusive
                            ' and its bottom exclusive. With zi = 0 and zf = -2, z = 0 matches but
                            ' z = -2 falls to the next layer. Exit For keeps the first matching
                            ' layer, and a node matching none gets no material.
                            If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then
                                Dim Dm As Double = Math.Sqrt((-PileNodes(i - 1).z + pile.Z) ^ 2 + (-PileNodes(i - 1).x + pile.X) ^ 2)
                                SoilLayers(j - 1).MaterialRecorder(i, PileNodes(i - 1).z, PileNodes(i - 1).D, PileNodes(i - 1).ProjectionLength, thetaSign * theta, Rdisp_withdrag * lateralinfo.ReturnPYmultsAtDepth(Dm).P, lateralinfo.ReturnPYmultsAtDepth(Dm).y)
                                Exit For
                            End If
                        Next


                    Next
                Else
                    If Rdisp_withdrag = 1 Then
                        For i = 1 To PileNodes.Count
                            For j = 1 To SoilLayers.Count
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then
                                    SoilLayers(j - 1).MaterialRecorder(i, PileNodes(i - 1).z, PileNodes(i - 1).D, PileNodes(i - 1).ProjectionLength, thetaSign * theta, 1, 1)
                                    Exit For
                                End If
                            Next


                        Next
                    Else
                        For i = 1 To PileNodes.Count
                            For j = 1 To SoilLayers.Count
                                If SoilLayers(j - 1).zi >= PileNodes(i - 1).z And PileNodes(i - 1).z > SoilLayers(j - 1).zf Then
                                    SoilLayers(j - 1).MaterialRecorder(i, PileNodes(i - 1).z, PileNodes(i - 1).D, PileNodes(i - 1).ProjectionLength, thetaSign * theta, Rdisp_withdrag, 1)
                                    Exit For
                                End If
                            Next


                        Next
                    End If
                End If
            End If

            'load uniaxial materials capacity curves in zeropile elements
            '**********************************************************************************************
            For i = 2 To PileNodes.Count
                ' Starts at 2, so the PZElements entry at index 0 is not recorded.
                PZElements(i - 1).recordUniaxialMaterials()
            Next

            For i = 1 To PZPlateElements.Count
                PZPlateElements(i - 1).recordUniaxialMaterials()
            Next
            'create Beam sections and materials for non linear analysis
            '**********************************************************************************************
            If lateralinfo.NonLinearPile Then
                ' Materials and sections are written only for a nonlinear pile, before the
                ' elements that use them.
                For i = 1 To materials.Count
                    materials(i - 1).printmaterial(materials(i - 1).id)
                Next
                For i = 1 To PileSections.Count
                    PileSections(i - 1).SectionRecorder(i)
                Next
            End If

            'record nodes
            '**********************************************************************************************
            For i = 1 To PileNodes.Count
                ' Nodes are recorded before the fixities and elements that refer to them.
                PileNodes(i - 1).recordNode()
            Next
            For i = 1 To restrictedNodes.Count
                restrictedNodes(i - 1).recordNode()
            Next
            'record  fixity
            For i = 1 To restrictedNodes.Count
                ' Restricted nodes are fixed in all three degrees of freedom.
                restrictedNodes(i - 1).recordfixity(1, 1, 1)
            Next


            If lateralinfo.HeadIsFixedForRotation Then
                ' Only the third degree of freedom of the head node (index 0), its rotation, is
                ' fixed.
                PileNodes(0).recordfixity(0, 0, 1)
            End If


            'record zero elements
            '**********************************************************************************************
            For i = 1 To PYElements.Count
                ' Uses the same Depth0 test as the stress-point materials: nodes at or above it
                ' get a zero-length element with tag i, and deeper nodes get recordZeroSpring
                ' instead.
                If PileNodes(i - 1).z <= Depth0 Then
                    PYElements(i - 1).recordZeroElement(i, 1, theta, 0)
                Else
                    PYElements(i - 1).recordZeroSpring(theta)
                End If
            Next
            For i = 2 To PileNodes.Count
                ' Disabled elements are skipped, and each enabled one uses its own matId.
                If PZElements(i - 1).enable Then PZElements(i - 1).recordZeroElement(PZElements(i - 1).matId, 2, theta, 0)
            Next
            For i = 1 To PZPlateElements.Count
                If PZPlateElements(i - 1).enable Then PZPlateElements(i - 1).recordZeroElement(PZPlateElements(i - 1).matId, 2, theta, 0)
            Next
            'record Geomtransf
            '**********************************************************************************************
            PrintLine(1, "geomTransf Linear 1")

            'record Pile elements
            '**********************************************************************************************
            For i = 1 To PileElements.Count
                ' sectionId is used as a zero-based index into PileSections.
                PileElements(i - 1).recordElement(PileSections(PileElements(i - 1).sectionId))
            Next

            ' Vertical case: a linear load pattern, a static analysis, and three result files.
            If lateralinfo.AnalysisType = analysistype.vert Then
                'record loads
                '**********************************************************************************************

                PrintLine(1, "pattern" & vbTab & "Plain 1 Linear {")
                For i = 1 To PileNodes.Count
                    PileNodes(i - 1).recordPointLoad()
                Next

                For i = 1 To PileElements.Count
                    PileElements(i - 1).recordtrapezoidalLoad()
                Next

                PrintLine(1, "}")

                'Create Load Record
                recordStaticANalysis(lateralinfo.UseCustomTolerance, lateralinfo.CustomTolerancePercent)

                PrintLine(1, "set Disp  [ open ""disp.txt"" w+]")
                ' Loops over nodes 1 to PileNodes.Count; with 20 nodes the script writes "$i <
                ' 21".
                PrintLine(1, "for {set i 1} {$i < " & PileNodes.Count + 1 & "} {incr i} {")
                PrintLine(1, "puts $Disp [nodeDisp $i]")
                PrintLine(1, "}")
                PrintLine(1, "close $Disp")


                PrintLine(1, "set stressPile  [ open ""stressPile.txt"" w+]")
                ' Pile element tags follow the PY element tags. With 20 PY and 19 pile elements,
                ' tags 21 to 39 are queried.
                PrintLine(1, "for {set i " & PYElements.Count + 1 & "} {$i < " & PYElements.Count + PileElements.Count + 1 & "} {incr i} {")
                PrintLine(1, "puts $stressPile [eleResponse $i  localForces]")
                PrintLine(1, "}")
                PrintLine(1, "close $stressPile")

                PrintLine(1, "set stressPY  [ open ""StressPY.txt"" w+]")
                ' PY elements occupy tags 1 to PYElements.Count.
                PrintLine(1, "for {set i 1} {$i < " & PYElements.Count + 1 & "} {incr i} {")
                PrintLine(1, "puts $stressPY [eleResponse $i  localForces]")
                PrintLine(1, "}")
                PrintLine(1, "close $stressPY")

                ' The script is closed before RunTcl reads it.
                FileClose(1)
            ElseIf lateralinfo.AnalysisType = analysistype.pushover Then
                ' Pushover case: a displacement recorder on node 1 and Tcl variables holding the
                ' same exclusive upper tag bounds as the vertical loops; numpy equals numpile1.
                PileNodes(0).recordDispRecorder(1)
                PrintLine(1, "set numdisp " & PileNodes.Count + 1)
                PrintLine(1, "set numpile1 " & PYElements.Count + 1)
                PrintLine(1, "set numpile2 " & PYElements.Count + PileElements.Count + 1)
                PrintLine(1, "set numpy " & PYElements.Count + 1)
                'Create Load Record
                FileOpen(2, tclSaveDir & "disphist.out", OpenMode.Output)
                ' GetUpperBound(0) + 1 is the array length, so an array with upper bound -1 writes
                ' no lines.
                For i = 1 To lateralinfo.DX.GetUpperBound(0) + 1
                    PrintLine(2, lateralinfo.DX(i - 1) * MOD_3D_Project.GeneralInfo.ConvDX)
                Next
                FileClose(2)

                Dim numpile1 As Single = PYElements.Count + 1
                Dim numpile2 As Single = PYElements.Count + PileElements.Count + 1
                ' The step count passed equals the number of lines written to disphist.out.
                recordPushoverANalysis(1, 1, numpile1, numpile2, lateralinfo.DX.GetUpperBound(0) + 1)

                FileClose(1)

            End If


            ' Runs the script just written, then reads its exit code from the same directory.
            RunTcl(tclSaveDir, tclfileName, 0)
            getExitCode(tclSaveDir, 0)

        End Sub

    End Class
End Module
