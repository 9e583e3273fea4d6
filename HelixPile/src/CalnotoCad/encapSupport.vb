' Turns one support record of a design section into CAD geometry and labels for an elevation
' drawing, where the support's X and Z become the drawing's x and y. The constructor stores the
' record in thisSupport, and every other method reads it together with a parent design section
' that supplies the section arrays indexed by thisSupport.Index, the layer names and the
' convDXtoBig size conversion. render draws the support body in local coordinates (origin, angle
' 0) into the caller's collection and returns a block reference that carries only the insertion
' point and rotation; hydraulic struts go through renderHydraulics, which uses
' renderConnectorBlock, renderTransition and renderStiffeners, and wales go through renderWale or
' renderWaleSupport. renderSupportReactions builds a separate block of reaction arrows and value
' labels for one stage index. Callers must pass a stage index that is valid for the support's
' per-stage arrays and a parent section whose arrays match the support's type and index.
Namespace CalnotoCad
Friend Class encapSupport

    'riferimento interno
    Friend thisSupport As New MOD_Supports.Support
    Private supportBlock As New classEntitiesCollection


    Public Sub New(ByRef sup As MOD_Supports.Support)
        thisSupport = sup
    End Sub


    ''' <summary>
    ''' Returns the support's X and Z as the drawing's x and y, with z set to 0, so the X-Z
    ''' elevation maps onto the flat drawing plane.
    ''' </summary>
    Friend Function getPosition() As sVertexType
        Return New sVertexType(thisSupport.X, thisSupport.Z, 0)
    End Function


    Friend Function getAngle() As Double
        Return (thisSupport.Angle)
    End Function


    ''' <summary>
    ''' Wraps IsActive for the given stage index; if the lookup throws for any reason, Return
    ''' Nothing is converted to False for a Boolean, so the caller gets an inactive result instead
    ''' of an exception.
    ''' </summary>
    Friend Function isActive(ByVal index As Integer) As Boolean
        'condizione di sicurezza
        Try
            Return thisSupport.IsActive(index)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Maps the support type to the display label used in names and drawings; any type not listed
    ''' falls to "Other", and getName falls back to this label for types that have no named section.
    ''' </summary>
    Friend Function getTypeName() As String
        Select Case thisSupport.Type
            Case MOD_Supports.SupportType.Tieback
                Return "Tieback"
            Case MOD_Supports.SupportType.Strut
                Return "Strut"
            Case MOD_Supports.Raker
                Return "Raker"
            Case MOD_Supports.SupportType.Slab
                Return "Slab"
            Case MOD_Supports.Fixed
                Return "Fixed"
            Case MOD_Supports.Spring
                Return "Spring"
            Case MOD_Supports.WaleSupport
                Return "Wale Support"
            Case Else
                Return "Other"
        End Select
    End Function


    ''' <summary>
    ''' Resolves a name by fetching the section record at thisSupport.Index from the parent's array
    ''' that matches the type: tiebacks from rTiebacks, slabs from rSlabs, and struts and rakers
    ''' from the hydraulic, steel or timber array chosen by StrutSectionType. Fixed, spring, wale
    ''' supports and other types have no record there, so their type label is returned. The index
    ''' must exist in the chosen array, otherwise the array access fails.
    ''' </summary>
    Friend Function getName(ByVal parentDS As encapDesignSection) As String
        Select Case thisSupport.Type
            Case MOD_Supports.SupportType.Tieback
                Dim thisTieback As MOD_Tiebacks.Tieback
                thisTieback = parentDS.arrayRefs.rTiebacks(thisSupport.Index)
                Return thisTieback.Name

            Case MOD_Supports.SupportType.Strut, MOD_Supports.Raker
                Select Case thisSupport.StrutSectionType
                    Case MOD_Supports.StrutHydraulic
                        Dim thisStrut As MOD_HydraulicStruts.HydraulicStrut
                        thisStrut = parentDS.arrayRefs.rHydraulicStruts(thisSupport.Index)
                        Return thisStrut.Name
                    Case MOD_Supports.StrutSteel
                        Dim thisStrut As MOD_Struts.Strut
                        thisStrut = parentDS.arrayRefs.rStruts(thisSupport.Index)
                        Return thisStrut.name
                    Case MOD_Supports.StrutTimber
                        Dim thisStrut As MOD_TimberSections.TimberSection
                        thisStrut = parentDS.arrayRefs.rTimberStruts(thisSupport.Index)
                        Return thisStrut.Name
                End Select

            Case MOD_Supports.SupportType.Slab
                Dim thisSlab As MOD_ConcreteSections.ConcreteSection
                thisSlab = parentDS.arrayRefs.rSlabs(thisSupport.Index)
                Return thisSlab.Name

            Case Else
                Return getTypeName()
        End Select
    End Function


    ''' <summary>
    ''' Returns the drawn depth of the support's section, converted with convDXtoBig: the tieback's
    ''' Dfix, the main section depth of a hydraulic strut, the beam depth of a steel strut, the
    ''' timber depth, or the slab thickness H. Unlike getName, wale supports take the strut branch
    ''' here and read the strut arrays chosen by StrutSectionType.
    ''' </summary>
    Friend Function getSupportHeight(ByRef parentDS As encapDesignSection) As Double
        Select Case thisSupport.Type
            'tiebacks
            Case MOD_Supports.SupportType.Tieback
                Dim thisTieback As MOD_Tiebacks.Tieback
                thisTieback = parentDS.arrayRefs.rTiebacks(thisSupport.Index)
                Return parentDS.convDXtoBig(thisTieback.Dfix)
            'struts dirette
            Case MOD_Supports.SupportType.Strut, MOD_Supports.Raker, MOD_Supports.WaleSupport
                Select Case thisSupport.StrutSectionType
                    Case MOD_Supports.StrutHydraulic
                        Dim thisStrut As MOD_HydraulicStruts.HydraulicStrut
                        thisStrut = parentDS.arrayRefs.rHydraulicStruts(thisSupport.Index)
                        Return parentDS.convDXtoBig(thisStrut.MainStrutSection.BM.D)
                    Case MOD_Supports.StrutSteel
                        Dim thisStrut As MOD_Struts.Strut
                        thisStrut = parentDS.arrayRefs.rStruts(thisSupport.Index)
                        Return parentDS.convDXtoBig(thisStrut.BM.D)
                    Case MOD_Supports.StrutTimber
                        Dim thisStrut As MOD_TimberSections.TimberSection
                        thisStrut = parentDS.arrayRefs.rTimberStruts(thisSupport.Index)
                        Return parentDS.convDXtoBig(thisStrut.D)
                End Select
            Case MOD_Supports.SupportType.Slab
                Dim thisSlab As MOD_ConcreteSections.ConcreteSection
                thisSlab = parentDS.arrayRefs.rSlabs(thisSupport.Index)
                Return parentDS.convDXtoBig(thisSlab.H)
            ' Fixed and Spring have empty branches, so they leave the Select without a Return and
            ' the function ends with Double's default of 0, the same result as Case Else.
            Case MOD_Supports.Fixed
            Case MOD_Supports.Spring
            Case Else
                Return 0
        End Select
    End Function


    ''' <summary>
    ''' Builds a block of reaction arrows and value labels for stage indx on the reactions layer.
    ''' The start arrow sits at the support point and the end arrow at the far end, each drawn only
    ''' when the number of walls drawn matches that end's wall index or both walls are drawn. A
    ''' support that is inactive at this stage returns the block with no entities.
    ''' </summary>
    Friend Function renderSupportReactions(ByRef prj As classProject, ByRef parentDS As encapDesignSection, indx As Integer, renderJustActive As Boolean, cutOffX As Double, flagBackwards As Boolean) As sSimpleBlock
        Dim layerName As String = parentDS.layerName_Reactions
        ' Arrow length scales with text height: with baseTxtHt 2.5 the ratio is 0.125, so a
        ' reaction of 80 gives an arrow 10 long.
        Dim scaleRatio As Double = prj.settings.baseTxtHt * 0.05
        Dim blck As New sSimpleBlock(layerName, "ByLayer")
        If Not thisSupport.IsActive(indx) Then
            Return blck
        End If
        Dim p1 As New sVertexType
        Dim rotation As Double = 0
        Dim reactionL As Double
        Dim reactionR As Double
        Dim txtAlignment As Integer
        Dim txtAlignmentEnd As Integer
        Dim nWalls As Integer = prj.getWallsToDraw

        p1.x = thisSupport.X
        p1.y = thisSupport.Z
        ' 270 - Angle - 180 reduces to 90 - Angle, so for Angle 15 the base direction is 75
        ' degrees; tiebacks keep it and every other listed type turns it by a further 180 below.
        rotation = 270 - thisSupport.Angle - 180
        ' Supports seen from behind get the arrow turned by 180 and its point moved along x by
        ' Lfree, forward for wall 0 and backward for wall 1; render applies the same shift to the
        ' block position so arrows and bodies stay together.
        If flagBackwards Then
            rotation += 180
            If thisSupport.WallIndex = 0 Then
                p1.x = thisSupport.X + thisSupport.Lfree
            ElseIf thisSupport.WallIndex = 1 Then
                p1.x = thisSupport.X - thisSupport.Lfree
            End If
        End If

        ' Struts and slabs placed with only one wall drawn put the start arrow at the caller's
        ' cutOffX instead of at the support point.
        Select Case thisSupport.Type
            Case MOD_Supports.SupportType.Strut
                rotation += 180
                If nWalls <> 2 Then
                    p1.x = cutOffX
                End If
            Case MOD_Supports.Raker
                rotation += 180
            Case MOD_Supports.SupportType.Slab
                rotation += 180
                If nWalls <> 2 Then
                    p1.x = cutOffX
                End If
            Case MOD_Supports.Fixed
                rotation += 180

            Case MOD_Supports.Spring
                rotation += 180

            Case MOD_Supports.WaleSupport
                rotation += 180
            Case MOD_Supports.SupportType.Tieback
        End Select

        ' Start labels of supports on wall 1 get a different text alignment; supports on wall 0
        ' keep alignment 0.
        If thisSupport.WallIndex = 1 Then
            txtAlignment = 11
        End If

        ' VB Mod on a Double keeps the sign of the left operand: a strut at Angle -30 goes 120 +
        ' 180 = 300 and stays 300, a strut at Angle 15 drawn backwards goes 75 + 180 + 180 = 435
        ' and becomes 75, and a tieback at Angle 100 stays at -10.
        rotation = rotation Mod 360

        ' With nWalls 2 both ends are drawn; otherwise only the end whose wall index equals
        ' nWalls.
        If nWalls = thisSupport.WallIndex Or nWalls = 2 Then
            ' Proportional mode uses the stage force FxST; otherwise the arrow has a fixed length
            ' of 50 scaled units whose sign only sets the direction, e.g. a force of -320 gives
            ' -50.
            If prj.settings.settingDiagramReactionsProportional Then
                reactionL = thisSupport.FxST(indx)
            Else
                reactionL = 50 * Math.Sign(thisSupport.FxST(indx))
            End If
            ' The arrow runs from p1 a distance reactionL times scaleRatio in the rotation
            ' direction, so a negative reaction points it the opposite way; the label is placed at
            ' the tip, raised by 0.3 text heights.
            Dim l As New slineType(p1, p1.themA_deg(rotation, reactionL * scaleRatio), "0", "ByLayer")
            Dim hd As sPolylineType = l.getArrowHead(prj.settings.baseTxtHt, 40, True)
            ' The label shows the magnitude of reactionL divided by the support's S with two
            ' decimals, followed by the project's force and length units, e.g. 240 with S 3 gives
            ' 80.00.
            Dim txt As String = String.Format("{0:0.00} " & parentDS.thisSection.ProjectInfo.UnitF & "/" & parentDS.thisSection.ProjectInfo.UnitL, Math.Abs(reactionL / thisSupport.S))
            Dim txtL As New sTextType(txt, l.vertex(1).x, l.vertex(1).y + prj.settings.baseTxtHt * 0.3, prj.settings.baseTxtHt, 0, "0", "ByLayer")
            txtL.alignment = txtAlignment
            blck.addEntity(l, False)
            blck.addEntity(hd, False)
            blck.addEntity(txtL, False)
        End If

        ' The end arrow reuses the start rotation but reads FxEND and tests WallIndexEnd.
        If nWalls = thisSupport.WallIndexEnd Or nWalls = 2 Then
            Dim rot As Double = rotation
            If prj.settings.settingDiagramReactionsProportional Then
                reactionR = thisSupport.FxEND(indx)
            Else
                reactionR = 50 * Math.Sign(thisSupport.FxEND(indx))
            End If
            Dim p2 As sVertexType
            ' Struts and slabs start the end arrow at the same point as the start arrow; the other
            ' types move it Lfree along the arrow direction.
            Select Case thisSupport.Type
                Case MOD_Supports.SupportType.Strut, MOD_Supports.SupportType.Slab
                    p2 = p1.clone
                Case Else
                    p2 = p1.themA_deg(rotation, thisSupport.Lfree)
            End Select
            Dim r As New slineType(p2, p2.themA_deg(rot, reactionR * scaleRatio), "0", "ByLayer")
            Dim hdR As sPolylineType = r.getArrowHead(prj.settings.baseTxtHt, 45, True)
            If thisSupport.WallIndexEnd = 1 Then
                txtAlignmentEnd = 11
            End If
            Dim txt As String = String.Format("{0:0.00} " & parentDS.thisSection.ProjectInfo.UnitF & "/" & parentDS.thisSection.ProjectInfo.UnitL, Math.Abs(reactionR / thisSupport.S))
            Dim txtR As New sTextType(txt, r.vertex(1).x, r.vertex(1).y + prj.settings.baseTxtHt * 0.3, prj.settings.baseTxtHt, 0, "0", "ByLayer")
            txtR.alignment = txtAlignmentEnd
            blck.addEntity(r, False)
            blck.addEntity(hdR, False)
            blck.addEntity(txtR, False)
        End If

        Return blck
    End Function


    ''' <summary>
    ''' Draws the support body into blck in local coordinates and returns a block reference placed
    ''' at the support's X and Z with rotation Angle + 90, so the geometry needs that transform to
    ''' land at the support. The layer follows the stage state, and the shape depends on the type:
    ''' tieback, strut, raker, slab or wale support; other types add nothing and only the reference
    ''' is returned. A positive cutOffDist shortens the member to the cut and draws a break symbol
    ''' there.
    ''' </summary>
    Friend Function render(ByRef blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, indx As Integer, renderJustActive As Boolean, cutOffDist As Double, flagBackwards As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As sBlockReference
        Dim thisBlockRef As New sBlockReference
        thisBlockRef.position.x = thisSupport.X
        thisBlockRef.position.y = thisSupport.Z
        thisBlockRef.rotation = thisSupport.Angle + 90

        'visualizzazione strutture posteriori
        If flagBackwards Then
            ' Mirrors the body by 180 degrees and shifts the insertion point by Lfree in the same
            ' way as renderSupportReactions.
            thisBlockRef.rotation += 180
            If thisSupport.WallIndex = 0 Then
                thisBlockRef.position.x = thisSupport.X + thisSupport.Lfree
            ElseIf thisSupport.WallIndex = 1 Then
                thisBlockRef.position.x = thisSupport.X - thisSupport.Lfree
            End If
        End If

        'layer
        Dim layerName As String
        ' A support active now but not at the previous stage goes on the just-active layer when
        ' renderJustActive is set; stage 0 has no previous stage, so an active support there uses
        ' the active layer.
        If thisSupport.IsActive(indx) Then
            layerName = parentDS.layerName_SupportActive
            If indx > 0 And renderJustActive Then
                If Not thisSupport.IsActive(indx - 1) Then
                    layerName = parentDS.layerName_JustActive
                End If
            End If
        Else
            layerName = parentDS.layerName_SupportInactive
        End If

        'coordinate locali
        Dim locX As Double = 0
        ' The body is drawn from the local origin along angle 0; the returned reference's position
        ' and rotation then place it in the drawing.
        Dim locZ As Double = 0
        Dim locRot As Double = 0


        Select Case thisSupport.Type
            Case MOD_Supports.SupportType.Tieback
                Dim flagCutOff As Boolean = False
                Dim flagCutFree As Boolean = False
                Dim flagCutFix As Boolean = False
                Dim dLfreeCut As Double
                Try
                    ' Dividing the horizontal cut distance by the absolute cosine of Angle gives
                    ' the length along the inclined tieback, e.g. 6 at 30 degrees becomes about
                    ' 6.93; a zero cut stays zero, which calcTiebackCutLength treats as no cut.
                    dLfreeCut = cutOffDist / Math.Abs(Math.Cos(Math.PI * thisSupport.Angle / 180)) 'in funzione qui sotto ora si annulla il cutoff se è zero
                Catch ex As Exception
                    dLfreeCut = cutOffDist
                End Try
                Dim dLfix As Double
                Dim dLfree As Double
                ' Fills the two drawn lengths and the cut flags by reference from the cut length
                ' along the axis.
                calcTiebackCutLength(dLfreeCut, dLfix, dLfree, flagCutOff, flagCutFix, flagCutFree)
                'disegna eventuale waler principale
                If thisSupport.WaleBeamIndex >= 0 Then
                    ' The wale's position is measured from the support point as a distance and an
                    ' angle, then re-expressed in the support's local frame through the difference
                    ' of the converted angles, so the wale keeps the same distance from the local
                    ' origin.
                    Dim thisWale As MOD_WaleBeams.WaleBeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndex)
                    'la rotazione va calcolata in maniera complessa:
                    Dim ver1 As New sVertexType(thisWale.x, thisWale.z, 0)
                    Dim polarWale As sPolar = thisBlockRef.position.ThemB(ver1)
                    Dim angleWale As Double = parentDS.convertAngle(thisSupport.Angle) - parentDS.convertAngle(polarWale.getAngleDeg)
                    'corregge in funzione dell'angolo della sezione da renderizzare ulteriormente la rotazione
                    Dim trgWale As sVertexType = New sVertexType(locX, locZ, 0).themA_deg(angleWale, polarWale.distance)
                    Dim xWale As Double = trgWale.x
                    Dim zWale As Double = trgWale.y

                    Dim thisWaleSection As MOD_Wales.WaleSection = parentDS.arrayRefs.rWaleSections(thisWale.Index)
                    ' The wale section is rotated by its own angle relative to the support's
                    ' angle, both passed through convertAngle.
                    Dim rotationWale As Double = parentDS.convertAngle(thisWale.Angle) - parentDS.convertAngle(thisSupport.Angle)
                    If thisWaleSection.Auto_Angle Then
                        renderWale(blck, thisWale, parentDS, zWale, xWale, rotationWale, layerName, P3.HydraulicWalers)
                    Else
                        renderWale(blck, thisWale, parentDS, zWale, xWale, rotationWale, layerName, P3.HydraulicWalers)
                    End If
                End If

                'disegna eventuale waler secondario
                If thisSupport.WaleBeamIndexEnd >= 0 Then
                    ' The wale at the far end is placed and rotated by the same steps as the
                    ' primary one.
                    Dim thisWale As MOD_WaleBeams.WaleBeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndexEnd)
                    'la rotazione va calcolata in maniera complessa:
                    Dim ver2 As New sVertexType(thisWale.x, thisWale.z, 0)
                    Dim polarWale As sPolar = thisBlockRef.position.ThemB(ver2)
                    Dim angleWale As Double = parentDS.convertAngle(thisSupport.Angle) - parentDS.convertAngle(polarWale.getAngleDeg)
                    'corregge in funzione dell'angolo della sezione da renderizzare ulteriormente la rotazione
                    Dim trgWale As sVertexType = New sVertexType(locX, locZ, 0).themA_deg(angleWale, polarWale.distance)
                    Dim xWale As Double = trgWale.x
                    Dim zWale As Double = trgWale.y

                    Dim thisWaleSection As MOD_Wales.WaleSection = parentDS.arrayRefs.rWaleSections(thisWale.Index)
                    Dim rotationWale As Double = parentDS.convertAngle(thisWale.Angle) - parentDS.convertAngle(thisSupport.Angle)
                    If thisWaleSection.Auto_Angle Then
                        renderWale(blck, thisWale, parentDS, zWale, xWale, rotationWale, layerName, P3.HydraulicWalers)
                    Else
                        renderWale(blck, thisWale, parentDS, zWale, xWale, rotationWale, layerName, P3.HydraulicWalers)
                    End If
                End If

                Dim thisTieback As MOD_Tiebacks.Tieback = parentDS.arrayRefs.rTiebacks(thisSupport.Index)
                ' dX is the fixed part's diameter in drawing units; p1up and p1down are the edges
                ' of the free part at the end of the fixed length, half a diameter each side of
                ' the axis.
                Dim dX As Double = parentDS.convDXtoBig(thisTieback.Dfix)

                Dim p0 As New sVertexType(locX, locZ, 0)
                Dim p1 As sVertexType = p0.themA_deg(locRot, dLfix)
                Dim p1up As sVertexType = p1.themA_deg(locRot + 90, dX / 2)
                Dim p1down As sVertexType = p1.themA_deg(locRot - 90, dX / 2)

                'disegna fix
                Dim w1 As Double = dX
                ' Used as the line weight of the fixed-length line.
                Dim col As Integer = 40
                ' A cut fixed part is broken at its middle: a gap of width w1 centred on dLfix/2,
                ' closed on each side by an S-shaped polyline of two arcs with bulges +0.25 and
                ' -0.25; e.g. dLfix 8 and dX 0.3 give a gap from 3.85 to 4.15.
                If flagCutFix Then
                    Dim ptF As sVertexType = p0.themA_deg(locRot, dLfix / 2 - w1 / 2)
                    Dim ptF1 As sVertexType = ptF.themA_deg(locRot + 90, w1)
                    Dim ptF2 As sVertexType = ptF.themA_deg(locRot - 90, w1)
                    Dim ptF3 As sVertexType = p0.themA_deg(locRot, dLfix / 2 + w1 / 2)
                    Dim ptF4 As sVertexType = ptF3.themA_deg(locRot + 90, w1)
                    Dim ptF5 As sVertexType = ptF3.themA_deg(locRot - 90, w1)

                    Dim pl1 As New sPolylineType(layerName, "ByLayer")
                    Dim b As Double = 0.25
                    Dim plVert1 As New sPolylineVertexType(ptF1, 0) With {.bulge = b}
                    Dim plVert2 As New sPolylineVertexType(ptF, 0) With {.bulge = -b}
                    Dim plVert3 As New sPolylineVertexType(ptF2, 0)
                    pl1.addVertex(plVert1)
                    pl1.addVertex(plVert2)
                    pl1.addVertex(plVert3)
                    blck.addPolyline(pl1)

                    Dim pl2 As New sPolylineType(layerName, "ByLayer")
                    Dim plVert1b As New sPolylineVertexType(ptF4, 0) With {.bulge = b}
                    Dim plVert2b As New sPolylineVertexType(ptF3, 0) With {.bulge = -b}
                    Dim plVert3b As New sPolylineVertexType(ptF5, 0)
                    pl2.addVertex(plVert1b)
                    pl2.addVertex(plVert2b)
                    pl2.addVertex(plVert3b)
                    blck.addPolyline(pl2)

                    Dim ln1 As New slineType(p0, ptF, layerName, "ByLayer")
                    ln1.lineWeight = col
                    Dim ln2 As New slineType(ptF3, p1, layerName, "ByLayer")
                    ln2.lineWeight = col

                    blck.addLine(ln1)
                    blck.addLine(ln2)
                Else
                    ' When the fixed part is not cut, one weighted line covers the whole length,
                    ' fixed plus free.
                    Dim lnF As New slineType(p0, p0.themA_deg(locRot, dLfix + dLfree), layerName, "ByLayer")
                    lnF.lineWeight = col
                    blck.addLine(lnF)
                End If

                'disegna free
                Dim w2 As Double = dX / 2
                ' p1upS and p1downS are the free part's far corners; w2, half the diameter, sizes
                ' the break symbol.
                Dim p1upS = p1up.themA_deg(locRot, (dLfree))
                Dim p1downS = p1down.themA_deg(locRot, (dLfree))

                ' A cut free part is drawn as two closed hatched outlines, one from the start of
                ' the free part to a zigzag at dLfix + dLfree/2 - w2/2 and one from a matching
                ' zigzag at + w2/2 to the far end, leaving a gap of w2 in the middle of the free
                ' length, with an axis line through each piece.
                If flagCutFree Then
                    Dim ptF As sVertexType = p0.themA_deg(locRot, (dLfix + dLfree / 2 - w2 / 2))
                    Dim ptF1 As sVertexType = ptF.themA_deg(locRot + 90, w2)
                    Dim ptF2 As sVertexType = ptF.themA_deg(locRot - 90, w2)
                    Dim ptF3 As sVertexType = ptF.themA_deg(locRot + 90, w2 / 2)
                    Dim ptF4 As sVertexType = ptF3.themA_deg(locRot - 30, w2 * 0.66)
                    Dim ptF5 As sVertexType = ptF.themA_deg(locRot - 90, w2 / 2)
                    Dim ptF6 As sVertexType = ptF5.themA_deg(locRot + 150, w2 * 0.66)

                    Dim pl1 As New sPolylineType(layerName, "ByLayer")
                    pl1.addVertex(p1up)
                    pl1.addVertex(ptF1)
                    pl1.addVertex(ptF3)
                    pl1.addVertex(ptF4)
                    pl1.addVertex(ptF6)
                    pl1.addVertex(ptF5)
                    pl1.addVertex(ptF2)
                    pl1.addVertex(p1down)
                    pl1.closed = True
                    blck.addPolyline(pl1)
                    Dim hatch1 As New sHatchType(pl1)
                    hatch1.drawBoundary = True
                    hatch1.fillColor = "253"
                    hatch1.closed = True
                    hatch1.textureScale = 0.5
                    ' Inactive supports switch the hatch to a different fill colour and a
                    ' non-solid pattern.
                    If Not thisSupport.IsActive(indx) Then
                        hatch1.fillColor = "1"
                        hatch1.isSolid = False
                    End If
                    blck.addHatch(hatch1)
                    Dim ln1 As New slineType(p1, ptF, layerName, "ByLayer")
                    blck.addLine(ln1)

                    Dim ptS As sVertexType = p0.themA_deg(locRot, (dLfix + dLfree / 2 + w2 / 2))
                    Dim ptS1 As sVertexType = ptS.themA_deg(locRot + 90, w2)
                    Dim ptS2 As sVertexType = ptS.themA_deg(locRot - 90, w2)
                    Dim ptS3 As sVertexType = ptS.themA_deg(locRot + 90, w2 / 2)
                    Dim ptS4 As sVertexType = ptS3.themA_deg(locRot - 30, w2 * 0.66)
                    Dim ptS5 As sVertexType = ptS.themA_deg(locRot - 90, w2 / 2)
                    Dim ptS6 As sVertexType = ptS5.themA_deg(locRot + 150, w2 * 0.66)

                    Dim pl2 As New sPolylineType(layerName, "ByLayer")
                    pl2.addVertex(p1upS)
                    pl2.addVertex(ptS1)
                    pl2.addVertex(ptS3)
                    pl2.addVertex(ptS4)
                    pl2.addVertex(ptS6)
                    pl2.addVertex(ptS5)
                    pl2.addVertex(ptS2)
                    pl2.addVertex(p1downS)
                    pl2.closed = True
                    blck.addPolyline(pl2)
                    Dim hatch2 As New sHatchType(pl2)
                    hatch2.drawBoundary = True
                    hatch2.fillColor = "253"
                    hatch2.closed = True
                    hatch2.textureScale = 0.5
                    If Not thisSupport.IsActive(indx) Then
                        hatch2.fillColor = "1"
                        hatch2.isSolid = False
                    End If
                    blck.addHatch(hatch2)
                    Dim ln2 As New slineType(ptS, p0.themA_deg(locRot, (dLfix + dLfree)), layerName, "ByLayer")
                    blck.addLine(ln2)
                Else
                    ' An uncut free part is one hatched rectangle of width dX from the end of the
                    ' fixed part to the far end, with a centre line along it.
                    Dim pl1 As New sPolylineType(layerName, "ByLayer")
                    pl1.addVertex(p1up)
                    pl1.addVertex(p1down)
                    pl1.addVertex(p1downS)
                    pl1.addVertex(p1upS)

                    pl1.closed = True
                    Dim hatch1 As New sHatchType(pl1)
                    hatch1.drawBoundary = True
                    hatch1.fillColor = "253"
                    hatch1.closed = True
                    hatch1.textureScale = 0.5
                    If Not thisSupport.IsActive(indx) Then
                        hatch1.fillColor = "1"
                        hatch1.isSolid = False
                    End If
                    blck.addHatch(hatch1)
                    blck.addPolyline(pl1)

                    Dim scnt As New slineType(p1, p0.themA_deg(locRot, (dLfix + dLfree)), layerName, "ByLayer")
                    blck.addLine(scnt)
                End If

            Case MOD_Supports.SupportType.Strut
                ' The drawn strut length starts at Lfree and is reduced by the space taken by
                ' wales at either end.
                Dim LfreeDraw As Double = thisSupport.Lfree
                Dim dTranslate As Double
                If thisSupport.WaleBeamIndex >= 0 Then
                    Dim thisWale As MOD_WaleBeams.WaleBeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndex)
                    ' With a wale at the start, the strut is shortened by twice the wale's x
                    ' offset from the support and its start moves by the same amount in local z,
                    ' with the offset's sign flipped when the wale angle is negative; e.g. an
                    ' offset of 0.4 on Lfree 10 gives a drawn length of 9.2 and locZ 0.8.
                    Dim dxWale As Double = thisWale.x - thisSupport.X
                    Dim dzWale As Double = thisWale.z - thisSupport.Z
                    LfreeDraw -= (2 * dxWale)
                    If thisWale.Angle >= 0 Then
                        locZ += (2 * dxWale)
                    Else
                        dxWale = dxWale * (-1)
                        locZ += (2 * dxWale)
                    End If
                    renderWale(blck, thisWale, parentDS, dzWale, dxWale, locRot, layerName, P3.HydraulicWalers)
                End If
                dTranslate = 0
                If thisSupport.WaleBeamIndexEnd >= 0 Then
                    Dim thisWale As MOD_WaleBeams.WaleBeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndexEnd)
                    Dim dxWale As Double = thisWale.x - thisSupport.X
                    Dim dzWale As Double = thisWale.z - thisSupport.Z
                    ' The end wale is drawn only when no positive cut distance is given.
                    If Not cutOffDist > 0 Then
                        renderWale(blck, thisWale, parentDS, dzWale, dxWale, locRot, layerName, P3.HydraulicWalers)
                    End If
                    ' The far wale shortens the strut by twice its distance from the far end, and
                    ' dTranslate is half the total reduction; continuing the example, an end wale
                    ' at offset 9.6 gives 9.2 - 0.8 = 8.4 and dTranslate 0.8, and the cut distance
                    ' passed on is reduced by dTranslate.
                    LfreeDraw -= (2 * (thisSupport.Lfree - dxWale))
                    dTranslate = (thisSupport.Lfree - LfreeDraw) / 2
                End If

                ' Section types other than steel are drawn as hydraulic struts read from
                ' rHydraulicStruts at the support's index.
                If thisSupport.StrutSectionType <> MOD_Supports.StrutSteel Then
                    Dim thisStrut As MOD_HydraulicStruts.HydraulicStrut = parentDS.arrayRefs.rHydraulicStruts(thisSupport.Index)
                    'inserisci eventuali riduzioni di sezione
                    renderHydraulics(blck, parentDS, New sVertexType(locX, locZ, 0), thisStrut, LfreeDraw, False, 0, cutOffDist - dTranslate, layerName)
                Else
                    ' Steel struts are drawn as one beam with 90 degree end cuts, stopped at the
                    ' shifted cut distance.
                    Dim beamDS As New encapSteelBeam(parentDS.arrayRefs.rStruts(thisSupport.Index).BM)
                    beamDS.renderWithCuts(blck, parentDS, locX, locZ, locRot, LfreeDraw, cutOffDist - dTranslate, layerName, 90, 90)
                End If


            Case MOD_Supports.Raker
                Dim cutOffLfree As Double
                Try
                    ' Same conversion from horizontal cut to length along the inclined member as
                    ' for tiebacks.
                    cutOffLfree = cutOffDist / Math.Abs(Math.Cos(Math.PI * thisSupport.Angle / 180)) 'in funzione qui sotto ora si annulla il cutoff se è zero
                Catch ex As Exception
                    cutOffLfree = cutOffDist
                End Try
                Dim LfreeDraw As Double = thisSupport.Lfree
                Dim pt As New sVertexType(0, 0, 0)
                ' A raker's wale support is read from the global WaleSupports list by the wale's
                ' Index; pt moves the strut start by the wale section depth in the direction 90
                ' minus the converted Angle, and the wale is drawn at half that offset, so its
                ' centre sits halfway between the origin and the strut start.
                If thisSupport.WaleBeamIndex >= 0 Then
                    Dim thisWale As MOD_WaleBeams.WaleBeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndex)
                    Dim thisWaleSupport As MOD_WaleBeams.WaleSupport = MOD_WaleBeams.WaleSupports(thisWale.Index)
                    Dim thisWaleSec As MOD_Wales.WaleSection = MOD_3D_Project.Project3D.WaleSections(thisWaleSupport.SectionIndex)
                    Dim hWaleSec As Double = parentDS.convDXtoBig(thisWaleSec.BM.D)
                    pt = New sVertexType(0, 0, 0).themA_deg(90 - parentDS.convertAngle(thisSupport.Angle), hWaleSec)
                    'rendi il waler come entità
                    renderWale(blck, thisWale, parentDS, pt.x / 2, pt.y / 2, (90 - parentDS.convertAngle(thisSupport.Angle)), layerName, P3.HydraulicWalers)
                End If

                ' Rakers show the connectors in normal view and pass Angle - 90 so the connector
                ' blocks turn with the inclined member; cutOffLfree is the cut measured along the
                ' raker.
                If thisSupport.StrutSectionType <> MOD_Supports.StrutSteel Then
                    Dim thisStrut As MOD_HydraulicStruts.HydraulicStrut = parentDS.arrayRefs.rHydraulicStruts(thisSupport.Index)
                    'inserisci eventuali riduzioni di sezione
                    renderHydraulics(blck, parentDS, pt, thisStrut, LfreeDraw, True, (thisSupport.Angle - 90), cutOffLfree, layerName)
                Else
                    Dim beamDS As New encapSteelBeam(parentDS.arrayRefs.rStruts(thisSupport.Index).BM)
                    ' renderWithCuts takes the horizontal cut-off and divides it by the sine of the start cut angle itself.
                    beamDS.renderWithCuts(blck, parentDS, pt.x, pt.y, locRot, LfreeDraw, cutOffDist, layerName, (thisSupport.Angle - 90), (thisSupport.Angle - 90))
                End If


            Case MOD_Supports.SupportType.Slab
                ' Slabs are drawn as a hatched band of thickness H centred on the local axis; when
                ' cut, the band ends in a zigzag whose step dw is a third of the thickness, e.g.
                ' 0.1 for a 0.3 slab.
                Dim ptP0 As New sVertexType(locX, locZ, 0)
                Dim thisSlab As MOD_ConcreteSections.ConcreteSection = parentDS.arrayRefs.rSlabs(thisSupport.Index)
                Dim hplate As Double = parentDS.convDXtoBig(thisSlab.H)
                Dim ptPup As sVertexType = ptP0.themA_deg(locRot + 90, hplate / 2)
                Dim ptPdwn As sVertexType = ptP0.themA_deg(locRot - 90, hplate / 2)
                Dim plGeneric As New sPolylineType(layerName, "ByLayer")
                plGeneric.addVertex(ptPup)
                Dim ptPup1 As sVertexType
                Dim ptPdwn1 As sVertexType
                Dim flagCutStrut As Boolean
                Dim LfreeDraw As Double
                ' Only a cut strictly between 0 and Lfree shortens the slab; zero, negative or
                ' longer values draw the full Lfree.
                If cutOffDist > 0 And cutOffDist < thisSupport.Lfree Then
                    flagCutStrut = True
                    LfreeDraw = cutOffDist
                Else
                    flagCutStrut = False
                    LfreeDraw = thisSupport.Lfree
                End If
                ptPup1 = ptPup.themA_deg(locRot, LfreeDraw)
                ptPdwn1 = ptPdwn.themA_deg(locRot, LfreeDraw)
                If flagCutStrut Then
                    Dim dw As Double = hplate / 3
                    Dim ptPup2 As sVertexType = ptPup1.themA_deg(locRot - 90, dw)
                    Dim ptPup2b As sVertexType = ptPup2.themA_deg(locRot - 30, dw * 0.66)

                    Dim ptPdwn2 As sVertexType = ptPdwn1.themA_deg(locRot + 90, dw)
                    Dim ptPdwn2b As sVertexType = ptPdwn2.themA_deg(locRot + 150, dw * 0.66)

                    ' Outline order: along the top edge to the cut, in by dw, a diagonal jag,
                    ' across to the matching lower jag, out to the bottom edge, then back along
                    ' the bottom to close.
                    plGeneric.addVertex(ptPup1)
                    plGeneric.addVertex(ptPup2)
                    plGeneric.addVertex(ptPup2b)
                    plGeneric.addVertex(ptPdwn2b)
                    plGeneric.addVertex(ptPdwn2)
                    plGeneric.addVertex(ptPdwn1)

                Else
                    plGeneric.addVertex(ptPup1)
                    plGeneric.addVertex(ptPdwn1)

                End If

                plGeneric.addVertex(ptPdwn)
                plGeneric.closed = True

                blck.addPolyline(plGeneric)
                Dim hatch1 As New sHatchType(plGeneric)
                hatch1.drawBoundary = True
                hatch1.fillColor = "253"
                hatch1.closed = True
                blck.addHatch(hatch1)
                If Not thisSupport.IsActive(indx) Then
                    hatch1.fillColor = "1"
                End If
            Case MOD_Supports.WaleSupport
                ' Wale supports read their record from the global WaleSupports list by Index and
                ' draw nothing when that entry is Nothing.
                Dim thisWaleSupport As MOD_WaleBeams.WaleSupport = MOD_WaleBeams.WaleSupports(thisSupport.Index)
                If thisWaleSupport IsNot Nothing Then
                    renderWaleSupport(blck, thisWaleSupport, parentDS, locX, locZ, locRot, layerName, P3.HydraulicWalers)
                End If

            ' Any other type, for example fixed or spring, adds no geometry.
            Case Else
        End Select

        Return thisBlockRef
    End Function


    ''' <summary>
    ''' Splits a cut length along the tieback between the fixed and free parts and returns the total
    ''' drawn length. With 0 &lt; cut &lt; Lfix + Lfree: if Lfix is under 85% of the cut, the fixed
    ''' part stays whole and only the free part shrinks, e.g. Lfix 8, Lfree 6 and cut 12 give 8 and
    ''' 4; otherwise both are scaled by cut / total, e.g. cut 9 gives about 5.14 and 3.86 and sets
    ''' both flags. A zero, negative or too long cut leaves both lengths whole.
    ''' </summary>
    Friend Function calcTiebackCutLength(ByVal cutOffDist As Double, ByRef Lfree As Double, ByRef Lfixed As Double, ByRef flagCutOff As Boolean, ByRef flagCutFree As Boolean, ByRef flagCutFix As Boolean) As Double
        'calcola il cutoff Lfree e Lfix
        flagCutFree = False
        flagCutFix = False
        Dim Ltot As Double = thisSupport.Lfix + thisSupport.Lfree
        If cutOffDist > 0 And cutOffDist < Ltot Then
            'check se posso tagliare solo la parte free
            If thisSupport.Lfix < cutOffDist * 0.85 Then
                Lfixed = thisSupport.Lfix
                Lfree = cutOffDist - thisSupport.Lfix
                flagCutFree = True
            Else
                'taglia su entrambi
                Dim ratio As Double = cutOffDist / Ltot
                Lfixed = thisSupport.Lfix * ratio
                Lfree = thisSupport.Lfree * ratio
                flagCutFree = True
                flagCutFix = True
            End If
            flagCutOff = True
        Else
            Lfree = thisSupport.Lfree
            Lfixed = thisSupport.Lfix
            flagCutOff = False
        End If
        ' When cut, the sum equals the cut distance in both branches; otherwise it is Lfix +
        ' Lfree.
        Return Lfree + Lfixed
    End Function


    ''' <summary>
    ''' Draws a hydraulic strut into blck along the local y axis from insPt: a start connector, the
    ''' hydraulic unit as two overlapping tubes, the left transitions, the main strut between its
    ''' end plates, the right transitions and, when uncut, an end connector. netlength is the length
    ''' left after wales; a cut drops the end connector and end plate and cuts the main strut and
    ''' any right transitions that reach past the cut line.
    ''' </summary>
    Friend Sub renderHydraulics(ByRef blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByRef insPt As sVertexType, ByRef hydraulic As MOD_HydraulicStruts.HydraulicStrut, netlength As Double, showConnectorNormal As Boolean, angle As Double, cutOffLength As Double, layername As String)
        'calcola eventuale taglio
        Dim Lstrut As Double = netlength
        Dim thisLFree As Double = thisSupport.Lfree
        Dim flagCutStrut As Boolean
        Dim LfreeDraw As Double
        Dim rotation As Double = thisSupport.Angle
        ' A cut strictly between 0 and Lfree marks the strut as cut and draws it to the cut
        ' length; otherwise netlength is drawn.
        If cutOffLength > 0 And cutOffLength < thisSupport.Lfree Then
            flagCutStrut = True
            LfreeDraw = cutOffLength
        Else
            flagCutStrut = False
            LfreeDraw = netlength
        End If
        ' delta is half the length removed by wales, e.g. Lfree 10 and netlength 9.2 give 0.4, and
        ' p0 lies LfreeDraw - delta from insPt at angle 0, 8.8 when uncut; the end connector is
        ' placed there.
        Dim delta As Double = (thisSupport.Lfree - netlength) / 2
        Dim p0 As sVertexType = insPt.themA_deg(0, LfreeDraw - delta)
        Dim ptCutFree As sVertexType
        Dim D_this As Double = parentDS.convDXtoBig(hydraulic.Dhydraulic)
        Dim D_inner As Double = parentDS.convDXtoBig(hydraulic.DhydInner)
        Dim L_this As Double = hydraulic.LHydraulicUnit
        Dim Lconnect As Double = hydraulic.Lconnect
        Dim y As Double = insPt.y
        ' y1 is where the hydraulic unit starts, half a connector past the insertion point, and y2
        ' where it ends; the left transitions stack from y2 toward +y.
        Dim y1 As Double = y + Lconnect / 2
        Dim y2 As Double = y1 + L_this
        Dim sLevel As Double = y2
        Dim ptScale As Double = 0.7

        Dim dw As Double = D_this / 2 / 5
        Dim init As Double = insPt.x
        Dim initY As Double = y

        'connettore iniziale
        Dim cnLeft As sSimpleBlock = renderConnectorBlock(insPt, parentDS, hydraulic.StartConnector, hydraulic.StartPlate, Lconnect, showConnectorNormal, False, layername)

        ' In normal view a second copy drawn inside out gets a small circle and is shifted one
        ' connector length, while the main connector is turned by angle - 90 for positive angles
        ' and angle + 90 otherwise: a raker at Angle 60 passes -30 and turns 60, one at Angle 120
        ' passes 30 and turns -60.
        If showConnectorNormal Then
            Dim b_cn As sSimpleBlock = renderConnectorBlock(insPt, parentDS, hydraulic.StartConnector, hydraulic.StartPlate, Lconnect, showConnectorNormal, True, layername)
            b_cn.addEntity(New sCircleType(New sVertexType(0, -Lconnect / 2, 0), Lconnect / 10), False).layer = layername
            b_cn.moveAll(0, Lconnect, 0)

            blck.addSimpleBlock(b_cn)
            If angle > 0 Then
                cnLeft.rotateAll(angle - 90)
            Else
                cnLeft.rotateAll(angle + 90)
            End If
        End If

        blck.addSimpleBlock(cnLeft)

        'connettore finale
        If Not flagCutStrut Then
            ' The end connector is built at the origin and rotated there before moveAll carries it
            ' to p0, so it turns about its own base rather than about a point far from it.
            Dim cnRight As sSimpleBlock = renderConnectorBlock(New sVertexType(0, 0, 0), parentDS, hydraulic.EndConnector, hydraulic.EndPlate, Lconnect, showConnectorNormal, True, layername)
            If showConnectorNormal Then
                Dim b_cn As sSimpleBlock = renderConnectorBlock(p0, parentDS, hydraulic.EndConnector, hydraulic.EndPlate, Lconnect, showConnectorNormal, False, layername)
                b_cn.addEntity(New sCircleType(New sVertexType(0, p0.y + Lconnect / 2, 0), Lconnect / 10), False).layer = layername
                b_cn.moveAll(0, -Lconnect, 0)

                blck.addSimpleBlock(b_cn)
                If angle > 0 Then
                    cnRight.rotateAll(angle - 90)
                Else
                    cnRight.rotateAll(angle + 90)
                End If
            End If
            cnRight.moveAll(p0.x, p0.y, p0.z)
            blck.addSimpleBlock(cnRight)
        End If

        'render principale
        Dim b0 As New sSimpleBlock(layername, "ByLayer")
        ' Two rectangles of 0.8 times L form the unit: the inner tube from y1 and the outer tube
        ' from y1 + 0.2 L, so with L 1.0 they overlap between 0.2 and 0.8.
        b0.addRectangle(init - D_inner / 2, y1, D_inner, L_this * 0.8, layername)
        b0.addRectangle(init - D_this / 2, y1 + L_this * 0.2, D_this, L_this * 0.8, layername)

        Dim y_startUp As Double = sLevel
        Dim x_startUp As Double = 0
        ' Left transitions are drawn in list order, each starting where the previous one ended;
        ' x_startUp ends up as their total length.
        For Each tr As MOD_HydraulicStruts.StrutTransition In hydraulic.LeftTransitions
            renderTransition(b0, parentDS, New sVertexType(init, y_startUp, 0), tr, False, layername)
            y_startUp += tr.L
            x_startUp += tr.L
        Next

        ' y_startDw, the end of the left transitions, is where the main strut begins.
        Dim y_startDw As Double = y2 + x_startUp
        Dim x_startDw As Double = 0
        For Each tr As MOD_HydraulicStruts.StrutTransition In hydraulic.RightTransitions
            x_startDw += tr.L
        Next
        ' The cursor for the right transitions starts at initY + netlength minus their total
        ' length and 1.5 connector lengths and steps forward through the list in reverse, so the
        ' last item sits nearest the main strut; with a cut, a transition is drawn only if it ends
        ' before the cut line y + cutOffLength, and the cursor moves only for drawn ones.
        Dim y_cursorDwn As Double = initY + netlength - x_startDw - Lconnect * 1.5
        For i As Integer = hydraulic.RightTransitions.Count - 1 To 0 Step -1
            Dim tr As MOD_HydraulicStruts.StrutTransition = hydraulic.RightTransitions(i)
            If Not flagCutStrut Or y + cutOffLength - y_cursorDwn - tr.L > 0 Then
                renderTransition(b0, parentDS, New sVertexType(init, y_cursorDwn, 0), tr, True, layername)
                y_cursorDwn += tr.L
            End If
        Next


        ' Length left for the main strut, e.g. netlength 9.2, unit 1, connectors 0.5 each and
        ' transitions of 0.6 on each side give 9.2 - 1 - 1 - 0.6 - 0.6 = 6.0.
        Dim LstrutPros As Double = netlength - L_this - 2 * Lconnect - x_startUp - x_startDw

        Dim mainAss As New encapSteelBeam(hydraulic.MainStrutSection.BM)
        Dim tbL As MOD_HydraulicStruts.StrutPlateStiffenerConnection = hydraulic.StartStrutPlate
        Dim tbR As MOD_HydraulicStruts.StrutPlateStiffenerConnection = hydraulic.EndStrutPlate
        Dim dMain As Double = parentDS.convDXtoBig(mainAss.thisBeam.D)
        Dim LsTopL As Double = parentDS.convDXtoBig(tbL.LstTop)
        Dim LsBotL As Double = parentDS.convDXtoBig(tbL.LstBot)
        Dim DplTbL As Double = parentDS.convDXtoBig(tbL.Dpl)
        Dim Dstiff1L As Double = parentDS.convDXtoBig(tbL.Dstiff1)
        Dim tplTbL As Double = parentDS.convDXtoBig(tbL.Tplate)
        Dim LsTopR As Double = parentDS.convDXtoBig(tbR.LstTop)
        Dim LsBotR As Double = parentDS.convDXtoBig(tbR.LstBot)
        Dim DplTbR As Double = parentDS.convDXtoBig(tbR.Dpl)
        Dim Dstiff1R As Double = parentDS.convDXtoBig(tbR.Dstiff1)
        Dim tplTbR As Double = parentDS.convDXtoBig(tbR.Tplate)
        ' -1 marks an uncut main strut; with a cut, LcuttedStrut is the distance from the main
        ' strut's start to the cut line, raised to 0.5 if the cut falls before it and reset to -1
        ' below when it lies past the strut's end.
        Dim LcuttedStrut As Double = -1
        If cutOffLength > 0 Then
            LcuttedStrut = (y + cutOffLength) - y_startDw
            If LcuttedStrut < 0 Then
                LcuttedStrut = 0.5
            End If
        End If

        If LcuttedStrut > LstrutPros Then LcuttedStrut = -1

        Dim ysbigL As Double = 0
        Dim ysbigR As Double = 0
        ' A start plate moves the beam start past its thickness through ysbigL, while ysbigR
        ' collects the thickness of both plates to shorten the beam; the stiffeners get the main
        ' depth for both diameters, so their outline has no taper.
        If tbL.UsePlate Then
            b0.addRectangle(init - DplTbL / 2, y_startDw, DplTbL, tplTbL, layername)
            If tbL.HasStiffeners Then
                renderStiffeners(b0, parentDS, New sVertexType(init, y_startDw + tplTbL, 0), LsTopL, LsBotL, Dstiff1L, tplTbL, LstrutPros, dMain, dMain, layername)
            End If
            ysbigL = tplTbL
            ysbigR += tplTbL
        End If

        ' The end plate and its stiffeners are drawn only for an uncut strut; negative lengths
        ' make the stiffeners point back toward the start.
        If tbR.UsePlate And LcuttedStrut < 0 Then
            b0.addRectangle(init - DplTbR / 2, y_startDw + LstrutPros - tplTbR, DplTbR, tplTbR, layername)
            If tbR.HasStiffeners Then
                renderStiffeners(b0, parentDS, New sVertexType(init, y_startDw + LstrutPros - tplTbR, 0), -LsTopR, -LsBotR, Dstiff1R, tplTbR, -LstrutPros, dMain, dMain, layername)
            End If
            ysbigR += tplTbR
        End If

        Dim ystart As Double = 0
        ' A cut main strut gets its cut end at Angle - 90, while an uncut one keeps 90 degree
        ' ends.
        If LcuttedStrut > 0 Then
            mainAss.renderWithCutsSimple(b0, parentDS, init, y_startDw + ysbigL, ystart, LstrutPros - ysbigR, LcuttedStrut, layername, 90, (thisSupport.Angle - 90))
        Else
            mainAss.renderWithCutsSimple(b0, parentDS, init, y_startDw + ysbigL, ystart, LstrutPros - ysbigR, LcuttedStrut, layername, 90, 90)
        End If


        b0.moveAll(0, Lconnect / 2, 0)
        blck.addSimpleBlock(b0)
    End Sub


    ''' <summary>
    ''' Draws one tapered transition piece of length L from insPt toward +y: flanges at both ends,
    ''' the conical shell between them, dashed inner lines at the wall thickness, optional ribs for
    ''' ShapeType 1 and optional stiffeners at either end. reverse swaps the start and end diameters
    ''' and flanges, so right-side pieces taper the other way.
    ''' </summary>
    Friend Sub renderTransition(ByRef blck As sSimpleBlock, ByRef parentDS As encapDesignSection, ByRef insPt As sVertexType, ByRef tr As MOD_HydraulicStruts.StrutTransition, reverse As Boolean, layername As String)
        Dim x As Double = insPt.x
        Dim y As Double = insPt.y
        Dim D_start As Double
        Dim D_end As Double
        Dim Vstart As Double
        Dim Vend As Double
        If reverse Then
            D_start = parentDS.convDXtoBig(tr.Dend)
            D_end = parentDS.convDXtoBig(tr.Dstart)
            Vstart = parentDS.convDXtoBig(tr.ConnectionFlangeEnd)
            Vend = parentDS.convDXtoBig(tr.ConnectionFlangeStart)
        Else
            D_start = parentDS.convDXtoBig(tr.Dstart)
            D_end = parentDS.convDXtoBig(tr.Dend)
            Vstart = parentDS.convDXtoBig(tr.ConnectionFlangeStart)
            Vend = parentDS.convDXtoBig(tr.ConnectionFlangeEnd)
        End If

        Dim L As Double = tr.L

        Dim th As Double = parentDS.convDXtoBig(tr.t)
        Dim tf As Double = parentDS.convDXtoBig(tr.tFlanges)
        'render flange
        blck.addRectangle(x - Vend / 2, y + L, Vend, -tf, layername)
        blck.addRectangle(x - Vstart / 2, y, Vstart, +tf, layername)

        Dim p1up As New sVertexType(x - D_start / 2, y + tf, 0)
        Dim p2up As New sVertexType(x + D_start / 2, y + tf, 0)
        Dim p1down As New sVertexType(x - D_end / 2, y + L - tf, 0)
        Dim p2down As New sVertexType(x + D_end / 2, y + L - tf, 0)

        Dim pl2 As New sPolylineType(layername, "ByLayer")
        pl2.addVertex(p1up)
        pl2.addVertex(p1down)
        pl2.addVertex(p2down)
        pl2.addVertex(p2up)
        pl2.closed = True

        ' The dashed lines are the shell's sides moved inward by the wall thickness th.
        Dim p1up_b As New sVertexType(p1up.x + th, p1up.y, 0)
        Dim p2up_b As New sVertexType(p2up.x - th, p2up.y, 0)
        Dim p1down_b As New sVertexType(p1down.x + th, p1down.y, 0)
        Dim p2down_b As New sVertexType(p2down.x - th, p2down.y, 0)
        Dim ln1 As New slineType(p1up_b, p1down_b, layername, "ByLayer")
        ln1.lineType = "Dash"
        Dim ln2 As New slineType(p2up_b, p2down_b, layername, "ByLayer")
        ln2.lineType = "Dash"
        blck.addEntity(ln1, False)
        blck.addEntity(ln2, False)

        ' Ribs are placed at cos(pi times a / 200) of each radius for a in 15, 20, 35, 50 and 75,
        ' about 0.97, 0.95, 0.85, 0.71 and 0.38, on both sides of the axis and following the
        ' taper; they are created on layer "0" and moved to layername.
        If tr.ShapeType = 1 Then
            'renderizza le linguette triangolari
            Dim angleBA As Integer() = {15, 20, 35, 50, 75}
            For Each anL As Integer In angleBA
                Dim oppositeL As Double = Math.Cos(Math.PI * anL / 200)
                Dim ptup_cnL As New sVertexType(x - oppositeL * D_start / 2, y + tf, 0)
                Dim ptdown_cnL As New sVertexType(x - oppositeL * D_end / 2, y + L - tf, 0)
                Dim ptup_cnR As New sVertexType(x + oppositeL * D_start / 2, y + tf, 0)
                Dim ptdown_cnR As New sVertexType(x + oppositeL * D_end / 2, y + L - tf, 0)

                blck.addEntity(New slineType(ptup_cnL, ptdown_cnL, "0", "ByLayer"), False).layer = layername
                blck.addEntity(New slineType(ptup_cnR, ptdown_cnR, "0", "ByLayer"), False).layer = layername
            Next
        End If


        'render eventuali plate stiffeners
        Dim Lstiff1 As Double = parentDS.convDXtoBig(tr.Lstiff1)
        Dim Lstiff2 As Double = parentDS.convDXtoBig(tr.Lstiff2)
        Dim Dstiff1 As Double = parentDS.convDXtoBig(tr.Dstiff1)
        Dim Dstiff2 As Double = parentDS.convDXtoBig(tr.Dstiff2)
        Dim TstiffL As Double = parentDS.convDXtoBig(tr.Tstiff)
        ' Lbetween is the shell length between the flanges that carry stiffeners, e.g. L 1.2 with
        ' tf 0.05 at both ends gives 1.1; renderStiffeners uses it for the taper rate.
        Dim Lbetween As Double = L
        If tr.HasStiffenersStart Then
            Lbetween -= tf
        End If
        If tr.HasStiffenersEnd Then
            Lbetween -= tf
        End If

        ' Start stiffeners rise from the inner face of the start flange, each of their two parts
        ' half of Lstiff1 long.
        If tr.HasStiffenersStart Then
            Dim ysbig As Double = y + tf
            renderStiffeners(blck, parentDS, New sVertexType(x, ysbig, 0), Lstiff1 / 2, Lstiff1 / 2, Dstiff1, TstiffL, Lbetween, D_start, D_end, layername)
        End If
        ' End stiffeners hang from the inner face of the end flange: negative lengths, a negative
        ' Lbetween and swapped diameters mirror the start case.
        If tr.HasStiffenersEnd Then
            'calcola lo Z iniziale
            Dim ysbig As Double = y + L - tf
            renderStiffeners(blck, parentDS, New sVertexType(x, ysbig, 0), -Lstiff2 / 2, -Lstiff2 / 2, Dstiff2, TstiffL, -Lbetween, D_end, D_start, layername)
        End If

        blck.addEntity(pl2, False)
    End Sub


    ''' <summary>
    ''' Draws stiffeners on a shell that has diameter d1 at insPt and reaches d2 after Lbetween: two
    ''' thin plates of width Tstiff, each Lstiff1 + Lstiff2 long with a mark at Lstiff1, and a
    ''' closed gusset on each side that sticks out Dstiff for Lstiff1 and then slopes back to the
    ''' shell. Negative lengths draw the same shapes toward -y.
    ''' </summary>
    Friend Sub renderStiffeners(ByRef blck As sSimpleBlock, ByRef parentDS As encapDesignSection, ByRef insPt As sVertexType, ByVal Lstiff1 As Double, ByVal Lstiff2 As Double, ByVal Dstiff As Double, ByVal Tstiff As Double, ByVal Lbetween As Double, ByVal d1 As Double, ByVal d2 As Double, layerName As String)
        Dim y As Double = insPt.y
        Dim x As Double = insPt.x
        Dim LsTot As Double = Lstiff1 + Lstiff2
        Dim dDelta As Double

        'aggiungi le due piastrine
        For i As Integer = 0 To 1
            ' The plates sit at x - d1/8 and x + d1/8, a quarter diameter apart.
            Dim plateX As Double = x + (-d1 / 8 + i * d1 / 4)
            blck.addRectangle(plateX - Tstiff / 2, y, Tstiff, LsTot, layerName)
            blck.addEntity(New slineType(plateX - Tstiff / 2, y + Lstiff1, plateX + Tstiff / 2, y + Lstiff1, "0", "ByLayer"), False).layer = layerName
        Next

        ' dDelta is the change of diameter over the stiffener length, e.g. d1 0.6, d2 0.9,
        ' Lbetween 1.2 and a total length of 0.3 give 0.075, so each gusset ends 0.0375 further
        ' out; negating both lengths together keeps the sign of dDelta.
        dDelta = LsTot * (d2 - d1) / Lbetween

        'renderizzazione conicità flangia + stiffeners
        Dim p1 As New sVertexType(x - d1 / 2, y, 0)
        ' Left gusset: from the shell edge out by Dstiff, up Lstiff1, then diagonally to the
        ' tapered shell line at the top; the right one mirrors it.
        Dim p1S As New sVertexType(x - d1 / 2 - Dstiff, y, 0) 'stiff sotto
        Dim p1S2 As New sVertexType(x - d1 / 2 - Dstiff, y + Lstiff1, 0) 'stiff sotto risalita
        Dim p1Stop As New sVertexType(x - d1 / 2 - dDelta / 2, y + LsTot, 0)
        Dim pl1 As New sPolylineType(layerName, "ByLayer")
        pl1.addVertex(p1)
        pl1.addVertex(p1S)
        pl1.addVertex(p1S2)
        pl1.addVertex(p1Stop)
        pl1.closed = True
        blck.addEntity(pl1, False)

        Dim p2 As New sVertexType(x + d1 / 2, y, 0)
        Dim p2S As New sVertexType(x + d1 / 2 + Dstiff, y, 0) 'stiff sotto
        Dim p2S2 As New sVertexType(x + d1 / 2 + Dstiff, y + Lstiff1, 0) 'stiff sotto risalita
        Dim p2Stop As New sVertexType(x + d1 / 2 + dDelta / 2, y + LsTot, 0)
        Dim pl2 As New sPolylineType(layerName, "ByLayer")
        pl2.addVertex(p2)
        pl2.addVertex(p2S)
        pl2.addVertex(p2S2)
        pl2.addVertex(p2Stop)
        pl2.closed = True
        blck.addEntity(pl2, False)

    End Sub


    ''' <summary>
    ''' Builds a connector block at the origin, turns it by 180 when renderInside and then moves it
    ''' to insPt, so the turn happens about the connector's base. Normal view draws the plate as a
    ''' line of length Dpl extruded by the plate thickness and an outline of width D that narrows to
    ''' D/2 over the last 30% of the insert length (0.7 Lconnect); side view draws the plate and two
    ''' interleaved sets of fingers of width 0.1 Lconnect.
    ''' </summary>
    Friend Function renderConnectorBlock(ByRef insPt As sVertexType, ByRef parentDS As encapDesignSection, ByRef connector As MOD_HydraulicStruts.StrutConnection, ByRef plate As MOD_HydraulicStruts.StrutPlateStiffenerConnection, Lconnect As Double, renderNormal As Boolean, renderInside As Boolean, layername As String) As sSimpleBlock
        Dim x As Double = 0
        Dim y As Double = 0
        Dim pt As New sVertexType(0, 0, 0)
        Dim d As Double
        Dim tplate As Double
        Dim ptScale As Double = 0.7
        Dim D_connect As Double = parentDS.convDXtoBig(connector.D)
        Dim B_connect As Double = parentDS.convDXtoBig(connector.B)
        d = parentDS.convDXtoBig(plate.Dpl)
        tplate = parentDS.convDXtoBig(plate.Tplate)
        Dim delta As Double = Lconnect * 0.1
        Dim Linsert As Double = Lconnect * ptScale

        Dim blck As New sSimpleBlock(layername, "ByLayer")

        If renderNormal Then
            Dim p1 As sVertexType = pt.themA_deg(90, d / 2)
            Dim p2 As sVertexType = pt.themA_deg(-90, d / 2)
            Dim ln1 As New slineType(p1, p2, layername, "ByLayer")
            Dim pl1 As sPolylineType = ln1.extrude(tplate, False, False)
            blck.addEntity(pl1, False)

            Dim pl0 As New sPolylineType(layername, "ByLayer")
            pl0.addVertex(New sVertexType(D_connect / 2, tplate, 0))
            pl0.addVertex(New sVertexType(D_connect / 2, Linsert * 0.7, 0))
            pl0.addVertex(New sVertexType(D_connect / 4, Linsert, 0))
            pl0.addVertex(New sVertexType(-D_connect / 4, Linsert, 0))
            pl0.addVertex(New sVertexType(-D_connect / 2, Linsert * 0.7, 0))
            pl0.addVertex(New sVertexType(-D_connect / 2, tplate, 0))
            pl0.closed = True
            blck.addEntity(pl0, False)
        Else

            Dim NplStart As Integer = connector.Npl_Start
            Dim Nstrut As Integer = connector.Npl_Strut

            ' dStart centres the start fingers on the axis: with three fingers and delta 0.05 it
            ' is -0.1, giving fingers over -0.125 to -0.075, -0.025 to 0.025 and 0.075 to 0.125,
            ' spaced two deltas apart.
            Dim dStart As Double = (-(2 * NplStart - 1) / 2 * delta) + delta / 2
            blck.addRectangle(x - d / 2, y, d, tplate, layername)
            For j As Integer = 0 To (NplStart - 1)
                blck.addRectangle(dStart - delta / 2 + j * 2 * delta, y + tplate, delta, Linsert - tplate, layername)
            Next

            ' Strut-side fingers hang from y + Lconnect down Linsert and are shifted by one delta,
            ' so they fall in the gaps between the start fingers; since each set reaches 0.7
            ' Lconnect, the two overlap over the middle 0.4 Lconnect.
            For j As Integer = 0 To (Nstrut - 1)
                blck.addRectangle(dStart + delta / 2 + j * 2 * delta, y + Lconnect - Linsert, delta, Linsert, layername)
            Next
        End If
        If renderInside Then
            blck.rotateAll(180)
        End If
        blck.moveAll(insPt.x, insPt.y, insPt.z)
        'ritorna
        Return blck
    End Function


    ''' <summary>
    ''' Draws a waler's cross section at (startX, startZ) with the given rotation. WalerSectionType
    ''' 0 reads the steel wale section from rWaleSections; type 1 takes the beam count, channel flag
    ''' and clear gap from HydraulicWalers at the wale's Index, with the beam itself read from
    ''' rWaleSections when the support is a wale support. Steel beams are then laid out about the
    ''' point; advanced slabs are drawn as a concrete-hatched rectangle.
    ''' </summary>
    Friend Sub renderWale(ByRef blck As classEntitiesCollection, ByRef thisWale As MOD_WaleBeams.WaleBeam, ByRef parentDS As encapDesignSection, startX As Double, startZ As Double, rotation As Double, layerName As String, ByRef HydraulicWalers As List(Of MOD_HydraulicWales.HydraulicWale))
        Dim thisWaleSection As MOD_Wales.WaleSection
        Dim thisBeam As encapSteelBeam
        Dim nWaleBeams As Integer
        Dim flagChannel As Boolean
        Dim thisSlab As MOD_ConcreteSections.ConcreteSection
        Dim WalerType As Integer
        Dim Cclear As Double

        Select Case thisWale.WalerSectionType
            Case 1 'non è steel (non ha index nel DS)

                If thisSupport.Type = MOD_Supports.WaleSupport Then
                    thisWaleSection = parentDS.arrayRefs.rWaleSections(thisWale.Index)
                    thisBeam = New encapSteelBeam(thisWaleSection.BM)
                Else
                    thisBeam = New encapSteelBeam(HydraulicWalers(thisWale.Index).MainSection)
                End If


                ' A simple rectangular main section sets the channel flag, which turns one beam of
                ' each pair.
                If HydraulicWalers(thisWale.Index).MainSection.Type = MOD_StructuralSections.sectionType.simpleRectangular Then
                    flagChannel = True
                End If

                nWaleBeams = 1
                If HydraulicWalers(thisWale.Index).UseMultipleBeams Then
                    nWaleBeams = HydraulicWalers(thisWale.Index).nBeams
                End If
                WalerType = MOD_Wales.SteelBeams
                Cclear = HydraulicWalers(thisWale.Index).Cclear
            Case 0 'steel
                thisWaleSection = parentDS.arrayRefs.rWaleSections(thisWale.Index)
                thisBeam = New encapSteelBeam(thisWaleSection.BM)
                nWaleBeams = thisWaleSection.nBeams
                flagChannel = thisWaleSection.IsChannel
                thisSlab = thisWaleSection.SL
                WalerType = thisWaleSection.Type
                Cclear = parentDS.convDXtoBig(thisWaleSection.Cclear)

            Case 2 'timber
        End Select

        Select Case WalerType
            Case MOD_Wales.SteelBeams
                ' Dclear is the centre spacing between neighbouring beams, flange width plus clear
                ' gap, e.g. bf 0.3 and gap 0.1 give 0.4.
                Dim Dclear As Double = parentDS.convDXtoBig(thisBeam.thisBeam.bf) + Cclear
                Dim invertedBeamRotation As Double = rotation
                Dim dChannel As Integer = 0
                ' For channels one beam of each pair is turned 180 degrees, and dChannel, half the
                ' flange width converted to an Integer by CInt, pulls the outer pairs inward by
                ' dChannel times i/2.
                If flagChannel Then
                    dChannel = CInt(parentDS.convDXtoBig(thisBeam.thisBeam.bf / 2))
                    invertedBeamRotation = rotation + 180
                End If

                ' Even counts go in pairs at plus and minus delta across the wale axis: with
                ' Dclear 0.4, two beams sit at 0.2 each side and four at 0.2 and 0.6 each side,
                ' less the channel offset.
                If nWaleBeams Mod 2 = 0 Then
                    For i As Integer = 0 To nWaleBeams - 2 Step 2
                        Dim delta As Double = Dclear / 2 + Dclear * i / 2 - (dChannel * i / 2)
                        Dim pt_even_plus As sVertexType = New sVertexType(startX, startZ, 0).themA_deg(rotation + 90, -delta)
                        Dim pt_even_min As sVertexType = New sVertexType(startX, startZ, 0).themA_deg(rotation - 90, -delta)
                        thisBeam.renderSection(blck, parentDS, pt_even_plus.x, pt_even_plus.y, rotation, layerName)
                        thisBeam.renderSection(blck, parentDS, pt_even_min.x, pt_even_min.y, invertedBeamRotation, layerName)
                    Next
                Else
                    ' Odd counts put one beam on the point and pairs at one, two and more spacings
                    ' out; three beams with Dclear 0.4 sit at 0 and 0.4 each side.
                    thisBeam.renderSection(blck, parentDS, startX, startZ, rotation, layerName)
                    For i As Integer = 1 To nWaleBeams - 2 Step 2
                        Dim delta As Double = Dclear / 2 + Dclear * i / 2
                        Dim pt_even_plus As sVertexType = New sVertexType(startX, startZ, 0).themA_deg(rotation + 90, -delta)
                        Dim pt_even_min As sVertexType = New sVertexType(startX, startZ, 0).themA_deg(rotation - 90, -delta)
                        thisBeam.renderSection(blck, parentDS, pt_even_plus.x, pt_even_plus.y, rotation, layerName)
                        thisBeam.renderSection(blck, parentDS, pt_even_min.x, pt_even_min.y, invertedBeamRotation, layerName)
                    Next
                End If

            Case MOD_Wales.AdvancedSlab
                ' The slab rectangle is trave_b wide across the axis and trave_h long along it,
                ' centred on the start point: two corners lie half a depth forward and the other
                ' two a full depth behind them.
                Dim trave_h As Double = parentDS.convDXtoBig(thisSlab.H)
                Dim trave_b As Double = parentDS.convDXtoBig(thisSlab.Bf)
                Dim pt0 As sVertexType = New sVertexType(startX, startZ, 0)
                Dim pt1 As sVertexType = pt0.themA_deg(rotation, trave_h / 2)
                Dim ptA As sVertexType = pt1.themA_deg(rotation + 90, trave_b / 2)
                Dim ptB As sVertexType = pt1.themA_deg(rotation - 90, trave_b / 2)
                Dim ht As New sHatchType(layerName, "ByLayer")

                ht.addVertex(ptA)
                ht.addVertex(ptA.themA_deg(rotation + 180, trave_h))
                ht.addVertex(ptB.themA_deg(rotation + 180, trave_h))

                ht.addVertex(ptB)
                ht.drawBoundary = True
                ht.fillColor = "253"
                ht.closed = True
                ht.fixedScale = True
                ht.pattern = "AR-CONC"
                ht.isSolid = False
                ht.textureScale = 1
                blck.addHatch(ht)
                ' Any layer other than the active one, the just-active layer included, gives a
                ' different fill colour.
                If layerName <> parentDS.layerName_SupportActive Then
                    ht.fillColor = "1"
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Same drawing as renderWale for a wale support record: UseHydraulicWalers selects
    ''' HydraulicWalers at SectionIndex, otherwise rWaleSections at SectionIndex, where the beam
    ''' count is nBeams only when UseMultipleBeams is set and 1 otherwise.
    ''' </summary>
    Friend Sub renderWaleSupport(ByRef blck As classEntitiesCollection, ByRef thisWale As MOD_WaleBeams.WaleSupport, ByRef parentDS As encapDesignSection, startX As Double, startZ As Double, rotation As Double, layerName As String, ByRef HydraulicWalers As List(Of MOD_HydraulicWales.HydraulicWale))
        Dim thisBeam As encapSteelBeam
        Dim nWaleBeams As Integer
        Dim flagChannel As Boolean
        Dim thisSlab As MOD_ConcreteSections.ConcreteSection
        Dim WalerType As Integer
        Dim Cclear As Double
        If thisWale.UseHydraulicWalers Then
            thisBeam = New encapSteelBeam(HydraulicWalers(thisWale.SectionIndex).MainSection)
            If HydraulicWalers(thisWale.SectionIndex).MainSection.Type = MOD_StructuralSections.sectionType.simpleRectangular Then
                flagChannel = True
            End If
            nWaleBeams = 1
            If HydraulicWalers(thisWale.SectionIndex).UseMultipleBeams Then
                nWaleBeams = HydraulicWalers(thisWale.SectionIndex).nBeams
            End If
            WalerType = MOD_Wales.SteelBeams
            Cclear = HydraulicWalers(thisWale.SectionIndex).Cclear
        Else
            Dim thisWaleSection As MOD_Wales.WaleSection = parentDS.arrayRefs.rWaleSections(thisWale.SectionIndex)
            thisBeam = New encapSteelBeam(thisWaleSection.BM)
            If thisWaleSection.UseMultipleBeams Then nWaleBeams = thisWaleSection.nBeams Else nWaleBeams = 1
            flagChannel = thisWaleSection.IsChannel
            thisSlab = thisWaleSection.SL
            WalerType = thisWaleSection.Type
            Cclear = parentDS.convDXtoBig(thisWaleSection.Cclear)
        End If

        ' Beam spacing, channel mirroring and slab outline follow the same rules as in renderWale.
        Select Case WalerType
            Case MOD_Wales.SteelBeams
                Dim Dclear As Double = parentDS.convDXtoBig(thisBeam.thisBeam.bf) + Cclear
                Dim invertedBeamRotation As Double = rotation
                Dim dChannel As Integer = 0
                If flagChannel Then
                    dChannel = CInt(parentDS.convDXtoBig(thisBeam.thisBeam.bf / 2))
                    invertedBeamRotation = rotation + 180
                End If

                If nWaleBeams Mod 2 = 0 Then
                    For i As Integer = 0 To nWaleBeams - 2 Step 2
                        Dim delta As Double = Dclear / 2 + Dclear * i / 2 - (dChannel * i / 2)
                        Dim pt_even_plus As sVertexType = New sVertexType(startX, startZ, 0).themA_deg(rotation + 90, -delta)
                        Dim pt_even_min As sVertexType = New sVertexType(startX, startZ, 0).themA_deg(rotation - 90, -delta)
                        thisBeam.renderSection(blck, parentDS, pt_even_plus.x, pt_even_plus.y, rotation, layerName)
                        thisBeam.renderSection(blck, parentDS, pt_even_min.x, pt_even_min.y, invertedBeamRotation, layerName)
                    Next
                Else
                    thisBeam.renderSection(blck, parentDS, startX, startZ, rotation, layerName)
                    For i As Integer = 1 To nWaleBeams - 2 Step 2
                        Dim delta As Double = Dclear / 2 + Dclear * i / 2
                        Dim pt_even_plus As sVertexType = New sVertexType(startX, startZ, 0).themA_deg(rotation + 90, -delta)
                        Dim pt_even_min As sVertexType = New sVertexType(startX, startZ, 0).themA_deg(rotation - 90, -delta)
                        thisBeam.renderSection(blck, parentDS, pt_even_plus.x, pt_even_plus.y, rotation, layerName)
                        thisBeam.renderSection(blck, parentDS, pt_even_min.x, pt_even_min.y, invertedBeamRotation, layerName)
                    Next
                End If

            Case MOD_Wales.AdvancedSlab
                Dim trave_h As Double = parentDS.convDXtoBig(thisSlab.H)
                Dim trave_b As Double = parentDS.convDXtoBig(thisSlab.Bf)
                Dim pt0 As sVertexType = New sVertexType(startX, startZ, 0)
                Dim pt1 As sVertexType = pt0.themA_deg(rotation, trave_h / 2)
                Dim ptA As sVertexType = pt1.themA_deg(rotation + 90, trave_b / 2)
                Dim ptB As sVertexType = pt1.themA_deg(rotation - 90, trave_b / 2)
                Dim ht As New sHatchType(layerName, "ByLayer")

                ht.addVertex(ptA)
                ht.addVertex(ptA.themA_deg(rotation + 180, trave_h))
                ht.addVertex(ptB.themA_deg(rotation + 180, trave_h))

                ht.addVertex(ptB)
                ht.drawBoundary = True
                ht.fillColor = "253"
                ht.closed = True
                ht.fixedScale = True
                ht.pattern = "AR-CONC"
                ht.isSolid = False
                ht.textureScale = 1
                blck.addHatch(ht)
                If layerName <> parentDS.layerName_SupportActive Then
                    ht.fillColor = "1"
                End If

        End Select

    End Sub

End Class
End Namespace
