''' <summary>
''' Models one pier as a set of vertical bents with an optional cap beam, pile-cap foundations and
''' the links to the deck above. It writes the analysis model as text lines to file number 1, reads
''' the results back and draws the pier in 3D. The deck link is a single connection when
''' deckIscontineous is True and a Left/Right pair when it is False. Each pair of Monolithic flags
''' and connection objects decides whether a side gets rigid links or a connection element, and the
''' export, recorder, import, draw and update methods all follow the same branches. Bentfoundations
''' is indexed in step with Bents, so footing k sits under bent k.
''' </summary>
Class Pier

    Public id As Integer
    Public name As String
    ''' <summary>
    ''' Global origin of the pier; bent, cap beam, connection and foundation positions are added to
    ''' it when exported or drawn.
    ''' </summary>
    Public startpoint As pointLornetia
    Public alignedWithDeck As Boolean = True
    Public DifferentAngle As Double
    ''' <summary>
    ''' Created inline, so every constructor starts with an empty list that can be appended to.
    ''' </summary>
    Public Bents As New List(Of Bent)
    Public isfixed As Boolean = False
    Public hasCommonFoundation As Boolean = False
    ''' <summary>
    ''' Created inline, so copyMe and copyFromExisting always have a target footing to Copy into,
    ''' even after the short constructors.
    ''' </summary>
    Public commonfoundation As MOD_Footings.Footing = New MOD_Footings.Footing(False)
    ''' <summary>
    ''' Parallel to Bents: footing k belongs to bent k, and createFoundationFiles indexes it by bent
    ''' position, so it needs at least as many entries as Bents.
    ''' </summary>
    Public Bentfoundations As New List(Of MOD_Footings.Footing)

    'When pile cap is modeled in FEA ( Has Cap Beam is true):
    Public hascapbeam As Boolean = False
    ''' <summary>
    ''' Read only when hascapbeam is True (drawing, interface nodes, export), but the copy methods
    ''' copy it whenever it is not Nothing.
    ''' </summary>
    Public capbeam As CapBeam
    Public MonolithicConnection As Boolean = True 'It refers to the vertical connection between Bents and cap
    Public pierDeckConnection As ContineousPierToDeckConnection 'It refers to the vertical connection between deck and cap
    'When deck is not continous it happens 2 time on the contrary cases
    Public deckIscontineous As Boolean = True
    Public MonolithicConnectionL As Boolean = True 'It refers to the vertical connection between Bents and cap
    Public pierDeckConnectionL As ContineousPierToDeckConnection 'It refers to the vertical connection between deck and cap
    Public MonolithicConnectionR As Boolean = True 'It refers to the vertical connection between Bents and cap
    Public pierDeckConnectionR As ContineousPierToDeckConnection 'It refers to the vertical connection between deck and cap

    ''' <summary>
    ''' Builds a complete default pier: two bents with their own pile-cap footings, a shared
    ''' footing, a cap beam that is switched off and three deck connections. It reads design section
    ''' 0 and its pile support 0, so a project with both must exist before this runs.
    ''' </summary>
    Public Sub New(ByVal name As String)
        Me.name = name
        Me.startpoint = New pointLornetia(0, 0, 0, 0)
        Me.id = 0
        '############################# temporary initialization
        Me.deckIscontineous = False
        Me.MonolithicConnectionL = False
        Me.MonolithicConnectionR = False
        Me.pierDeckConnectionL = New ContineousPierToDeckConnection(0.1, 1, 1, 4, 0, 0)
        Me.pierDeckConnectionR = New ContineousPierToDeckConnection(0.1, 1, 1, 4, 0, 0)
        Me.pierDeckConnection = New ContineousPierToDeckConnection(0.1, 1, 1, 4, 0, 0)
        '############################### temporary initialization

        'capbeam
        Me.hascapbeam = False
        ' Cap beam runs from y = -4 to y = +4 at the pier origin, which spans both default bents
        ' at y = -3 and y = +3.
        Me.capbeam = New CapBeam(New NodeLORNETIA(0, 0, -4, 0, 0, 0, 0, 0), New NodeLORNETIA(0, 0, 4, 0, 0, 0, 0, 0))
        Me.capbeam.modifySection(0)

        Me.Bents.Clear()

        ' ik = 0 gives y = -3 + 0 = -3 and ik = 1 gives y = -3 + 6 = 3, so the two bents sit 6
        ' apart, symmetric about the pier origin.
        For ik = 0 To 1 ' two columns
            Dim startbent As New pointLornetia(0, 0, 0, 0)
            startbent.y += -3 + 6 * ik
            ' Each bent gets length 4.6 and uses its loop index as its id.
            Dim bnt As Bent = New Bent(startbent, 4.6, ik)
            bnt.modifySection(0)
            Me.Bents.Add(bnt)
            'foundation

            Dim corePile As New MOD_PileClass.Pile()
            ' The pile is a copy of the first pile support of design section 0, then reset below
            ' to a single segment from 0 to 10 with Lfix 9 plus Lfree 1, matching that length.
            MOD_3D_Project.Project3D.DesignSections(0).PileSupports(0).Copy(corePile, True, True)
            corePile.MyPile.Index = 0
            corePile.MyPile.GeneralType = 0
            corePile.MyPile.Li(0).Li = 0
            corePile.MyPile.Li(0).Lf = 10
            corePile.MyPile.Li(0).dL = 10
            corePile.MyPile.Li(0).NonHelicalIndex = 0
            corePile.MyPile.Lfix = 9
            corePile.MyPile.Lfree = 1
            ' One rectangular pile cap per bent, built from the prepared pile.
            Me.Bentfoundations.Add(MOD_3D_Project.DesignSections(0).GenRectPileCapFixedDimensions(3, 3, 2.5, 2.5, corePile.MyPile))
            ' Count - 1 addresses the footing just added; its global position is set later in
            ' createFoundationFiles and update3DGraphics.
            Me.Bentfoundations(Me.Bentfoundations.Count - 1).T = 0.5
            Me.Bentfoundations(Me.Bentfoundations.Count - 1).xg = 0
            Me.Bentfoundations(Me.Bentfoundations.Count - 1).yg = 0
            Me.Bentfoundations(Me.Bentfoundations.Count - 1).zg = 0
        Next

        'commonFoundation
        Dim pileCore As New MOD_PileClass.Pile()
        MOD_3D_Project.DesignSections(0).PileSupports(0).Copy(pileCore, True, True)
        pileCore.MyPile.Index = 0
        pileCore.MyPile.GeneralType = 0
        pileCore.MyPile.Li(0).Li = 0
        pileCore.MyPile.Li(0).Lf = 10
        pileCore.MyPile.Li(0).dL = 10
        pileCore.MyPile.Li(0).NonHelicalIndex = 0
        pileCore.MyPile.Lfix = 9
        pileCore.MyPile.Lfree = 1
        Me.commonfoundation = MOD_3D_Project.DesignSections(0).GenRectPileCapFixedDimensions(3, 3, 2.5, 2.5, pileCore.MyPile)
        Me.commonfoundation.T = 0.5

    End Sub
    ''' <summary>
    ''' Sets only the start point and id; the cap beam and connection objects stay Nothing, and
    ''' copyMe fills them in after calling this.
    ''' </summary>
    Public Sub New(ByVal startingpoint As pointLornetia, ByVal id As Integer)
        ' Keeps the caller's point object itself, so later in-place edits of startpoint are seen
        ' by the caller too.
        Me.startpoint = startingpoint
        Me.id = id
    End Sub
    ''' <summary>
    ''' Each bent is copied through copyMe, so the caller's list and bents are not shared with this
    ''' pier. The cap beam is Nothing here, and hascapbeam is False, so generateDrawPoints only
    ''' touches the bents.
    ''' </summary>
    Public Sub New(ByVal startingpoint As pointLornetia, ByRef bents As List(Of Bent), ByVal id As Integer)

        Me.startpoint = startingpoint
        Me.id = id

        Me.Bents.Clear()
        For i = 0 To bents.Count - 1
            Me.Bents.Add(bents(i).copyMe)
        Next

        generateDrawPoints()

    End Sub
    ''' <summary>
    ''' Writes the six coordinates into the existing startpoint object rather than replacing it,
    ''' then rebuilds draw points so the bents and cap beam follow.
    ''' </summary>
    Public Sub modifyStartingPosition(ByRef startingposition As pointLornetia)
        Me.startpoint.x = startingposition.x
        Me.startpoint.y = startingposition.y
        Me.startpoint.z = startingposition.z

        Me.startpoint.rx = startingposition.rx
        Me.startpoint.ry = startingposition.ry
        Me.startpoint.rz = startingposition.rz
        generateDrawPoints()
    End Sub
    ''' <summary>
    ''' bentid is the position in Bents, not a bent's own id; an out-of-range value throws from the
    ''' List indexer.
    ''' </summary>
    Public Sub modifybentProperties(ByVal bentid As Integer, ByVal SectionEvolution As PierSectionEvolution, ByVal pierlength As Double)
        Me.Bents(bentid).modifyPierProperties(SectionEvolution, pierlength)
    End Sub
    Public Sub modifySection(ByVal bentid As Integer, ByVal section As Integer)
        Me.Bents(bentid).modifySection(section)
    End Sub
    ''' <summary>
    ''' Returns a deep copy: bents, footings, cap beam and connections are all new objects.
    ''' </summary>
    Public Function copyMe() As Pier
        ' The start point is rebuilt from x, y and z, so the copy does not share the source's
        ' point object.
        Dim pier2copy As New Pier(New pointLornetia(Me.startpoint.x, Me.startpoint.y, Me.startpoint.z, 0), Me.id)
        pier2copy.name = name
        pier2copy.id = Me.id
        pier2copy.isfixed = Me.isfixed

        pier2copy.hasCommonFoundation = Me.hasCommonFoundation
        pier2copy.hascapbeam = hascapbeam
        pier2copy.deckIscontineous = Me.deckIscontineous
        pier2copy.MonolithicConnection = Me.MonolithicConnection
        pier2copy.MonolithicConnectionL = Me.MonolithicConnectionL
        pier2copy.MonolithicConnectionR = Me.MonolithicConnectionR
        For ik = 0 To Me.Bents.Count - 1
            pier2copy.Bents.Add(Me.Bents(ik).copyMe())
        Next

        ' Copies into the footing created by the field initializer of the new pier.
        Me.commonfoundation.Copy(pier2copy.commonfoundation, True, True)

        For ik = 0 To Me.Bentfoundations.Count - 1
            ' A new Footing receives each copy, so the two piers never share footing objects.
            Dim ft As New MOD_Footings.Footing(True)
            Me.Bentfoundations(ik).Copy(ft, True, True)
            pier2copy.Bentfoundations.Add(ft)
        Next


        ' Objects that are Nothing in the source are left Nothing in the copy.
        If Not IsNothing(Me.capbeam) Then pier2copy.capbeam = capbeam.copyMe
        If Not IsNothing(Me.pierDeckConnection) Then pier2copy.pierDeckConnection = CType(pierDeckConnection.copyMe, ContineousPierToDeckConnection)

        If Not IsNothing(Me.pierDeckConnectionL) Then pier2copy.pierDeckConnectionL = CType(Me.pierDeckConnectionL.copyMe, ContineousPierToDeckConnection)
        If Not IsNothing(Me.pierDeckConnectionR) Then pier2copy.pierDeckConnectionR = CType(pierDeckConnectionR.copyMe, ContineousPierToDeckConnection)


        Return pier2copy
    End Function
    ''' <summary>
    ''' Overwrites this pier from another one in place: startpoint fields are assigned rather than
    ''' the object replaced, and bents and footings are cleared and refilled with copies.
    ''' </summary>
    Public Sub copyFromExisting(ByVal pier As Pier)
        Me.id = pier.id
        Me.startpoint.x = pier.startpoint.x
        Me.startpoint.y = pier.startpoint.y
        Me.startpoint.z = pier.startpoint.z

        Me.startpoint.rx = pier.startpoint.rx
        Me.startpoint.ry = pier.startpoint.ry
        Me.startpoint.rz = pier.startpoint.rz

        Me.hasCommonFoundation = pier.hasCommonFoundation
        Me.hascapbeam = pier.hascapbeam
        Me.deckIscontineous = pier.deckIscontineous
        Me.MonolithicConnection = pier.MonolithicConnection
        Me.MonolithicConnectionL = pier.MonolithicConnectionL
        Me.MonolithicConnectionR = pier.MonolithicConnectionR

        Me.Bents.Clear()
        For ik = 0 To pier.Bents.Count - 1
            Me.Bents.Add(pier.Bents(ik).copyMe)
        Next

        ' Copies into the existing commonfoundation object, which the field initializer guarantees
        ' is present.
        If Not IsNothing(pier.commonfoundation) Then pier.commonfoundation.Copy(Me.commonfoundation, True, True)

        Me.Bentfoundations.Clear()
        For ik = 0 To pier.Bentfoundations.Count - 1
            Dim ft As New MOD_Footings.Footing(True)
            pier.Bentfoundations(ik).Copy(ft, True, True)
            Me.Bentfoundations.Add(ft)
        Next

        ' When the source has no cap beam or connection, this pier keeps its own current one
        ' instead of clearing it.
        If Not IsNothing(pier.capbeam) Then Me.capbeam = pier.capbeam.copyMe
        If Not IsNothing(pier.pierDeckConnection) Then Me.pierDeckConnection = CType(pier.pierDeckConnection.copyMe, ContineousPierToDeckConnection)

        If Not IsNothing(pier.pierDeckConnectionL) Then Me.pierDeckConnectionL = CType(pier.pierDeckConnectionL.copyMe, ContineousPierToDeckConnection)
        If Not IsNothing(pier.pierDeckConnectionR) Then Me.pierDeckConnectionR = CType(pier.pierDeckConnectionR.copyMe, ContineousPierToDeckConnection)

    End Sub
    ''' <summary>
    ''' Rebuilds draw points for every bent and, only when the cap beam is enabled, for the cap
    ''' beam.
    ''' </summary>
    Public Sub generateDrawPoints()
        For ik = 0 To Me.Bents.Count - 1
            Me.Bents(ik).generateDrawPoints()
        Next
        If hascapbeam Then capbeam.generateDrawPoints()
    End Sub
    ''' <summary>
    ''' This subroutine creates the connection between the pair NODE at the end of each deck to the capbeam or the first pair of nodes of the pier
    '''                                        _____ DeckEnd
    '''                      D Interface     |    |________DeckStart
    '''           NODE1   ___    Line   ______|___ |
    '''  capbeam/Pier ___           ___          |   |NODE2
    '''                     1  |  2
    ''' </summary>
    ''' <param name="DeckInterfaceEnd"></param>
    ''' <param name="DeckInterfaceStart"></param>
    ''' <param name="DeckContineuity"></param>
    Public Sub InterfaceConstruction(ByRef DeckInterfaceEnd As List(Of NodeLORNETIA),
                                     ByRef DeckInterfaceStart As List(Of NodeLORNETIA), ByRef DeckContineuity As Boolean)
        ' With a cap beam the links start from the cap beam's interface nodes; otherwise from the
        ' first node of each bent.
        Dim InterfaceNodes As List(Of NodeLORNETIA) = GetInterfaceNodes()
        ' PrintLine writes to file number 1, which the caller must already have open; every export
        ' method here depends on that.
        PrintLine(1, "###### Pier " & id & "  connections between pier-deck########")
        If deckIscontineous Then
            ' Only element 0 of each deck list is used, so both lists must be non-empty. Example:
            ' two bents and no cap beam give two interface nodes, and each gets a link to the deck
            ' start node and one to the deck end node, four lines in total.
            If MonolithicConnection Then 'monolithic connection means that the bent is directly
                'connected to the deck/pier with rigidlink
                For i = 0 To InterfaceNodes.Count - 1
                    PrintLine(1, " rigidLink beam " & InterfaceNodes(i).id & "  " & DeckInterfaceStart(0).id)
                    PrintLine(1, " rigidLink beam " & InterfaceNodes(i).id & "  " & DeckInterfaceEnd(0).id)
                Next
            Else
                'make the construct of this connection 
                pierDeckConnection.InterfacePierStick(InterfaceNodes, DeckInterfaceStart)
            End If
        Else 'Left connection + right connection
            ' The left side of a discontinuous deck ties to the end of the deck span before the
            ' pier.
            If MonolithicConnectionL Then 'monolithic connection means that the bent is directly
                'connected to the deck/pier with rigidlink
                For i = 0 To InterfaceNodes.Count - 1
                    PrintLine(1, " rigidLink beam " & InterfaceNodes(i).id & "  " & DeckInterfaceEnd(0).id)
                Next
            Else
                'make the construct of this connection 
                pierDeckConnectionL.InterfacePierStick(InterfaceNodes, DeckInterfaceEnd)
            End If

            ' The right side ties to the start of the deck span after the pier.
            If MonolithicConnectionR Then 'monolithic connection means that the bent is directly
                'connected to the deck/pier with rigidlink
                For i = 0 To InterfaceNodes.Count - 1
                    PrintLine(1, " rigidLink beam " & InterfaceNodes(i).id & "  " & DeckInterfaceStart(0).id)
                Next
            Else
                'make the construct of this connection 
                pierDeckConnectionR.InterfacePierStick(InterfaceNodes, DeckInterfaceStart)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The bent case returns node 0 of each bent, the end opposite the one createFoundationFiles
    ''' attaches the footing to.
    ''' </summary>
    Public Function GetInterfaceNodes()

        If hascapbeam Then
            Return capbeam.InterfaceNodes
        Else
            Dim interfaceNodes As New List(Of NodeLORNETIA)
            For i = 0 To Bents.Count - 1
                interfaceNodes.Add(Bents(i).Nodes(0))
            Next
            Return interfaceNodes
        End If
    End Function
    ''' <summary>
    ''' The four counters are ByRef and handed to each sub-export in turn, so the order of calls
    ''' here decides the order of any ids they assign.
    ''' </summary>
    Public Sub export(ByRef nodeid As Integer, ByRef elementid As Integer, ByRef sectionid As Integer, ByRef materialid As Integer)

        PrintLine(1, " ")

        PrintLine(1, "########Pier " + CStr(Me.id + 1) + ": bents ########")
        For i = 0 To Me.Bents.Count - 1
            ' Bents receive the pier origin so their nodes are written in global coordinates.
            Me.Bents(i).export(Me.startpoint.x, Me.startpoint.y, Me.startpoint.z, nodeid, elementid, sectionid, materialid)

        Next

        ' A connection element is written only for a side that is not monolithic; monolithic sides
        ' were already written as rigid links by InterfaceConstruction.
        If deckIscontineous Then
            If Not MonolithicConnection Then

                PrintLine(1, "########Pier " + CStr(Me.id + 1) + ":pier to deck connection ########")
                pierDeckConnection.Export(startpoint.x, startpoint.y, startpoint.z, nodeid, elementid, materialid, sectionid)

            End If
        Else
            If Not MonolithicConnectionR Then

                PrintLine(1, "########Pier " + CStr(Me.id + 1) + ":pier to deck connection Left ########")
                pierDeckConnectionR.Export(startpoint.x, startpoint.y, startpoint.z, nodeid, elementid, materialid, sectionid)

            End If
            If Not MonolithicConnectionL Then

                PrintLine(1, "########Pier " + CStr(Me.id + 1) + ":pier to deck connection Right ########")
                pierDeckConnectionL.Export(startpoint.x, startpoint.y, startpoint.z, nodeid, elementid, materialid, sectionid)

            End If
        End If

        ' The cap beam is written after the bents and connections so it can take extra nodes at
        ' their positions.
        If Me.hascapbeam Then
            Dim additionalnodes As New List(Of NodeLORNETIA)
            ' Must run before capbeam.export: the cap beam mesh gets nodes at each bent top and
            ' connection bottom, and exportCapbeamBentConnection then finds them.
            Me.getadditionalnodescap(additionalnodes)

            PrintLine(1, "########Pier " + CStr(Me.id + 1) + ": capbeam ########")
            Me.capbeam.export(Me.startpoint.x, Me.startpoint.y, Me.startpoint.z, nodeid, elementid, sectionid, materialid, additionalnodes)


            PrintLine(1, "########Pier " + CStr(Me.id + 1) + ":bent to cap connection  ########")
            ' Needs the cap beam FEM nodes produced by the export just above.
            Me.exportCapbeamBentConnection()
        End If


    End Sub
    ''' <summary>
    ''' Builds one foundation model per bent, and none when the pier has a shared foundation. The id
    ''' and index counters are ByRef so numbering carries across piers.
    ''' </summary>
    Public Sub createFoundationFiles(ByRef foundationid As Integer, ByRef stg As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef tempSoils As List(Of MODsoils.Soil), ByRef NodeIndex As Integer, ByRef ElementIndex As Integer, ByRef sectionIndex As Integer, ByRef materialIndex As Integer)

        If Not Me.hasCommonFoundation Then
            Dim PileCapHold As New MOD_PileSettlementAnalysis.PileAnalysisCalculator
            For Ik = 0 To Me.Bents.Count - 1
                ' & binds more loosely than +, so id + 1 and Ik + 1 are added first: pier id 0,
                ' bent 0 gives "pier1bent1foundation". exportFoundation and exportPostRecorders
                ' use the same name pattern.
                Dim strname As String = "pier" & Me.id + 1 & "bent" & Ik + 1 & "foundation"
                ' Incremented before use, so a counter of 4 gives ids 5 and 6 to two bents.
                foundationid += 1
                Me.Bentfoundations(Ik).id = foundationid

                Me.Bentfoundations(Ik).xg = startpoint.x + Bents(Ik).startpoint.x
                Me.Bentfoundations(Ik).yg = startpoint.y + Bents(Ik).startpoint.y
                ' The footing is placed at the bent's base: pier z 0, bent z 0 and length 4.6 give
                ' zg = -4.6.
                Me.Bentfoundations(Ik).zg = startpoint.z + Bents(Ik).startpoint.z - Me.Bents(Ik).Length
                ' The last bent node is the one handed over as the point where the foundation
                ' attaches.
                PileCapHold.CreateModelLORNETIA(strname, stg, Me.Bents(Ik).Nodes(Me.Bents(Ik).Nodes.Count - 1), Me.Bentfoundations(Ik), DS, DSindex, tempSoils, False, Me.Bentfoundations(Ik).id, NodeIndex, ElementIndex, sectionIndex, materialIndex, MOD_3D_Project.Project3D)

            Next
        End If
    End Sub
    ''' <summary>
    ''' Collects points the cap beam mesh must contain: the top of each bent in global coordinates,
    ''' then the bottom nodes of every non-monolithic deck connection in use. Example: pier at (10,
    ''' 0, 5) and a bent at (0, -3, 0) give a node at (10, -3, 5).
    ''' </summary>
    Public Sub getadditionalnodescap(ByRef additionalnodes As List(Of NodeLORNETIA))
        For ik = 0 To Me.Bents.Count - 1
            additionalnodes.Add(New NodeLORNETIA(0, Me.startpoint.x + Me.Bents(ik).startpoint.x, Me.startpoint.y + Me.Bents(ik).startpoint.y, Me.startpoint.z + Me.Bents(ik).startpoint.z, 0, 0, 0, 0))
        Next
        If deckIscontineous Then
            If Not MonolithicConnection Then
                For ik = 0 To pierDeckConnection.BottomNodes.Count - 1
                    additionalnodes.Add(New NodeLORNETIA(0, pierDeckConnection.BottomNodes(ik).x, pierDeckConnection.BottomNodes(ik).y, pierDeckConnection.BottomNodes(ik).z, 0, 0, 0, 0))
                Next
            End If
        Else
            If Not MonolithicConnectionL Then
                For ik = 0 To pierDeckConnectionL.BottomNodes.Count - 1
                    additionalnodes.Add(New NodeLORNETIA(0, pierDeckConnectionL.BottomNodes(ik).x, pierDeckConnectionL.BottomNodes(ik).y, pierDeckConnectionL.BottomNodes(ik).z, 0, 0, 0, 0))
                Next
            End If
            If Not MonolithicConnectionR Then
                For ik = 0 To pierDeckConnectionR.BottomNodes.Count - 1
                    additionalnodes.Add(New NodeLORNETIA(0, pierDeckConnectionR.BottomNodes(ik).x, pierDeckConnectionR.BottomNodes(ik).y, pierDeckConnectionR.BottomNodes(ik).z, 0, 0, 0, 0))
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Ties each bent's first node to a cap beam node at the same position. Exit For stops at the
    ''' first match, so each bent gets at most one link, and a bent with no node within 1e-8 gets
    ''' none.
    ''' </summary>
    Public Sub exportCapbeamBentConnection()
        For ik = 0 To Me.Bents.Count - 1
            For jk = 0 To Me.capbeam.FEM_Nodes.Count - 1
                Dim ab As Double = BRAISnodeFunctions.BRAISnodeDistance(Me.capbeam.FEM_Nodes(jk), Me.Bents(ik).Nodes(0))

                If ab < 0.00000001 Then
                    PrintLine(1, " rigidLink beam " & Me.capbeam.FEM_Nodes(jk).id & "  " & Me.Bents(ik).Nodes(0).id)
                    Exit For
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Writes one source line per bent for the foundation files named in createFoundationFiles,
    ''' skipped when the foundation is shared.
    ''' </summary>
    Public Sub exportFoundation()
        If Not Me.hasCommonFoundation Then
            For ik = 0 To Me.Bents.Count - 1

                PrintLine(1, "###### call foundation###### ")
                PrintLine(1, "source pier" & Me.id + 1 & "bent" & ik + 1 & "foundation.tcl")
            Next
        End If

    End Sub
    Public Sub exportGravityLoad(ByVal q As Object)
        For ik = 0 To Me.Bents.Count - 1
            Me.Bents(ik).exportGravityLoad(q)
        Next
    End Sub
    ''' <summary>
    ''' Connection recorders are tagged with the pier id and "", "Left" or "Right", following the
    ''' same branches as export.
    ''' </summary>
    Public Sub exportDisplacementRecorders(ByVal analysisID As Object)
        For ik = 0 To Me.Bents.Count - 1
            Me.Bents(ik).exportDisplacementRecorders(analysisID)

        Next

        If deckIscontineous Then
            If Not MonolithicConnection Then
                pierDeckConnection.exportDisplacementRecorders(analysisID, Me.id, "")
            End If
        Else
            If Not MonolithicConnectionL Then
                pierDeckConnectionL.exportDisplacementRecorders(analysisID, Me.id, "Left")
            End If
            If Not MonolithicConnectionR Then
                pierDeckConnectionR.exportDisplacementRecorders(analysisID, Me.id, "Right")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Sources one recorder file per footing, using the same name pattern as the foundation files.
    ''' </summary>
    Public Sub exportPostRecorders(ByVal analysisID As Object)

        If Not Me.hasCommonFoundation Then
            For ik = 0 To Me.Bentfoundations.Count - 1
                PrintLine(1, "##call Foundation Recorders###")
                Dim strname As String = "pier" & Me.id + 1 & "bent" & ik + 1 & "foundation"
                PrintLine(1, "source " & strname & "recorder.tcl")

            Next
        End If

    End Sub
    ''' <summary>
    ''' Reads results in the same order and branches used for the recorders: bents, then the active
    ''' deck connections, then the footings.
    ''' </summary>
    Public Sub importDispStress(ByVal url As Object, ByVal analysisid As Object, ByVal stg As Object, ByVal timestep As Object)

        For ik = 0 To Me.Bents.Count - 1
            Me.Bents(ik).ImportDisplacementRecorders(url, analysisid, timestep)
        Next

        If deckIscontineous Then
            If Not MonolithicConnection Then
                pierDeckConnection.importDisplacementRecorders(url, analysisid, timestep, Me.id, "")
            End If
        Else
            If Not MonolithicConnectionL Then
                pierDeckConnectionL.importDisplacementRecorders(url, analysisid, timestep, Me.id, "Left")
            End If
            If Not MonolithicConnectionR Then
                pierDeckConnectionR.importDisplacementRecorders(url, analysisid, timestep, Me.id, "Right")
            End If
        End If
        If Not Me.hasCommonFoundation Then
            For ik = 0 To Me.Bentfoundations.Count - 1
                ' stg selects the stage entry in CapMeshResults, so that stage's results must
                ' already exist for every footing.
                Bentfoundations(ik).pilegroupAnalysis.getresultsLORNETIA(Bentfoundations(ik), OpenSeesDIR, Bentfoundations(ik).Piles, stg, Bentfoundations(ik).CapMeshResults(stg), Bentfoundations(ik).TreatAsPileRaft)
            Next ik

        End If
    End Sub
    Public Sub exportModalRecorders(ByVal modeid As Object)

    End Sub
    ''' <summary>
    ''' Only the bents read modal results.
    ''' </summary>
    Public Sub ImportModalRecorders(ByVal url As Object, ByVal modeid As Object)
        For ik = 0 To Me.Bents.Count - 1
            Me.Bents(ik).importModalRecordersBents(url, modeid)
        Next

    End Sub
    ''' <summary>
    ''' For each footing the steps run in a fixed order: combined displacements and moments over all
    ''' stages, cap calculations and checks, cap graphics, critical lateral pile summary, critical
    ''' summary and the cap summary. It loops over Bentfoundations whatever hasCommonFoundation is.
    ''' </summary>
    Public Sub Design(ByRef DS As MOD_DesignSection.DesignSection, ByRef pileanalyzer As MOD_PileSettlementAnalysis.PileAnalysisCalculator, ByRef OptUsePileProfileSettings As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        For ik = 0 To Me.Bentfoundations.Count - 1
            pileanalyzer.SetPileCombinedDXallStages(Bentfoundations(ik).Piles)
            pileanalyzer.SetCombinedMomentsAllStages(Bentfoundations(ik).Piles)

            pileanalyzer.CalculatePileCapsAndChecksAllStages(Bentfoundations(ik), DS, OptUsePileProfileSettings, True, P3)
            pileanalyzer.Set3DgraphCapResults(Bentfoundations(ik))
            pileanalyzer.SummarizeCriticalLateralPileResultsFooting(Bentfoundations(ik))
            pileanalyzer.SetCriticalSummaryResults(Bentfoundations(ik).RES.CapSummaryResults, Bentfoundations(ik).CapMeshResults)
            Bentfoundations(ik).RES.CalculatePileCapSummary(Bentfoundations(ik))
        Next
    End Sub
    Public Sub update3DGraphics(ByRef currentDS As Integer, ByRef currentstg As Integer, ByRef Hc As Double)
        ' hdif starts at Hc and grows by the thickness of each non-monolithic connection in use,
        ' so footings drop by the full height above the bent tops.
        Dim hdif As Double = Hc
        If deckIscontineous Then
            If Not MonolithicConnection Then
                hdif += pierDeckConnection.getThickness
            End If
        Else
            If Not MonolithicConnectionL Then
                hdif += pierDeckConnectionL.getThickness
            End If
            If Not MonolithicConnectionR Then
                hdif += pierDeckConnectionR.getThickness
            End If
        End If

        For ik = 0 To Me.Bentfoundations.Count - 1

            'temporary assigned the base of the bent as the foundation invert
            Me.Bentfoundations(ik).xg = startpoint.x + Me.Bents(ik).startpoint.x
            Me.Bentfoundations(ik).yg = startpoint.y + Me.Bents(ik).startpoint.y
            ' Example: pier and bent z 0, bent length 4.6, Hc 1 and one connection 0.2 thick give
            ' zg = 0 - 4.6 - 1.2 = -5.8.
            Me.Bentfoundations(ik).zg = startpoint.z + Me.Bents(ik).startpoint.z - Me.Bents(ik).Length - hdif

            With Me.Bentfoundations(ik)

                Dim px() As Double
                Dim py() As Double
                ' Fills px and py with the outline points of the cap; they bound the footprint
                ' below.
                .GeneratePathPTS(px, py, True, False)

                Dim xm As Double = px(0), ym As Double = py(0), xM1 As Double = px(0), yM1 As Double = py(0)
                For jk = 0 To px.GetUpperBound(0)

                    ' The extents start at the first path point, so the bounds cover only the
                    ' outline.
                    xm = Math.Min(xm, px(jk))
                    ym = Math.Min(ym, py(jk))
                    xM1 = Math.Max(xM1, px(jk))
                    yM1 = Math.Max(yM1, py(jk))
                Next
                ' B is the larger footprint side: an outline from -1.5 to 1.5 in x and y gives B =
                ' 3, so load graphics are scaled by 0.3.
                Dim B As Double = Math.Max(Math.Abs(xm - xM1), Math.Abs(ym - yM1)) 'maximum projection on the longitudinal axis
                ' b1 needs both the deformed mesh visible and the design section calculated; it
                ' switches the deformed pile graphics.
                Dim b1 As Boolean = (SlabDeformedMeshIsVisible And MOD_3D_Project.DesignSections(currentDS).IsCalculated)
                Dim dscale As Double
                ' dscale stays 0 when the deformed mesh is hidden or the stage has no cap mesh results.
                If SlabDeformedMeshIsVisible AndAlso .CapMeshResults.Count > currentstg Then dscale = 0.1 * B * .CapMeshResults.Item(currentstg).getDeformScale()
                .updateloadgraphics(currentstg, B * 0.1)
                .updateSlabGraphics(currentDS, currentstg, B, xm, xM1, ym, yM1, dscale)
                .updatepilegraphics(currentstg, b1, dscale)

            End With
        Next

    End Sub
    ''' <summary>
    ''' Draws downward from ho: each non-monolithic connection adds its thickness to hb, so the cap
    ''' beam, bents and foundations sit below the connections.
    ''' </summary>
    Public Sub draw(ByVal ho As Double, ByVal camera As Object, ByVal xm As Double, ByVal ym As Double, ByVal zm As Double, ByRef currentDS As Integer, ByRef currentstg As Integer)

        Dim hb = ho

        If deckIscontineous Then
            If Not MonolithicConnection Then
                ' Left and right connections are drawn 1 unit either side of the pier origin in x
                ' so both stay visible.
                pierDeckConnection.draw(startpoint.x - 1, startpoint.y, startpoint.z - ho, camera)
                hb += pierDeckConnection.getThickness
            End If
        Else
            If Not MonolithicConnectionL Then
                pierDeckConnectionL.draw(startpoint.x - 1, startpoint.y, startpoint.z - ho, camera)
                hb += pierDeckConnectionL.getThickness
            End If
            If Not MonolithicConnectionR Then
                pierDeckConnectionR.draw(startpoint.x + 1, startpoint.y, startpoint.z - ho, camera)
                hb += pierDeckConnectionR.getThickness
            End If
        End If

        If hascapbeam Then capbeam.draw(hb, camera, startpoint.x + xm, startpoint.y + ym, startpoint.z + zm)


        For ik = 0 To Me.Bents.Count - 1
            Me.Bents(ik).draw(hb, camera, startpoint.x + xm, startpoint.y + ym, startpoint.z + zm)
        Next
        ' Foundations are drawn after the bents, using the same hb.
        RenderFoundations(hb, camera, currentDS, currentstg)


    End Sub
    ''' <summary>
    ''' Draws load, slab and pile graphics for each footing, then the soil layers once after all
    ''' footings.
    ''' </summary>
    Public Sub RenderFoundations(ByRef Hb As Double, ByRef camera As Object, ByRef currentDS As Integer, ByRef currentstg As Integer)

        For ik = 0 To Me.Bentfoundations.Count - 1
            With Me.Bentfoundations(ik)

                .renderLoadGraphics()
                .renderSlabGraphics(currentDS, currentstg)
                .renderpilegraphics()

                If .CapMeshResults.Count And MOD_3D_Project.DesignSections(currentDS).IsCalculated Then

                    ' The pile loop stops at the first pile without stress results.
                    For jk = 0 To .Piles.Count - 1
                        'render only one pile to show the profiiles
                        If .Piles(jk).MyPile.MyRes.StressPoints Is Nothing Then Exit For
                        Dim Lf As Double = .Piles(jk).MyPile.MyPile.Li(.Piles(jk).MyPile.MyPile.Li.Count - 1).Lf
                    Next

                End If

            End With
        Next

        renderSoilLayers(camera)

    End Sub
    ''' <summary>
    ''' Ignores any caller's choice of section and stage and uses the current design section and its
    ''' current stage.
    ''' </summary>
    Public Sub renderSoilLayers(ByVal camera As Object)


        Dim currentDS As Integer = nDesignSection
        Dim currentstg As Integer = MOD_3D_Project.DesignSections(currentDS).StageCur
        'render only one soil profile relative to the bearing layer
        For ik = 0 To Me.Bentfoundations.Count - 1
            With Me.Bentfoundations(ik)
                Dim px() As Double
                Dim py() As Double
                .GeneratePathPTS(px, py, True, False)

                Dim xm, ym, xM1, yM1 As Double
                For jk = 0 To px.GetUpperBound(0)

                    xm = Math.Min(xm, px(jk))
                    ym = Math.Min(ym, py(jk))
                    xM1 = Math.Max(xM1, px(jk))
                    yM1 = Math.Max(yM1, py(jk))
                Next
                'get the centre point of reference
                Dim cx1 As Double = (xM1 + xm) / 2
                Dim cy1 As Double = (yM1 + ym) / 2
                Dim box1 As Double = (xM1 - xm) * 1.5
                Dim boy1 As Double = (yM1 - ym) * 1.5

                'call the Boring at the particular location
                Dim mm1 As Double = 0 * Math.Sqrt(camera.x ^ 2 + camera.y ^ 2 + camera.z ^ 2)
                ' The boring is taken at position 0 of the current stage and drawn once per
                ' footing, offset by that footing's global position.
                Dim boring1 As MOD_BoringClass.Boring = MOD_3D_Project.DesignSections(currentDS).BoringAtX(0, currentstg, MOD_3D_Project.Project3D.Soils)
                ' Layers are 1-based. Each box runs from the layer's top elevation to the next
                ' layer's top: EL(1) = 0 and EL(2) = -5 give a box 5 high from 0. The last layer
                ' extends a fixed 60 below its own top.
                For jk = 1 To boring1.Nlayers
                    Dim t As Single = boring1.EL(jk)
                    Dim B As Single
                    If jk = boring1.Nlayers Then
                        B = (boring1.EL(jk) - 60)
                    Else
                        B = boring1.EL(jk + 1)
                    End If
                    renderBox(cx1 + .xg, cy1 + .yg, t + .zg, box1, boy1, t - B, 0.13, mm1, MOD_3D_Project.Project3D.Soils(boring1.MyLayers(jk).LayerIndx).Color)
                Next

            End With
        Next


    End Sub
    ''' <summary>
    ''' Draws the bents and then the active deck connections with the given deformation scale,
    ''' following the same connection branches as draw.
    ''' </summary>
    Public Sub drawDeformed(ByVal ho As Double, ByVal camera As Object, ByRef scale As Double, ByVal xm As Double, ByVal ym As Double, ByVal zm As Double)

        For ik = 0 To Me.Bents.Count - 1
            Me.Bents(ik).drawDeformed(ho, scale, camera)
        Next

        If deckIscontineous Then
            If Not MonolithicConnection Then
                pierDeckConnection.drawDeformed(startpoint.x, startpoint.y, startpoint.z - ho, scale, camera)
            End If
        Else
            If Not MonolithicConnectionL Then
                pierDeckConnectionL.drawDeformed(startpoint.x, startpoint.y, startpoint.z - ho, scale, camera)
            End If
            If Not MonolithicConnectionR Then
                pierDeckConnectionR.drawDeformed(startpoint.x, startpoint.y, startpoint.z - ho, scale, camera)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True unconditionally.
    ''' </summary>
    Public Function BoleanDraw()


        Return True


    End Function

End Class
