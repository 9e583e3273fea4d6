''' <summary>
''' Models a solid circular timber pile section of diameter D. It supplies section properties such
''' as area, inertia, perimeter and a weight ratio to the analysis code, and for tapered segments it
''' interpolates the diameter linearly between the previous entry of NonHelicalSections and this
''' section. It keeps a ConcreteSection mirror, rebuilt by ParametrizationConcreteSection from the
''' constructor, cloneMe and ReadFromXML; ModifyUnits runs the other way, converting the mirror and
''' copying its values back. It also writes and reads XML, draws 2D section and side views, and
''' builds 3D mesh arrays of 33 vertices per section, whose side indices reach back 33 vertices to
''' the previous section's ring.
''' </summary>
Friend Class TimberCirSec
    Inherits ParentSection
    ''' <summary>
    ''' WriteToXML stores this value, but ReadFromXML has no case for it, so a loaded section keeps
    ''' this default.
    ''' </summary>
    Public SectionType As Integer = vb6enum_NonHelicalSectionType.SBCircularTimber
    Public D As Single
    ''' <summary>
    ''' Full-diameter inertia and area. getI, getA and getAbearing overwrite them on every call, so
    ''' values read from XML are replaced when ReadFromXML rebuilds the mirror.
    ''' </summary>
    Dim Ieq, Aeq As Single
    Public TimberId As Integer
    ''' <summary>
    ''' getConcreteSection hands out this object itself in the prismatic case. Changes made by a
    ''' caller therefore land in this section's mirror until ParametrizationConcreteSection replaces
    ''' it.
    ''' </summary>
    Friend SectionConcreteSection As ConcreteSection
    Friend DetailedSection As ConcreteDetailedSection
    Friend DetailedSectionYY As ConcreteDetailedSection
    Public SectionGraphics As New GraphicsTimberCirc
    Public SideGraphics As New GraphicsTimberCircSide
    ''' <summary>
    ''' Counts for the 3D arrays: 99 is 33 vertices times 3 coordinates, 96 is 32 fan triangles
    ''' times 3, 192 is 64 side triangles times 3, and 64 is 32 line segments times 2. The 3D
    ''' methods use their own local counts instead of these fields.
    ''' </summary>
    Public numVertex As Integer = 99
    Public numIndices As Integer = 96
    Public numSideNdices As Integer = 192
    Public numWireIndices As Integer = 64
    Public numWireSideIndices As Integer = 64
    ''' <summary>
    ''' The mirror must be built here, because getConcreteSection and ModifyUnits dereference
    ''' SectionConcreteSection without a null check.
    ''' </summary>
    Public Sub New(ByVal name)
        Me.Name = name
        Me.TimberId = 0
        Me.D = 12
        Call ParametrizationConcreteSection()
    End Sub
    ''' <summary>
    ''' Caps TimberId at the last index of Project3D.Timber, so getE and getMass keep a valid index
    ''' after the timber list shrinks. Negative values are left as they are.
    ''' </summary>
    Public Overrides Function CheckMaterialIndexes()
        TimberId = Math.Min(TimberId, Project3D.Timber.GetUpperBound(0))
    End Function

#Region "Calculators"


    Public Overrides Function getE()
        Return Project3D.Timber(TimberId).E
    End Function
    ''' <summary>
    ''' With isNonPrismatic, Dnow = prev + percentage*(D - prev), where prev is the previous
    ''' section's full diameter. For example, prev 10, D 12 and percentage 0.5 give Dnow 11 and I =
    ''' π*14641/64 ≈ 718.7. A percentage of 0 gives the previous diameter and 1 gives this one.
    ''' </summary>
    Public Overrides Function getI(Optional percentage As Single = 1, Optional previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Ieq is refreshed on every call, even in the tapered branch.
        ' ParametrizationConcreteSection takes Ixx and A from getI and getA.
        Ieq = Math.PI * D ^ 4 / 64
        If isNonPrismatic = True Then
            Dim Dnow As Single = percentage * (D - NonHelicalSections(previousSectionId).getD) + NonHelicalSections(previousSectionId).getD
            getI = Math.PI * Dnow ^ 4 / 64
        Else
            getI = Ieq
        End If
    End Function
    ''' <summary>
    ''' Isplugged is ignored because the section is solid. Example: D = 12 gives A = π*144/4 ≈
    ''' 113.1.
    ''' </summary>
    Public Overrides Function getA(Optional ByVal Isplugged As Boolean = False, Optional percentage As Single = 1, Optional previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        Aeq = Math.PI * D ^ 2 / 4
        If isNonPrismatic = True Then
            Dim Dnow As Single = percentage * (D - NonHelicalSections(previousSectionId).getD) + NonHelicalSections(previousSectionId).getD
            getA = Math.PI * Dnow ^ 2 / 4
        Else
            getA = Aeq
        End If
    End Function
    ''' <summary>
    ''' For a solid circle the bearing area is the full cross-section, so this matches getA for the
    ''' same arguments.
    ''' </summary>
    Public Overrides Function getAbearing(Optional ByVal Isplugged As Boolean = False, Optional percentage As Single = 1, Optional previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        Aeq = Math.PI * D ^ 2 / 4
        If isNonPrismatic = True Then
            Dim Dnow As Single = percentage * (D - NonHelicalSections(previousSectionId).getD) + NonHelicalSections(previousSectionId).getD
            getAbearing = Math.PI * Dnow ^ 2 / 4
        Else
            getAbearing = Aeq
        End If
    End Function

    Public Overrides Function getAbearingSoil(Optional ByVal Isplugged As Boolean = False)
        Return 0
    End Function
    ''' <summary>
    ''' Returns the taper half-angle in degrees: the arctangent of half the diameter change over the
    ''' segment length, with Li scaled by ConvLD into diameter units. Example: prev 14, D 12 and
    ''' ConvLD*Li = 100 give atan(0.01) ≈ 0.573°. The angle is positive when the previous section is
    ''' wider.
    ''' </summary>
    Public Overrides Function getOmega(Optional ByRef tampered As Object = False, Optional ByRef previousSectionid As Object = 0, Optional ByRef Li As Object = 0)
        If tampered Then
            getOmega = 180 / Math.PI * Math.Atan((NonHelicalSections(previousSectionid).getD() - Me.D) / 2 / (GeneralInfo.ConvLD * Li))
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Inertia is passed twice, once per bending axis, because the circle is symmetric. getMass
    ''' takes no taper arguments, so the mass term uses the full diameter D even when area and
    ''' inertia are tapered.
    ''' </summary>
    Public Overrides Function getElasticSection(ByVal id As Object, ByVal scaleA As Object, ByVal scaleX As Object, ByVal scaleE As Object, ByVal scaleI As Object, Optional ByVal istapered As Object = False, Optional ByRef previoussectionid As Object = 0, Optional ByRef percentage As Object = 1)
        Dim SectionElastic As New ElasticSection
        If istapered Then
            SectionElastic.inputElastic(id, scaleA * getA(, percentage, previoussectionid, istapered), scaleE * getE(), scaleI * getI(percentage, previoussectionid, istapered), scaleI * getI(percentage, previoussectionid, istapered), scaleA * getMass(), scaleX * getD(percentage, previoussectionid, istapered), scaleX * getDside(percentage, previoussectionid, istapered))
        Else
            SectionElastic.inputElastic(id, scaleA * getA(), scaleE * getE(), scaleI * getI, scaleI * getI, scaleA * getMass(), scaleX * getD(), scaleX * getDside())
        End If
        Return SectionElastic
    End Function
    ''' <summary>
    ''' Area at the full diameter, times the selected timber's g, divided by the product of the
    ''' water g held in DesignSections(0) and its ConvG factor.
    ''' </summary>
    Public Function getMass()
        Dim v As Double = Math.PI * D ^ 2 / 4
        Return v * Project3D.Timber(Me.TimberId).g / (DesignSections(0).Water.g * DesignSections(0).ProjectInfo.ConvG)
    End Function

#End Region
    Public Overrides Function getExternalMaterial()
        Return 2
    End Function
    ''' <summary>
    ''' The previous section's getD is called with no arguments, so interpolation always starts from
    ''' its full diameter, not from a tapered value.
    ''' </summary>
    Public Overrides Function getD(Optional percentage As Single = 1, Optional previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        If isNonPrismatic = True Then
            getD = CSng(percentage * (D - NonHelicalSections(previousSectionId).getD) + NonHelicalSections(previousSectionId).getD)
        Else
            getD = D
        End If
    End Function
    ''' <summary>
    ''' Same as getD because a circle has the same width across both axes.
    ''' </summary>
    Public Overrides Function getDside(Optional percentage As Single = 1, Optional previousSectionId As Integer = 0, Optional ByVal ISNONPRISMATIC As Boolean = False)
        If ISNONPRISMATIC = True Then
            getDside = CSng(percentage * (D - NonHelicalSections(previousSectionId).getD) + NonHelicalSections(previousSectionId).getD)
        Else
            getDside = D
        End If
    End Function
    ''' <summary>
    ''' Same interpolation as getDside, but it reads from the list passed in instead of the shared
    ''' NonHelicalSections. Its entries are late-bound through Object.
    ''' </summary>
    Public Function getDsideWiz(ByRef nonhelicalsections As List(Of Object), Optional percentage As Single = 1, Optional previousSectionId As Integer = 0, Optional ByVal ISNONPRISMATIC As Boolean = False)
        If ISNONPRISMATIC = True Then
            getDsideWiz = CSng(percentage * (D - nonhelicalsections(previousSectionId).getD) + nonhelicalsections(previousSectionId).getD)
        Else
            getDsideWiz = D
        End If
    End Function
#Region "Writing"
    ''' <summary>
    ''' Circumference of the diameter in use. Example: D = 12 gives about 37.7.
    ''' </summary>
    Public Overrides Function getPerimeter(Optional percentage As Single = 1, Optional previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        Dim WParimeter As Single = Math.PI * D
        Dim Dnow As Single
        If isNonPrismatic = True Then
            Dnow = percentage * (D - NonHelicalSections(previousSectionId).getD) + NonHelicalSections(previousSectionId).getD
            Return Math.PI * Dnow
        Else
            Return WParimeter
        End If
    End Function
    ''' <summary>
    ''' The clone gets its own new mirror and graphics objects from the field initialisers, so it
    ''' shares no mutable state with this section.
    ''' </summary>
    Public Overrides Function cloneMe()
        Dim returnSection As New TimberCirSec(Me.Name)
        returnSection.SectionType = SectionType
        returnSection.D = D
        returnSection.TimberId = TimberId
        ' Aeq and Ieq are not copied. The clone's concrete section computes them from D.
        returnSection.ParametrizationConcreteSection()
        Return returnSection
    End Function
    ''' <summary>
    ''' Returns exactly getA with the taper arguments; isplugged is not used.
    ''' </summary>
    Public Function getVolume(isplugged As Boolean, Optional percentage As Single = 1, Optional previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        Return Me.getA(, percentage, previousSectionId, isNonPrismatic)
    End Function
    ''' <summary>
    ''' define is called before inputDrawdata and rendering on each draw, binding the graphics
    ''' object to the picture box and its background colour.
    ''' </summary>
    Public Overrides Sub DrawSection(ByRef illustration As PictureBox, ByRef graphics As Drawing.Graphics, Optional percentage As Single = 1, Optional previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)

        Me.SectionGraphics.define(illustration, illustration.BackColor, False)
        If isNonPrismatic = True Then
            Me.SectionGraphics.inputDrawdata(Me.getD(percentage, previousSectionId, isNonPrismatic))
        Else
            Me.SectionGraphics.inputDrawdata(Me.D)
        End If
        Me.SectionGraphics.rendering(graphics)
    End Sub
    ''' <summary>
    ''' Diameters are scaled by ConvDX. A tapered segment passes the previous section's full
    ''' diameter as the second end, and a prismatic one passes False and 0.
    ''' </summary>
    Public Overrides Sub DrawSide(ByRef illustration As PictureBox, ByRef graphics As Drawing.Graphics, ByRef mybuffer As System.Drawing.BufferedGraphics, ByVal Lall As Single, ByVal DL As Single, ByVal Li As Single, ByVal scaleX As Single, ByVal scaleY As Single, ByVal pointofAxis As Single, Optional ByVal isNonPrismatic As Boolean = False, Optional ByVal previousSectionId As Integer = 0)
        Call Me.SideGraphics.define(illustration, illustration.BackColor, True, mybuffer)
        If isNonPrismatic = True Then
            Call Me.SideGraphics.inputDrawdata(Lall, DL, Li, Me.D * GeneralInfo.ConvDX, pointofAxis, scaleX, scaleY, True, NonHelicalSections(previousSectionId).getD * GeneralInfo.ConvDX)
        Else
            Call Me.SideGraphics.inputDrawdata(Lall, DL, Li, Me.D * GeneralInfo.ConvDX, pointofAxis, scaleX, scaleY, False, 0)
        End If
        Call Me.SideGraphics.draw()
    End Sub
    ''' <summary>
    ''' Writes a single NonHelicalSection element with an ID attribute. Numeric fields go through
    ''' Visual Basic's implicit number-to-string conversion.
    ''' </summary>
    Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
        x.WriteStartElement("NonHelicalSection")
        x.WriteAttributeString("ID", ID)
        x.WriteElementString("SectionType", SectionType)
        x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
        x.WriteElementString("Name", Name)
        x.WriteElementString("D", D)
        x.WriteElementString("Ieq", Ieq)
        x.WriteElementString("Aeq", Aeq)
        x.WriteElementString("TimberId", TimberId)
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Unrecognised child elements, including SectionType and UnitSystem, are skipped. InnerText is
    ''' converted implicitly to each field's type, so a non-numeric value raises a cast exception.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xL As Xml.XmlNode)
        For Each xn As Xml.XmlNode In xL.ChildNodes
            Select Case xn.LocalName
                Case Is = "Name"
                    Name = xn.InnerText
                Case Is = "D"
                    D = xn.InnerText
                Case Is = "Ieq"
                    Ieq = xn.InnerText
                Case Is = "Aeq"
                    Aeq = xn.InnerText
                Case Is = "TimberId"
                    TimberId = xn.InnerText
            End Select
        Next
        ' Rebuilding the mirror calls getA and getI, so Aeq and Ieq end up derived from the loaded
        ' D.
        ParametrizationConcreteSection()
    End Sub
#End Region

#Region "User Interface"
    ''' <summary>
    ''' Each call replaces the mirror with a new ConcreteSection, so references handed out earlier
    ''' by getConcreteSection stop tracking this section. The circle is stored with H = D and Iyy =
    ''' Ixx, taking the untapered A and I.
    ''' </summary>
    Sub ParametrizationConcreteSection()
        SectionConcreteSection = New ConcreteSection(1)
        SectionConcreteSection.Name = Me.Name
        SectionConcreteSection.Type = VB6enumCrossSectionType.SBRectangularTimber
        SectionConcreteSection.TimberMatIndex = TimberId
        SectionConcreteSection.H = D
        SectionConcreteSection.A = getA()
        SectionConcreteSection.Ixx = getI()
        SectionConcreteSection.Iyy = SectionConcreteSection.Ixx
    End Sub
    ''' <summary>
    ''' Reverse of ParametrizationConcreteSection, copying H back as D. It neither rebuilds the
    ''' mirror nor refreshes Aeq and Ieq.
    ''' </summary>
    Friend Sub ParametrizationFromConcreteSection(ByRef concretesection As ConcreteSection)
        Name = concretesection.Name
        D = concretesection.H
        TimberId = concretesection.TimberMatIndex
    End Sub
    Friend Sub WizardInput(ByVal D As Object, ByVal istampered As Object, ByVal L As Object)
    End Sub
    ''' <summary>
    ''' The prismatic branch returns the live mirror. The tapered branch copies it into a new
    ''' section and returns RescaleSection's result, leaving the mirror unchanged.
    ''' </summary>
    Public Function getConcreteSection(Optional istappered As Object = False, Optional rescale As Object = 1)
        If Not CBool(istappered) Then
            Return Me.SectionConcreteSection
        Else
            Dim SectionTapered As New ConcreteSection(1)
            Me.SectionConcreteSection.Copy(SectionTapered)
            SectionTapered = SectionTapered.RescaleSection(rescale, False)
            Return SectionTapered
        End If
    End Function
    ''' <summary>
    ''' The mirror must be converted first and then copied back, otherwise D would keep the old
    ''' units. Aeq and Ieq stay stale until the next getA or getI call.
    ''' </summary>
    Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
        Me.SectionConcreteSection.ModifyUnits(U, DoRound)
        ParametrizationFromConcreteSection(SectionConcreteSection)
    End Sub
    ''' <summary>
    ''' Codes 0 to 3 return label strings. Any other code returns Nothing, because the function
    ''' never assigns a result.
    ''' </summary>
    Public Function quickSummary(Type As Integer)
        Select Case Type
            Case Is = 0
                Return " Section "
            Case Is = 1
                Return " Circular Timber"
            Case Is = 2
                Return "Section Dimensions"
            Case Is = 3
                Return "D=" & D & GeneralInfo.UnitD
        End Select
    End Function
    Public Overrides Function getSectionDescription(Optional ByVal istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0)
        Dim dgLines(3 - 1, 1) As String
        dgLines(0, 0) = " Section Shape"
    End Function

#End Region

#Region "3D Modelling"
    ''' <summary>
    ''' vertexId is this section's first vertex in the shared buffer. Side indices are only produced
    ''' with connectWithPrevious, because they point at the 33 vertices before vertexId.
    ''' </summary>
    Public Function DrawSection3D(ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional ByVal color = 0) As Object
        Dim SectionObject As New SectionGraphicsStorage
        SectionObject.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        SectionObject.Wirevertices = SectionWireVertices(xc, yc, zc, thetax, thetay, thetaz, wireOffset)

        SectionObject.Sectionindices = SectionIndices(vertexId)
        SectionObject.Sectioncolors = SectionColors(color)
        SectionObject.Wireindices = WireIndices(vertexId)
        SectionObject.Wirecolors = WireColors()
        If connectWithPrevious Then
            SectionObject.SideIndices = SideIndices(vertexId)
            SectionObject.WireSideIndices = WireSideIndices(vertexId)
        End If
        SectionObject.renderingstyle = 1
        Return SectionObject
    End Function
    ''' <summary>
    ''' Places 32 rim points at angles i/32*2π for i = 1 to 32, so point 32 lands at 2π, the same
    ''' place as angle 0. The centre follows at index 32. Example: i = 8 gives angle π/2, the point
    ''' (xc, yc + Dimension/2).
    ''' </summary>
    Public Function SectionVertices(ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz) As Object
        Dim numVertex As Integer = 3 * 33
        Dim vertices(numVertex - 1) As Single
        Dim Dimension As Double = D * GeneralInfo.ConvDX

        For i As Integer = 1 To 32
            vertices(3 * (i - 1)) = xc + Dimension / 2 * Math.Cos(i / 32 * 2 * Math.PI)
            vertices(3 * (i - 1) + 1) = yc + Dimension / 2 * Math.Sin(i / 32 * 2 * Math.PI)
            vertices(3 * (i - 1) + 2) = zc
        Next i
        vertices(96) = xc
        vertices(97) = yc
        vertices(98) = zc


        'rotate points
        For i As Double = 1 To vertices.Count / 3
            ' The loop runs over all 33 points, but the centre is the pivot, so rotating it leaves
            ' it where it is.
            rotatePoint(vertices(3 * (i - 1)), vertices(3 * (i - 1) + 1), vertices(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next
        Return vertices
    End Function
    ''' <summary>
    ''' Builds a triangle fan: triangle i joins the centre (vertexId+32) with rim points i-1 and i,
    ''' giving 32 triangles and 96 indices.
    ''' </summary>
    Public Function SectionIndices(ByVal vertexId) As Object
        Dim numIndices As Integer = 3 * 32
        Dim Indices(numIndices - 1) As Integer
        For i As Integer = 1 To 31
            Indices(3 * (i - 1)) = vertexId + 32
            Indices(3 * (i - 1) + 1) = vertexId + i - 1
            Indices(3 * (i - 1) + 2) = vertexId + i
        Next i
        ' The closing triangle joins rim point 31 back to rim point 0.
        Indices(96 - 3) = vertexId + 32
        Indices(96 - 2) = vertexId + 31
        Indices(96 - 1) = vertexId + 0
        Return Indices
    End Function
    ''' <summary>
    ''' Gives one RGB triple per vertex, the centre included, with a cosine term of ±0.15 shading
    ''' the colour around the rim. A nonzero colorv switches to a shaded red.
    ''' </summary>
    Public Function SectionColors(ByVal colorv) As Object
        Dim colors(3 * 33 - 1) As Single
        If colorv = 0 Then
            For j As Integer = 1 To 33
                colors(3 * j - 3) = System.Drawing.Color.SandyBrown.R / 255 - Math.Cos(j * 2 * Math.PI / 33) * 0.15
                colors(3 * j - 2) = System.Drawing.Color.SandyBrown.G / 255 - Math.Cos(j * 2 * Math.PI / 33) * 0.15
                colors(3 * j - 1) = System.Drawing.Color.SandyBrown.B / 255 - Math.Cos(j * 2 * Math.PI / 33) * 0.15
            Next j
        Else
            For j As Integer = 1 To 33
                colors(3 * j - 3) = 0.7 - Math.Cos(j * 2 * Math.PI / 33) * 0.15 : colors(3 * j - 2) = 0 : colors(3 * j - 1) = 0
            Next j
        End If
        Return colors
    End Function
    ''' <summary>
    ''' Makes two triangles per rim edge, forming a quad between this ring (vertexId+j) and the
    ''' previous ring 33 vertices earlier. Example: vertexId 33 and j = 1 give (33,34,0) and
    ''' (0,1,34). vertexId must be at least 33 to yield non-negative indices.
    ''' </summary>
    Public Function SideIndices(ByVal vertexId) As Object
        Dim nt As Integer = 2 * 32
        Dim triangles(nt * 3 - 1) As Integer
        Dim deltaNv As Integer = 33
        For j = 1 To 31
            triangles(6 * (j - 1)) = vertexId + (j - 1)
            triangles(6 * (j - 1) + 1) = vertexId + j
            triangles(6 * (j - 1) + 2) = vertexId + j - 1 - deltaNv
            triangles(6 * (j - 1) + 3) = vertexId + j - 1 - deltaNv
            triangles(6 * (j - 1) + 4) = vertexId + j - deltaNv
            triangles(6 * (j - 1) + 5) = vertexId + j
        Next j

        ' The closing quad joins rim point 31 to rim point 0 on both rings.
        triangles(3 * nt - 6) = vertexId + 0
        triangles(3 * nt - 5) = vertexId + 31
        triangles(3 * nt - 4) = vertexId + 0 - deltaNv
        triangles(3 * nt - 3) = vertexId + 0 - deltaNv
        triangles(3 * nt - 2) = vertexId + 31 - deltaNv
        triangles(3 * nt - 1) = vertexId + 31
        Return triangles
    End Function
    ''' <summary>
    ''' The same ring as SectionVertices, but the diameter grows by offset/2 so the outline sits
    ''' just outside the surface. Example: D*ConvDX = 12 and offset 0.4 give a diameter of 12.2.
    ''' </summary>
    Public Function SectionWireVertices(ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal offset) As Object
        Dim numVertex As Integer = 3 * 33
        Dim vertices(numVertex - 1) As Single
        Dim Dimension As Double = D * GeneralInfo.ConvDX + offset / 2

        For i As Integer = 1 To 32
            vertices(3 * (i - 1)) = xc + Dimension / 2 * Math.Cos(i / 32 * 2 * Math.PI)
            vertices(3 * (i - 1) + 1) = yc + Dimension / 2 * Math.Sin(i / 32 * 2 * Math.PI)
            vertices(3 * (i - 1) + 2) = zc
        Next i
        vertices(96) = xc
        vertices(97) = yc
        vertices(98) = zc


        'rotate points
        For i As Double = 1 To vertices.Count / 3
            rotatePoint(vertices(3 * (i - 1)), vertices(3 * (i - 1) + 1), vertices(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next
        Return vertices
    End Function
    ''' <summary>
    ''' Makes a line list of 32 segments; the last pair closes the loop from rim point 31 back to 0.
    ''' </summary>
    Public Function WireIndices(ByVal vertexId) As Object
        Dim numIndices As Integer = 2 * 32
        Dim Indices(numIndices - 1) As Integer
        For i As Integer = 1 To 31
            Indices(2 * (i - 1)) = vertexId + i - 1
            Indices(2 * (i - 1) + 1) = vertexId + i
        Next i
        Indices(numIndices - 2) = vertexId + 0
        Indices(numIndices - 1) = vertexId + 31
        Return Indices
    End Function
    Public Function WireColors() As Object
        Dim colors(3 * 33 - 1) As Single
        For j As Integer = 1 To 33
            colors(3 * j - 3) = 0 : colors(3 * j - 2) = 0 : colors(3 * j - 1) = 0
        Next j
        Return colors
    End Function
    ''' <summary>
    ''' Produces the same 64 indices as WireIndices: segments on this ring only, none reaching back
    ''' to the previous section.
    ''' </summary>
    Public Function WireSideIndices(ByVal vertexId) As Object
        Dim numSideIndices As Integer = 2 * 32
        Dim triangles(numSideIndices - 1) As Integer

        For j = 1 To 31
            triangles(2 * (j - 1)) = vertexId + (j - 1)
            triangles(2 * (j - 1) + 1) = vertexId + j
        Next
        triangles(numSideIndices - 1 - 1) = vertexId + 0
        triangles(numSideIndices - 1) = vertexId + 31
        Return triangles
    End Function
    ''' <summary>
    ''' Moves the point to the pivot, rotates it about z, then x, then y, and moves it back. Angles
    ''' are in radians and a zero angle skips its step. The rotations do not commute, so reordering
    ''' the steps changes the result.
    ''' </summary>
    Public Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        'xyz rotation
        Dim dx, dy, dz As Single
        x = x - xc
        y = y - yc
        z = z - zc
        'rotate x,y (around z)
        If thetaz <> 0 Then
            ' The temporaries hold the new values, so x is not overwritten before y is computed
            ' from it.
            dx = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            dy = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = dx : y = dy
        End If
        'rotate  y,z (around x)
        If thetax <> 0 Then
            dy = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            dz = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = dz : y = dy
        End If
        'rotate x,z (around y)
        If thetay <> 0 Then
            dz = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            dx = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = dx : z = dz
        End If
        x = x + xc
        y = y + yc
        z = z + zc
    End Sub
    Public Sub adjustNumVertexes()
        Return
    End Sub
#End Region
End Class
