''' <summary>
''' Splits the soil nodes under a group of slabs into pairs and writes stage-dependent ties between
''' each pair.
''' </summary>
Public Class InterfaceGroupFE3D
    'element that represent one interface field. For the particular structure (Pile, Slab, Plate in 3D))

    Public tag As String
    Public isActive() As Boolean ' For stages

    ''' <summary>
    ''' soilnodesN1(i) and soilnodesN2(i) form a pair, so both lists must stay the same length and
    ''' in the same order.
    ''' </summary>
    Public soilnodesN1 As New List(Of FEnode3D) 'Each obstructing soil node
    Public soilnodesN2 As New List(Of FEnode3D) 'The copied node (i.e. virtual vertical soil node)
    ''' <summary>
    ''' slabTagConn(i) belongs to soilnodesN1(i). It stays Nothing until CalculateSlabTags runs.
    ''' </summary>
    Public slabTagConn() As List(Of String) ' (nSoilNode) Connecting slab tag to interface membrane element (useful in identifying deactivation stages, in case that the slab is deactivated, then disregard interface group


    Public springElements As New List(Of FEspring3DOFelastic3D)
    Public perimeter As FEperimeter3D
    Public slabTags As New List(Of String)

    Public Sub New(ByRef tag As String, ByRef perimeter As FEperimeter3D, ByRef slabtags As List(Of String))
        '-tag
        '-connectivity (collects of noes)
        '-possibly isactive variable (also boolean array that tells you when deactivated stage includes the layer
        Me.tag = tag

        Me.perimeter = perimeter
        ' The caller's list is stored by reference, so later changes to it are seen here.
        Me.slabTags = slabtags
    End Sub


    ''' <summary>
    ''' The For bound is evaluated once, so nodes appended inside the loop are never revisited or
    ''' split again.
    ''' </summary>
    Friend Overridable Sub AdjustsoilNodesElements(ByRef system As systematicFEMmodel3D)
        'Step 1. Find the soil groups within the perimeter of zone (i.e. slab, mat, plate/ Pile)
        For soilCounter = 0 To system.soilNodes.Count - 1
            For slabcounter As Integer = 0 To Me.slabTags.Count - 1    'Perform per slab, if inside quit an repeat for the next node
                If (CType(system.getComponent(Me.slabTags(slabcounter)), FEslab3D).withinperimeter(system.soilNodes(soilCounter).x, system.soilNodes(soilCounter).y, system.soilNodes(soilCounter).z)) Then
                    'Here need to add first node to the list
                    Me.soilnodesN1.Add(system.soilNodes(soilCounter))
                    system.soilNodes(soilCounter).hasVirtualCoord = True

                    'STEP 2: Relocate node N1(i.e. copy node N1)
                    Dim R As Double = Math.Sqrt(((Me.perimeter.xc - system.soilNodes(soilCounter).x) ^ 2) + (Me.perimeter.yc - system.soilNodes(soilCounter).y) ^ 2)
                    If R = 0 Then R = 1 ' node on the centre has no offset direction, so both copies keep the real coordinates
                    'move 0.1R closer (to avoid numerical inaccuracy in spotting the common nodes between beams/pile connectivity
                    Dim xn1 As Double = system.soilNodes(soilCounter).x - 0.1 * (Me.perimeter.xc - system.soilNodes(soilCounter).x) / R
                    Dim yn1 As Double = system.soilNodes(soilCounter).y - 0.1 * (Me.perimeter.yc - system.soilNodes(soilCounter).y) / R
                    Dim zn1 As Double = system.soilNodes(soilCounter).z
                    system.soilNodes(soilCounter).AddVirtualCoord(xn1, yn1, zn1) 'not important actually anymore... (as we use zs, I can easily do this with zs.

                    'STEP 3:create the new node, each node
                    Dim newNid As Integer = system.soilNodes.Count + 1 ' I assume that each node has their id equal to the index plus 1.

                    ' The copy keeps the original's real coordinates; only its virtual coordinates
                    ' differ.
                    Dim nnnode As New FEnode3D(newNid, system.soilNodes(soilCounter).x, system.soilNodes(soilCounter).y, system.soilNodes(soilCounter).z, system.soilNodes(soilCounter).Ndof)
                    nnnode.hasVirtualCoord = True

                    'Set the second node slightly away (so do away from the Me.perimeter.xc)
                    Dim xn2 As Double = system.soilNodes(soilCounter).x + 0.1 * (Me.perimeter.xc - system.soilNodes(soilCounter).x) / R
                    Dim yn2 As Double = system.soilNodes(soilCounter).y + 0.1 * (Me.perimeter.yc - system.soilNodes(soilCounter).y) / R
                    Dim zn2 As Double = system.soilNodes(soilCounter).z

                    nnnode.AddVirtualCoord(xn2, yn2, zn2) 'not important actually anymore... (as we use zs, I can easily do this with zs.
                    'Make a copy of the node
                    system.soilNodes.Add(nnnode)
                    Me.soilnodesN2.Add(nnnode)

                    'Step5: Adjust the elements below (for elements above just copy them, while adjust semi)
                    For eleounter = 0 To system.soilElements.Count - 1
                        'if one node is equal to node soilCounter need to adjust it
                        If system.soilElements(eleounter).N1.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N1 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N1 = system.soilNodes(soilCounter)
                            End If
                        ElseIf system.soilElements(eleounter).N2.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N2 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N2 = system.soilNodes(soilCounter)
                            End If
                        ElseIf system.soilElements(eleounter).N3.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N3 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N3 = system.soilNodes(soilCounter)
                            End If
                        ElseIf system.soilElements(eleounter).N4.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N4 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N4 = system.soilNodes(soilCounter)
                            End If
                        ElseIf system.soilElements(eleounter).N5.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N5 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N5 = system.soilNodes(soilCounter)
                            End If
                        ElseIf system.soilElements(eleounter).N6.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N6 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N6 = system.soilNodes(soilCounter)
                            End If

                        ElseIf system.soilElements(eleounter).N7.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N7 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N7 = system.soilNodes(soilCounter)
                            End If

                        ElseIf system.soilElements(eleounter).N8.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N8 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N8 = system.soilNodes(soilCounter)
                            End If
                        ElseIf system.soilElements(eleounter).N9.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N9 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N9 = system.soilNodes(soilCounter)
                            End If
                        ElseIf system.soilElements(eleounter).N10.id = system.soilNodes(soilCounter).id Then
                            If Me.perimeter.withinperimeterHorizontal(system.soilElements(eleounter).xc, system.soilElements(eleounter).yc) = True Then
                                system.soilElements(eleounter).N10 = nnnode
                            Else
                                'Do nothing (keep the top element the same)
                                system.soilElements(eleounter).N10 = system.soilNodes(soilCounter)
                            End If
                        End If
                    Next

                    ' A node inside several slabs is split only once, for the first matching slab.
                    Exit For
                End If
            Next
        Next
        ''Out of that loop
        Me.CalculateSlabTags(system)
    End Sub
    ''' <summary>
    ''' Unlike the split, this keeps every slab whose perimeter holds the node. With no nodes, the
    ''' array becomes empty.
    ''' </summary>
    Friend Sub CalculateSlabTags(ByRef system As systematicFEMmodel3D)
        ReDim Me.slabTagConn(Me.soilnodesN1.Count - 1)
        For soilCounter = 0 To Me.soilnodesN1.Count - 1
            Me.slabTagConn(soilCounter) = New List(Of String)
            For slabCounter = 0 To Me.slabTags.Count - 1
                If (CType(system.getComponent(Me.slabTags(slabCounter)), FEslab3D).withinperimeter(Me.soilnodesN1(soilCounter).x, Me.soilnodesN1(soilCounter).y, Me.soilnodesN1(soilCounter).z)) Then
                    'Here need to add first node to the list
                    Me.slabTagConn(soilCounter).Add(Me.slabTags(slabCounter))
                End If
            Next
        Next
    End Sub


    Public Sub constructModel(ByRef eleid As Integer)

        'the elements created at the sides of the pile are ground...
        For i = 0 To Me.soilnodesN1.Count - 1

        Next
    End Sub

    Public Sub record(ByRef outputfile As IO.StreamWriter)

        For i = 0 To Me.springElements.Count - 1
        Next


    End Sub
    ''' <summary>
    ''' Writes nothing when disablestruct is True. Otherwise springElements(i) must exist for every
    ''' paired node i.
    ''' </summary>
    Friend Sub recordStagenew(ByRef system As systematicFEMmodel3D, ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)

        'IF THEN ELSE contrasting structures in 3D approach
        'If disablestruct =true then
        '   if the whole length of pile (or curtain wall) is activated then the pile (struct elements) are activated and
        'Else disablestruct = false then
        '   Whenever the structure is deactivated then the structure elements are deactivated, and thus the interface values are also deactivated (now 3-level interface both x.- and .z-direction)
        'End if

        'STEP 1: Just Create the elements (new function) both groups of pile side and tip...
        If disablestruct = False Then 'then here copy from each line

            For i = 0 To Me.soilnodesN1.Count - 1

                Dim c1 As Boolean = True
                'for each one of the deactive soil nodes, scan if one of its connected nodes is get activated...
                For scanSlabs = 0 To Me.slabTagConn(i).Count - 1
                    ' One active slab at this stage is enough to deactivate the spring.
                    If CType(system.getComponent(Me.slabTagConn(i)(scanSlabs)), FEslab3D).isActive(stg) Then
                        c1 = False
                        Exit For
                    End If
                Next

                If c1 = False Then 'if at least one node below is active than deactivate 
                    outputfile.WriteLine("EleDeactivate" & " " & Me.springElements(i).eleid)
                End If


            Next
        End If

    End Sub

    Friend Sub recordStage(ByRef system As systematicFEMmodel3D, ByRef outputfile As IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)

        ' With structures disabled, every pair is tied regardless of stage.
        If disablestruct = True Then
            'Just create fixity only kx
            For scanfacets = 0 To Me.soilnodesN1.Count - 1
                'same nodes quartets (don't need adjusting the original)
                outputfile.WriteLine("equalDof" & " " & Me.soilnodesN1(scanfacets).id & " " & Me.soilnodesN2(scanfacets).id)
            Next
        Else
            'STEP 1: Gather all connected nodes to the interface soil group (only look for the layer of soil that belongs to . Because these will determine activation/deactivation of nodes and thus spring elements. 


            For i = 0 To Me.soilnodesN1.Count - 1

                Dim c1 As Boolean = True
                'for each one of the deactive soil nodes, scan if one of its connected nodes is get activated...
                For scanSlabs = 0 To Me.slabTagConn(i).Count - 1
                    If CType(system.getComponent(Me.slabTagConn(i)(scanSlabs)), FEslab3D).isActive(stg) Then
                        c1 = False
                        Exit For
                    End If
                Next

                ' A pair is tied only when none of its slabs is active at stg, so a node with no
                ' connected slab is always tied.
                If c1 = True Then
                    outputfile.WriteLine("equalDof" & " " & Me.soilnodesN1(i).id & " " & Me.soilnodesN2(i).id)

                End If


            Next
        End If


    End Sub

End Class
