' Holds a bridge model made of a deck, a list of Pier components with their bents and pile-cap
' foundations, two seat-type abutments and a second list of Bent piers, and runs the model through
' its stages: building default layouts, moving piers along the deck, writing an OpenSees Tcl
' script, reading analysis results back and drawing. Pier and abutment points come from passing a
' distance along the deck to Deck.getxyFromLi, so a deck must exist before piers are placed or
' moved. The script and recorder routines print to file number 1, which TclModelCreationNEW opens
' and closes. The pierComponents list feeds export, design, import and 3D rendering, while the
' piers list feeds the modal, gravity, performance, fragility, charting and deformed-shape
' routines.
Imports System.IO
Class BridgeModel
    Public wizardStep As Integer 'which wizard step you are on
    ''' <summary>
    ''' Global offset of the whole model; it is added to every drawn coordinate and to the camera
    ''' and target in editCamera, and is never applied to exported coordinates.
    ''' </summary>
    Public Xm, Ym, Zm As Double
    ''' <summary>
    ''' Bent list used only by the modal, gravity, performance, fragility, charting and
    ''' deformed-drawing routines; it is filled by addPiers and modifyPier, not by the default
    ''' builders.
    ''' </summary>
    Public piers As New List(Of Bent)
    Friend PierComponentsTrue As New List(Of piercomponent)
    ''' <summary>
    ''' Pier components in deck order: index i sits between span i and span i+1, which is why
    ''' several loops ask the deck for getSectionDepth(i + 1, 0) and pair spans(i) with spans(i +
    ''' 1).
    ''' </summary>
    Friend pierComponents As New List(Of Pier)

    Public Deck As New Deck
    Public abutmentA As New SeatTypeAbutment(0)
    Public abutmentB As New SeatTypeAbutment(1)
    Public isDefined As Boolean = False

    ''' <summary>
    ''' Filled by importPeriods with one value per line of the periods file, in file order.
    ''' </summary>
    Public T As New List(Of Double) 'modal periods
    ''' <summary>
    ''' Resets the deck, pier components, abutments, defined flag and periods; the piers list,
    ''' PierComponentsTrue, the offset and wizardStep keep their values.
    ''' </summary>
    Public Sub clear()
        pierComponents = New List(Of Pier)
        Deck = New Deck
        abutmentA = New SeatTypeAbutment(0)
        abutmentB = New SeatTypeAbutment(1)
        isDefined = False
        T = New List(Of Double)
    End Sub
    ''' <summary>
    ''' Builds a two-pier default bridge with its pier geometry in local coordinates: each pier's
    ''' two bents, its foundations and the cap beam are placed relative to the origin rather than to
    ''' the pier's deck point, and every bent and the common foundation get a pile cap built from a
    ''' copy of the first pile support in DS.
    ''' </summary>
    Public Sub createDefaultNEW(DS As DesignSection)
        clear() 'clear everything
        Me.modifyPosition(0, 0, 0)
        'Continuity
        Dim spanlocations As New List(Of Double) From {12.2, 34.6}
        ' The first deck exists only so getxyFromLi can turn the span locations 12.2 and 34.6 into
        ' plan points, one Pier component per location.
        Me.addDeckProperties(New XYdeckGeometry(1.505 * 10 ^ 6, 48.8),
                         New VerticalGeometry(0), spanlocations, True)
        Dim pierLocations As New List(Of pointLornetia)
        For i = 0 To spanlocations.Count - 1
            pierLocations.Add(Me.Deck.getxyFromLi(spanlocations(i)))
        Next
        Me.addPierComponents(pierLocations)

        ' Replaces the deck built above with a fresh one; the pier components keep the points
        ' already taken from the first deck, and the zero section and continuity flags below are
        ' applied to this new deck.
        Me.addDeckProperties(New XYdeckGeometry(1.505 * 10 ^ 6, 48.8), New VerticalGeometry(0), spanlocations, True)
        Me.Deck.AddZeroSection()
        ' Every span end is marked discontinuous, matching the non-monolithic, non-continuous pier
        ' connections set in the loop that follows.
        For i = 0 To Me.Deck.spans.Count - 1
            Me.Deck.spans(i).contineousStart = False
            Me.Deck.spans(i).contineousEnd = False
        Next
        For i = 0 To spanlocations.Count - 1
            Dim point As pointLornetia = Me.Deck.getxyFromLi(spanlocations(i))
            ' Index i + 1 follows the rule that pier i supports the start of span i + 1.
            Dim sectionDepth As Double = Me.Deck.getSectionDepth(i + 1, 0)

            pierComponents(i).deckIscontineous = False
            pierComponents(i).MonolithicConnectionL = False
            pierComponents(i).MonolithicConnectionR = False
            ' The left, right and central deck connections all receive identical parameter sets,
            ' so the three start out interchangeable.
            pierComponents(i).pierDeckConnectionL = New ContineousPierToDeckConnection(0.1, 1, 1, 4, 0, 0)
            pierComponents(i).pierDeckConnectionR = New ContineousPierToDeckConnection(0.1, 1, 1, 4, 0, 0)
            pierComponents(i).pierDeckConnection = New ContineousPierToDeckConnection(0.1, 1, 1, 4, 0, 0)
            pierComponents(i).hascapbeam = True
            ' Cap beam ends lie 4 on either side of the pier's local origin, giving it a length of
            ' 8, wider than the bents placed at -3 and +3.
            pierComponents(i).capbeam = New CapBeam(New NodeLORNETIA(0, 0, 0, -4), New NodeLORNETIA(0, 0, 0, 4))
            pierComponents(i).capbeam.modifySection(2)

            pierComponents(i).Bents.Clear()
            ' j = 0 gives a bent at y = -3 and j = 1 one at y = +3; j is also passed as the bent's
            ' index within the pier.
            For j = 0 To 1 'firstPiers
                Dim abovegroundPoint As New pointLornetia(0, 0, 0)
                abovegroundPoint.y = abovegroundPoint.y - 3 + (6 * j)
                Dim pier_i_j As New Bent(abovegroundPoint, 4.6, j)
                pier_i_j.modifySection(1)
                pierComponents(i).Bents.Add(pier_i_j)

                'Add foundations
                Dim A3 As New MOD_PileClass.Pile
                ' Copy fills A3 from the first registered pile support, so DS.PileSupports must
                ' hold at least one entry; the first segment of the copy is then overwritten in
                ' place, so it must already exist.
                DS.PileSupports(0).Copy(A3, True, True)
                A3.MyPile.Index = 0
                A3.MyPile.GeneralType = 0
                A3.MyPile.Li(0).Li = 0
                A3.MyPile.Li(0).Lf = 10
                A3.MyPile.Li(0).dL = 10
                A3.MyPile.Li(0).NonHelicalIndex = 0
                A3.MyPile.Lfix = 9
                A3.MyPile.Lfree = 1
                ' Each call appends one foundation, so after the inner loop the pier has one
                ' foundation per bent; the entry just added is reached through Count - 1.
                pierComponents(i).Bentfoundations.Add(DS.GenRectPileCapFixedDimensions(3, 3, 2.5, 2.5, A3.MyPile))
                pierComponents(i).Bentfoundations(pierComponents(i).Bentfoundations.Count - 1).T = 0.5
                pierComponents(i).Bentfoundations(pierComponents(i).Bentfoundations.Count - 1).xg = 0
                pierComponents(i).Bentfoundations(pierComponents(i).Bentfoundations.Count - 1).yg = 0
                pierComponents(i).Bentfoundations(pierComponents(i).Bentfoundations.Count - 1).zg = 0
            Next

            Dim A2 As New MOD_PileClass.Pile
            DS.PileSupports(0).Copy(A2, True, True)
            A2.MyPile.Index = 0
            A2.MyPile.GeneralType = 0
            A2.MyPile.Li(0).Li = 0
            A2.MyPile.Li(0).Lf = 10
            A2.MyPile.Li(0).dL = 10
            A2.MyPile.Li(0).NonHelicalIndex = 0
            A2.MyPile.Lfix = 9
            A2.MyPile.Lfree = 1
            ' The common foundation is built the same way but gets no xg, yg, zg values here.
            pierComponents(i).commonfoundation = DS.GenRectPileCapFixedDimensions(3, 3, 2.5, 2.5, A2.MyPile)
            pierComponents(i).commonfoundation.T = 0.5
        Next
        ' Abutment A sits at deck distance 0 and abutment B at the end of the last span; the
        ' connection angle is the negative of each abutment's rz.
        abutmentA.modifyStartingPosition(Me.Deck.getxyFromLi(0))
        abutmentA.AbutmentToDeckConnection = New AbutmentDeckConnection(1.0, 1.0, 1, 2, False, -abutmentA.position.rz)
        abutmentB.modifyStartingPosition(Me.Deck.getxyFromLi(Me.Deck.spans(Me.Deck.spans.Count - 1).Lf))
        abutmentB.AbutmentToDeckConnection = New AbutmentDeckConnection(1, 1, 1, 2, False, -abutmentB.position.rz)
    End Sub
    ''' <summary>
    ''' Builds the same two-pier layout as createDefaultNEW but in deck coordinates: the cap beam,
    ''' bents and per-bent foundations are placed about each pier's deck point, no common foundation
    ''' is created and no central deck connection is set. It does not call clear first, so the piers
    ''' list, T and isDefined keep their values.
    ''' </summary>
    Public Sub createDefaultMultipleBeam(DS As DesignSection)
        Me.modifyPosition(0, 0, 0)
        'Continuity
        Dim spanlocations As New List(Of Double) From {12.2, 34.6}
        Me.addDeckProperties(New XYdeckGeometry(1.505 * 10 ^ 6, 48.8),
                         New VerticalGeometry(0), spanlocations, True)
        Dim pierLocations As New List(Of pointLornetia)
        For i = 0 To spanlocations.Count - 1
            pierLocations.Add(Me.Deck.getxyFromLi(spanlocations(i)))
        Next
        Me.addPierComponents(pierLocations)

        Me.addDeckProperties(New XYdeckGeometry(1.505 * 10 ^ 6, 48.8), New VerticalGeometry(0), spanlocations, True)
        Me.Deck.AddZeroSection()
        For i = 0 To Me.Deck.spans.Count - 1
            Me.Deck.spans(i).contineousStart = False
            Me.Deck.spans(i).contineousEnd = False
        Next
        For i = 0 To spanlocations.Count - 1
            Dim point As pointLornetia = Me.Deck.getxyFromLi(spanlocations(i))
            Dim sectionDepth As Double = Me.Deck.getSectionDepth(i + 1, 0)

            pierComponents(i).deckIscontineous = False
            pierComponents(i).MonolithicConnectionL = False
            pierComponents(i).MonolithicConnectionR = False
            pierComponents(i).pierDeckConnectionL = New ContineousPierToDeckConnection(0.1, 1, 1, 4, 0, 0)
            pierComponents(i).pierDeckConnectionR = New ContineousPierToDeckConnection(0.1, 1, 1, 4, 0, 0)
            pierComponents(i).hascapbeam = True
            ' Cap beam ends are the pier's deck point shifted 4 either way in y, so the beam stays
            ' parallel to the global y axis whatever the deck direction.
            pierComponents(i).capbeam = New CapBeam(New NodeLORNETIA(0, point.x, point.y - 4, point.z), New NodeLORNETIA(0, point.x, point.y + 4, point.z))
            pierComponents(i).capbeam.modifySection(1)

            pierComponents(i).Bents.Clear()
            For j = 0 To 1 'firstPiers
                ' Each pass asks the deck for a new point, so shifting y by -3 or +3 does not move
                ' the other bent.
                Dim abovegroundPoint As pointLornetia = Me.Deck.getxyFromLi(spanlocations(i))
                abovegroundPoint.y = abovegroundPoint.y - 3 + (6 * j)
                Dim pier_i_j As New Bent(abovegroundPoint, 4.6, j)
                pier_i_j.modifySection(1)
                pierComponents(i).Bents.Add(pier_i_j)

                'Add foundations
                Dim A2 As New MOD_PileClass.Pile
                DS.PileSupports(0).Copy(A2, True, True)
                A2.MyPile.Index = 0
                A2.MyPile.GeneralType = 0
                ' A segment is appended only when the copied list is empty, so Li(0) below is
                ' always the first entry.
                If A2.MyPile.Li.Count = 0 Then
                    A2.MyPile.Li.Add(New Lsection(0, 0))
                End If
                A2.MyPile.Li(0).Li = 0
                A2.MyPile.Li(0).Lf = 10
                A2.MyPile.Li(0).NonHelicalIndex = 0
                ' Lfix is 4 here against 9 in createDefaultNEW; Lfree stays 1.
                A2.MyPile.Lfix = 4
                A2.MyPile.Lfree = 1
                pierComponents(i).Bentfoundations.Add(DS.GenRectPileCapFixedDimensions(3, 3, 2.5, 2.5, A2.MyPile))
                pierComponents(i).Bentfoundations(pierComponents(i).Bentfoundations.Count - 1).T = 0.5
                pierComponents(i).Bentfoundations(pierComponents(i).Bentfoundations.Count - 1).xg = pier_i_j.startpoint.x
                pierComponents(i).Bentfoundations(pierComponents(i).Bentfoundations.Count - 1).yg = pier_i_j.startpoint.y
                ' The foundation is dropped below the bent's start point by the bent height 4.6
                ' and the deck section depth; for example a start z of 0 and a section depth of
                ' 1.2 gives zg = -5.8.
                pierComponents(i).Bentfoundations(pierComponents(i).Bentfoundations.Count - 1).zg = pier_i_j.startpoint.z - 4.6 - sectionDepth
            Next

        Next
        abutmentA.modifyStartingPosition(Me.Deck.getxyFromLi(0))
        abutmentA.AbutmentToDeckConnection = New AbutmentDeckConnection(1.0, 1.0, 1, 2, False, -abutmentA.position.rz)
        abutmentB.modifyStartingPosition(Me.Deck.getxyFromLi(Me.Deck.spans(Me.Deck.spans.Count - 1).Lf))
        abutmentB.AbutmentToDeckConnection = New AbutmentDeckConnection(1, 1, 1, 2, False, -abutmentB.position.rz)
    End Sub

    Public Sub modifyPosition(xm As Double, ym As Double, zm As Double)
        Me.Xm = xm
        Me.Ym = ym
        Me.Zm = zm
    End Sub
    ''' <summary>
    ''' Rebuilds the Bent list with NumberOfPiers placeholders at the origin with zero height,
    ''' indexed 0 to NumberOfPiers - 1.
    ''' </summary>
    Public Sub addPiers(NumberOfPiers As Integer)
        Me.piers.Clear()
        For i = 1 To NumberOfPiers
            Me.piers.Add(New Bent(New pointLornetia(0, 0, 0, 0), 0, i - 1))
        Next
    End Sub
    ''' <summary>
    ''' One bent per deck distance, in list order; the bent count comes from locations, and the
    ''' heights start at zero.
    ''' </summary>
    Public Sub addPiers(numberofPiers As Integer, locations As List(Of Double))
        Me.piers.Clear()
        For i = 0 To locations.Count - 1
            Me.piers.Add(New Bent(Me.Deck.getxyFromLi(locations(i)), 0, i))
        Next
    End Sub

    ''' <summary>
    ''' Discards all existing pier components and creates one per point, with each list index used
    ''' as the pier's id.
    ''' </summary>
    Public Sub addPierComponents(locations As List(Of pointLornetia))
        Me.pierComponents.Clear()
        For i = 0 To locations.Count - 1
            pierComponents.Add(New Pier(locations(i), i))
        Next
    End Sub
    ''' <summary>
    ''' Resizes pierComponents to match locations while keeping the existing piers' configuration.
    ''' The first min(old, new) piers are moved to the new deck distances, extra piers are removed
    ''' from the end, and missing ones are cloned from the current last pier. For example 2 piers
    ''' and 4 locations: piers 0 and 1 move, then pier 1 is copied twice and the copies move to
    ''' locations 2 and 3 with ids 2 and 3.
    ''' </summary>
    Public Sub adjustPiers(locations As List(Of Double))
        ' The original count is kept because the removal loop changes pierComponents.Count while
        ' it runs.
        Dim l0 As Integer = Me.pierComponents.Count
        If locations.Count = Me.pierComponents.Count Then
            'adjust piers
            For i = 0 To Me.pierComponents.Count - 1
                Me.pierComponents(i).modifyStartingPosition(Me.Deck.getxyFromLi(locations(i)))
            Next
        ElseIf locations.Count < Me.pierComponents.Count Then
            'remove piers
            For i = 0 To locations.Count - 1
                Me.pierComponents(i).modifyStartingPosition(Me.Deck.getxyFromLi(locations(i)))
            Next
            For i = 1 To l0 - locations.Count
                Me.pierComponents.RemoveAt(Me.pierComponents.Count - 1)
            Next
        ElseIf locations.Count > Me.pierComponents.Count Then
            'add piers
            For i = 0 To Me.pierComponents.Count - 1
                Me.pierComponents(i).modifyStartingPosition(Me.Deck.getxyFromLi(locations(i)))
            Next
            'add
            For i = l0 To locations.Count - 1
                ' When there is no pier to clone, a new Pier is created at the location; after
                ' that first one exists, later iterations clone it.
                If Me.pierComponents.Count >= 1 Then
                    Me.pierComponents.Add(Me.pierComponents(Me.pierComponents.Count - 1).copyMe())
                    Me.pierComponents(i).modifyStartingPosition(Me.Deck.getxyFromLi(locations(i)))
                    Me.pierComponents(i).id = i
                Else
                    Dim bents As New List(Of Bent)
                    Dim fundations As New List(Of Footing)

                    bents.Add(New Bent(Me.Deck.getxyFromLi(locations(i)), 20, 0))
                    fundations.Add(New Footing(False))
                    Me.pierComponents.Add(New Pier(Me.Deck.getxyFromLi(locations(i)), i))
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Replaces an existing bent in place; an index at or past the end shows a critical message box
    ''' and leaves the list unchanged.
    ''' </summary>
    Public Sub modifyPier(pier As Bent, i As Integer)
        If i < Me.piers.Count Then
            'Exists: modify pier
            Me.piers(i) = pier
        Else
            'does not exist
            MsgBox("no pier with the id: " & i, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the deck with a new one, so any spans and sections configured on the old deck are
    ''' lost.
    ''' </summary>
    Public Sub addDeckProperties(DeckPlanGeometry As XYdeckGeometry, DeckVerticalGeometry As VerticalGeometry, spanLocs As List(Of Double), continueity As Boolean)
        Me.Deck = New Deck(DeckPlanGeometry, DeckVerticalGeometry, spanLocs)
    End Sub
    ''' <summary>
    ''' Changes the existing deck in place instead of rebuilding it, keeping the deck object and its
    ''' spans.
    ''' </summary>
    Public Sub addDeckPropertiesAdjustExisting(decklength As Double, curvature As Double, elevation As Double, SpanLocs As List(Of Double), continueity As Boolean)
        Me.Deck.modifyProperties(decklength, curvature, elevation, SpanLocs, True)
    End Sub

    ''' <summary>
    ''' Index i must already exist; out-of-range indices only raise a critical message box.
    ''' </summary>
    Public Sub modifySpan(ByRef span As span, i As Integer)
        If i < Me.Deck.spans.Count Then
            'Exists: modify span
            Me.Deck.spans(i) = span
        Else
            'does not exist
            MsgBox("no span with the id: " & i, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Returns a new model holding copies of the deck, non-null pier components and both abutments,
    ''' made with each part's own copyMe; the piers list, offset, periods and isDefined start fresh
    ''' in the new model. The return type is undeclared, so callers receive Object.
    ''' </summary>
    Public Function copyMe()
        Dim bridge As New BridgeModel
        If Not IsNothing(Deck) Then
            bridge.Deck = Deck.copyMe
        End If
        For i = 0 To pierComponents.Count - 1
            If Not IsNothing(pierComponents(i)) Then
                bridge.pierComponents.Add(pierComponents(i).copyMe)
            End If
        Next
        bridge.abutmentA = abutmentA.copyMe
        bridge.abutmentB = abutmentB.copyMe
        Return bridge
    End Function
    Public Sub copyFromExisting(modelFrom As BridgeModel)
        ' The deck is copied from modelFrom's, and only when this
        ' model already has a deck. Pier components and abutments are copied.
        If Not IsNothing(Deck) Then
            Deck = modelFrom.Deck.copyMe
        End If
        pierComponents.Clear()
        ' Null entries in the source are skipped, so the copy can be shorter than modelFrom's list
        ' and indices may shift.
        For i = 0 To modelFrom.pierComponents.Count - 1
            If Not IsNothing(modelFrom.pierComponents(i)) Then
                pierComponents.Add(modelFrom.pierComponents(i).copyMe)
            End If
        Next
        abutmentA = modelFrom.abutmentA.copyMe
        abutmentB = modelFrom.abutmentB.copyMe
    End Sub

    Public Sub ImposeInterfaceConstraints()

    End Sub


    Public Sub TclModelCreation(url As Object, Optional ModalProperties As Object = False)


    End Sub
    ''' <summary>
    ''' Writes BridgeModel.tcl into the url folder in a fixed order: model header, deck, each pier
    ''' with its interfaces to the adjacent spans, both abutments or fixed end nodes, then
    ''' foundations. The foundation files are written by a separate pass after the main file is
    ''' closed. The same four tag counters are passed, starting at 1, to every export in that order.
    ''' </summary>
    Public Sub TclModelCreationNEW(ByRef stg As Integer, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef tempSoils As List(Of MODsoils.Soil), url As String, Optional ModalProperties As Boolean = False)
        FileOpen(1, url & "/BridgeModel.tcl", OpenMode.Output)
        Dim nodeTag As Integer = 1
        Dim elementTag As Integer = 1
        Dim materialTag As Integer = 1
        Dim sectionTag As Integer = 1
        ' A 3D model with six degrees of freedom per node.
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6 ")
        Me.Deck.Export(nodeTag, elementTag, materialTag, sectionTag)

        For i = 0 To Me.pierComponents.Count - 1
            Dim sectionDepth As Double = Me.Deck.getSectionDepth(i + 1, 0)
            pierComponents(i).export(nodeTag, elementTag, materialTag, sectionTag)
            ' Pier i links the end of span i to the start of span i + 1, so the deck needs at
            ' least pierComponents.Count + 1 spans.
            pierComponents(i).InterfaceConstruction(Me.Deck.spans(i).InterfaceEnd(), Me.Deck.spans(i + 1).InterfaceStart(), Me.Deck.spans(i + 1).contineousEnd)
        Next
        If IsNothing(abutmentA) Then
            ' With no abutment, only the third degree of freedom of the first deck node is fixed;
            ' the other five are left free.
            PrintLine(1, "fix " & Me.Deck.spans(0).Nodes(0).id & " 0 0 1 0 0 0")
        Else
            abutmentA.export(nodeTag, elementTag, materialTag, sectionTag, Me.Deck.spans(0).InterfaceStart(), Me.Deck.spans(0).InterfaceStart())
        End If
        If IsNothing(abutmentB) Then
            PrintLine(1, "fix " & Me.Deck.spans.Last().Nodes.Last().id & " 0 0 1 0 0 0")
        Else
            abutmentB.export(nodeTag, elementTag, materialTag, sectionTag, Me.Deck.spans(Me.Deck.spans.Count - 1).InterfaceEnd(), Me.Deck.spans(Me.Deck.spans.Count - 1).InterfaceEnd())
        End If
        ' Foundations go into the main file only after every pier and abutment has been written.
        For i = 0 To Me.pierComponents.Count - 1
            pierComponents(i).exportFoundation()
        Next
        FileClose(1)

        ' foundationIndex is passed to every pier in turn.
        Dim foundationIndex As Integer = 0
        For i = 0 To Me.pierComponents.Count - 1
            pierComponents(i).createFoundationFiles(foundationIndex, stg, DS, DSindex, tempSoils, nodeTag, elementTag, materialTag, sectionTag)
        Next
    End Sub
    Public Sub TclModelCreationParallel(url As Object, AnalId As Object, Optional ModalProperties As Object = False)


    End Sub
    ''' <summary>
    ''' Prints to file number 1, so that file must already be open; it writes recorders for the
    ''' deck, then each pier component, then both abutments.
    ''' </summary>
    Public Sub preTCLRecorders(analysisId As Object)
        PrintLine(1, "### Recorders ### ")
        Deck.exportDisplacementRecorders(analysisId) 'main code is independet of the model

        For i = 0 To Me.pierComponents.Count - 1
            pierComponents(i).exportDisplacementRecorders(analysisId)
        Next
        abutmentA.exportDisplacementRecorders(analysisId)
        abutmentB.exportDisplacementRecorders(analysisId)

    End Sub

    Public Sub TCLpostRecorders(analysisID As Object)
        For i = 0 To Me.pierComponents.Count - 1
            pierComponents(i).exportPostRecorders(analysisID)
        Next
    End Sub
    Public Sub TCLmodalRecorders(numModes As Object)
        PrintLine(1, "### Recorders ### ")
        ' Modes run from 1 to numModes, and for each mode the deck and every entry of piers write
        ' their recorders.
        For mode = 1 To numModes
            Deck.exportModalRecorders(mode) 'main code is independent of the model
            For Pier_i = 0 To piers.Count - 1
                piers(Pier_i).exportModalRecorders(mode)
            Next
        Next
    End Sub
    ''' <summary>
    ''' The deck receives the load q, while each bent is passed 0.
    ''' </summary>
    Public Sub TclGravityLoads(q As Object)
        Me.Deck.exportGravityLoad(q)
        For i = 0 To piers.Count - 1
            piers(i).exportGravityLoad(0)
        Next
    End Sub

    ''' <summary>
    ''' Writes the opening section for the performance recorders; exportPerformanceRecorders and
    ''' exportPerformanceFileClose write the matching recorder and closing sections for the same
    ''' bents and abutments to file number 1.
    ''' </summary>
    Public Sub exportPerformanceFileOpen(analysisID As Object)
        PrintLine(1, "### Open files for recording ### ")

        For i = 0 To piers.Count - 1
            piers(i).exportPerformanceFileOpen(analysisID)
        Next

        abutmentA.exportPerformanceFileOpen(analysisID)
        abutmentB.exportPerformanceFileOpen(analysisID)

    End Sub
    Public Sub exportPerformanceRecorders(analysisID As Object)
        For i = 0 To piers.Count - 1
            piers(i).exportPerformanceRecorders(analysisID)
        Next
        abutmentA.exportPerformanceRecorders(analysisID)
        abutmentB.exportPerformanceRecorders(analysisID)
    End Sub
    Public Sub exportPerformanceFileClose(analysisID As Object)
        PrintLine(1, "### Close files for recording ### ")

        For i = 0 To piers.Count - 1
            piers(i).exportPerformanceFileClose(analysisID)
        Next
        abutmentA.exportPerformanceFileclose(analysisID)
        abutmentB.exportPerformanceFileclose(analysisID)
    End Sub

    Public Sub exportFragilityFiles(analysisID As Object)
        For i = 0 To piers.Count - 1
            piers(i).exportFragilityFiles(analysisID)
        Next
    End Sub
    Public Sub exportFragilityFilesOpen(analysisID As Object)
        For i = 0 To piers.Count - 1
            piers(i).exportFragilityFilesOpen(analysisID)
        Next
    End Sub
    Public Sub exportFragility(analysisID As Object)
        For i = 0 To piers.Count - 1
            piers(i).exportFragility(analysisID)
        Next
    End Sub

    ''' <summary>
    ''' Reads the results for one timestep: deck spans first, then pier components, then both
    ''' abutments.
    ''' </summary>
    Public Sub import(ByRef url As String, ByRef analysisID As Integer, ByRef stg As Integer, ByRef timestep As Integer)

        For i = 0 To Me.Deck.spans.Count - 1
            Me.Deck.spans(i).ImportDisplacementRecorders(url, analysisID, timestep)
        Next
        For i = 0 To pierComponents.Count - 1
            pierComponents(i).importDispStress(url, analysisID, stg, timestep)
        Next
        abutmentA.ImportDisplacementRecorders(url, analysisID, timestep)
        abutmentB.ImportDisplacementRecorders(url, analysisID, timestep)
    End Sub
    Public Sub importPeriods(url As Object)
        Dim T0 As String
        ' Periods are read from AnalysisResults/Periods.txt under url.
        T0 = url + "/AnalysisResults/Periods.txt"
        Dim textline As String
        Dim str() As String
        Dim sr = New StreamReader(T0)
        T.Clear()
        Do While Not (sr.EndOfStream)
            textline = sr.ReadLine()
            ' Splitting on spaces and tabs with empty entries removed makes runs of blanks count
            ' as one separator; only the first token of each line is kept.
            str = textline.Split(New String() {" ", Chr(9)}, StringSplitOptions.RemoveEmptyEntries)
            ' The token is converted implicitly to Double when it is added.
            T.Add(str(0))
        Loop
        sr.Close()
    End Sub
    Public Sub importModals(url As Object, modeid As Object)
        For i = 0 To Me.Deck.spans.Count - 1
            Me.Deck.spans(i).ImportModalRecorders(url, modeid)
        Next
        For i = 0 To piers.Count - 1
            piers(i).ImportModalRecorders(url, modeid)
        Next
    End Sub
    Public Sub importPerformance(url As Object, analysisID As Object, timestep As Object)
        For i = 0 To piers.Count - 1
            piers(i).ImportPerformanceRecorders(url, analysisID, timestep)
        Next
    End Sub

    ''' <summary>
    ''' Returns one PerformanceLocation per bent in piers order, as an untyped list.
    ''' </summary>
    Public Function GetPerformanceMonitoredLocations()
        Dim locations As New List(Of PerformanceLocation)
        For i = 0 To piers.Count - 1
            locations.Add(piers(i).GetPerformanceMonitoredLocations())
        Next
        Return locations
    End Function

    Public Sub importFragilities(url As Object, samplepoints As Object, PgaData As Object)
        For i = 0 To piers.Count - 1
            piers(i).importFragility(url, samplepoints, PgaData)
        Next
    End Sub
    Public Sub design(ByRef ds As DesignSection, ByRef pileanalyzer As PileAnalysisCalculator)
        For i = 0 To Me.pierComponents.Count - 1
            ' Designs each pier component in turn with the same design section and pile analyzer.
            Me.pierComponents(i).Design(ds, pileanalyzer, False, Project3D)
        Next
    End Sub

    ''' <summary>
    ''' Aims at the deck's midpoint, shifted by the model offset, and sets the camera back by 30% of
    ''' the midpoint's largest absolute coordinate. For example a midpoint of (10, 2, 0) with zero
    ''' offset gives scaleDist 3, target (10, 2, 0) and camera (13, -1, 3). When the midpoint is at
    ''' the origin, scaleDist is 0 and the camera sits on the target.
    ''' </summary>
    Public Sub editCamera(ByRef camera As pointLornetia,
                          ByRef target As pointLornetia)
        'set default camera position and look direction
        Dim center As pointLornetia = Me.Deck.getxyFromLi(Me.Deck.DeckPlanGeometry.decklength / 2)

        target = New pointLornetia(center.x + Me.Xm, center.y + Me.Ym, center.z + Me.Zm)

        Dim scaleDist As Double = 0.3 * Math.Max(Math.Max(Math.Abs(center.x), Math.Abs(center.y)), Math.Abs(center.z))
        ' Camera y is Ym + center.y - scaleDist, offset from the target's y.
        camera = New pointLornetia(center.x + Me.Xm + scaleDist,
                                Me.Ym + center.y - scaleDist,
                                +Me.Zm + center.z + scaleDist)

    End Sub
    ''' <summary>
    ''' Selects a bent by matching the text "pier " plus its index, so "pier 1" draws piers(1); when
    ''' nothing matches, it returns 0.
    ''' </summary>
    Public Function drawPerformanceComponent(ByRef illustration As PictureBox, ByRef graphics As Graphics, performancecomponent As String, PerformanceLocation As String)
        For i = 0 To Me.piers.Count - 1
            If performancecomponent = "pier " & i Then
                Return piers(i).drawPerformanceComponent(illustration, graphics, PerformanceLocation)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Charts the time history only for the bent whose label matches; an unmatched label draws
    ''' nothing.
    ''' </summary>
    Public Sub ChartTHperformance(Chart2 As DataVisualization.Charting.Chart,
                                    performancecomponent As String,
                                    PerformanceLocation As String,
                                                           analysisurl As String, analysisid As Integer, dt As Double)
        For i = 0 To Me.piers.Count - 1
            If performancecomponent = "pier " & i Then
                piers(i).ChartTHperformance(Chart2, PerformanceLocation, analysisurl, analysisid, dt)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Vlist and namelist are passed through unchanged to the matching bent, which fills them; with
    ''' no match they are left as they were.
    ''' </summary>
    Public Sub getChartSeries(Chart2 As DataVisualization.Charting.Chart, performancecomponent As String, PerformanceLocation As String, analysisurl As String, analysisid As Integer, dt As Double, ByRef Vlist As List(Of Object), ByRef namelist As List(Of String))
        For i = 0 To Me.piers.Count - 1


            If performancecomponent = "pier " & i Then
                piers(i).getChartSeries(Chart2, PerformanceLocation, analysisurl, analysisid, dt, Vlist, namelist)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Refreshes each pier component's 3D graphics using the depth of the span that starts at that
    ''' pier.
    ''' </summary>
    Public Sub update3Dgraphics(ByRef currentDS As Integer, ByRef currentstg As Integer)
        Dim sectionDepth As Double
        For i = 0 To Me.pierComponents.Count - 1
            sectionDepth = Me.Deck.getSectionDepth(i + 1, 0)
            Me.pierComponents(i).update3DGraphics(currentDS, currentstg, sectionDepth)
        Next
    End Sub
    ''' <summary>
    ''' Draws spans, pier components and abutments that have their draw flag set, each shifted by
    ''' the model offset. Abutment A uses the depth at the start of span 0 and abutment B the depth
    ''' at the end of the last span.
    ''' </summary>
    Public Sub RenderBridge(ByRef camera As point3d,
                                ByRef currentDS As Integer,
                                ByRef currentstg As Integer)

        Dim Dg As GraphicsObjectInt
        For i = 0 To Me.Deck.spans.Count - 1
            If Me.Deck.spans(i).BoleanDraw Then
                Dg = Me.Deck.spans(i).drawSpan(Me.Xm, Me.Ym, Me.Zm)
                Dg.drawWire()
                Dg.drawGraphics()
            End If
        Next

        Dim sectionDepth As Double
        For i = 0 To Me.pierComponents.Count - 1
            If Me.pierComponents(i).BoleanDraw Then
                sectionDepth = Me.Deck.getSectionDepth(i + 1, 0)
                Me.pierComponents(i).draw(sectionDepth, camera, Me.Xm, Me.Ym, Me.Zm, currentDS, currentstg)
            End If
        Next

        ' And evaluates both operands, so the abutment's draw flag is read even when the deck has
        ' no spans, and abutmentA must not be Nothing.
        If Me.Deck.spans.Count > 0 And Me.abutmentA.BooleanDraw Then
            sectionDepth = Me.Deck.getSectionDepth(0, 0)
            Me.abutmentA.Draw(sectionDepth, camera, Me.Xm, Me.Ym, Me.Zm)
        End If
        If Me.Deck.spans.Count > 0 And Me.abutmentB.BooleanDraw Then
            sectionDepth = Me.Deck.getSectionDepth(Me.Deck.spans.Count - 1, 1)
            Me.abutmentB.Draw(sectionDepth, camera, Me.Xm, Me.Ym, Me.Zm)
        End If

    End Sub
    ''' <summary>
    ''' Draws the deformed shape scaled by scale, using the piers list rather than pierComponents,
    ''' so piers(i) is paired with span depth i + 1.
    ''' </summary>
    Public Sub RenderDeformedBridge(camera, scale)

        For i = 0 To Me.Deck.spans.Count - 1
            If Me.Deck.spans(i).BoleanDrawDeformed Then
                Dim Dg As GraphicsObjectLORNETIA = Me.Deck.spans(i).drawDeformedSpan(scale)
                Dg.drawGraphics()
                Dg.drawWire(camera)
            End If
        Next

        Dim sectionDepth As Double
        For i = 0 To Me.piers.Count - 1
            If Me.piers(i).BoleanDraw Then
                sectionDepth = Me.Deck.getSectionDepth(i + 1, 0)
                Me.piers(i).drawDeformed(sectionDepth, scale, camera)
            End If
        Next

        If Not IsNothing(abutmentA) Then
            sectionDepth = Me.Deck.getSectionDepth(0, 0)
            Me.abutmentA.Drawdeformed(sectionDepth, scale, camera)
        End If
        If Not IsNothing(abutmentB) Then
            sectionDepth = Me.Deck.getSectionDepth(Me.Deck.spans.Count - 1, 1)
            ' abutmentB.dir is set to -1 before every deformed draw, so the drawing for the far
            ' abutment always gets this value whatever was set earlier.
            Me.abutmentB.dir = -1
            Me.abutmentB.Drawdeformed(sectionDepth, scale, camera)
        End If

    End Sub

    ''' <summary>
    ''' The limit-state fragility charts go only to the bent whose "pier " label matches.
    ''' </summary>
    Public Sub GetFragility(chart1, chart2, performancecomponent, PerformanceLocation, limitstate)
        For i = 0 To Me.piers.Count - 1
            If performancecomponent = "pier " & i Then
                piers(i).GetFragilityChart(chart1, chart2, PerformanceLocation, limitstate)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes a BridgeModel element whose only content is the attribute ID with the value 0.
    ''' </summary>
    Public Sub WriteXML(ByRef w As System.Xml.XmlWriter)
        w.WriteStartElement("BridgeModel")
        w.WriteAttributeString("ID", 0)

        For i = 0 To pierComponents.Count - 1

        Next

        w.WriteEndElement()

    End Sub

    Public Sub Load(url)

    End Sub
End Class
