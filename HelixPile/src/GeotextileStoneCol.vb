' Models a stone column of circular cross-section. Its diameter D and index SectionId point into
' Project3D.StoneColumnSections. Area, second moment, perimeter, diameter and mass all come from
' D. Their tapered variants interpolate linearly between the previous section's diameter (scaled
' by ConvLD) and this D, by a percentage. ParametrizationConcreteSection copies the state into a
' timber-circular ConcreteSection; the constructor, cloneMe and ReadFromXML rebuild it, while
' ModifyUnits reads the converted values back. The 3D routines build a 33-vertex ring, a triangle
' fan, side bands linking to a ring 33 vertices earlier, and line lists, all packed into a
' SectionGraphicsStorage.
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Drawing.Imaging
Imports OpenTK
Imports OpenTK.Graphics.OpenGL


Public Class GeotextileStoneCol
    Inherits ParentSection
    ''' <summary>
    ''' Written to XML and copied by cloneMe; ReadFromXML has no case for it, so a loaded section
    ''' keeps this default of 4.
    ''' </summary>
    Public SectionType As Integer = 4
    ''' <summary>
    ''' Used as it stands in the prismatic formulas, while the tapered formulas multiply the
    ''' previous section's D by ConvLD before mixing it with this D.
    ''' </summary>
    Public D As Single
    ''' <summary>
    ''' Overwritten with the prismatic value pi*D^4/64 on every getI call, even when getI returns a
    ''' tapered value.
    ''' </summary>
    Private Ieq As Single
    ''' <summary>
    ''' Set to the full disc area by both getA and getAbearing on every call, whatever the taper
    ''' arguments.
    ''' </summary>
    Private Aeq As Single
    ''' <summary>
    ''' Index into Project3D.StoneColumnSections; ParametrizationConcreteSection also stores it as
    ''' the concrete section's TimberMatIndex.
    ''' </summary>
    Public SectionId As Integer
    ''' <summary>
    ''' Replaced with a new instance by each ParametrizationConcreteSection call; getConcreteSection
    ''' hands out this same object in the prismatic case.
    ''' </summary>
    Friend SectionConcreteSection As MOD_ConcreteSections.ConcreteSection
    Friend DetailedSection As MOD_ConcreteDetailSection.ConcreteDetailedSection
    Friend DetailedSectionYY As MOD_ConcreteDetailSection.ConcreteDetailedSection
    Public SectionGraphics As New GraphicsTimberCirc
    Public SideGraphics As New GraphicsTimberCircSide

    ''' <summary>
    ''' Buffer sizes for the 3D mesh: 99 = 33 vertices x 3 coordinates, 96 = 32 triangles x 3, 192 =
    ''' 32 quads x 2 triangles x 3, 64 = 32 line segments x 2.
    ''' </summary>
    Public numVertex As Integer = 99
    Public numIndices As Integer = 96
    Public numSideNdices As Integer = 192
    Public numWireIndices As Integer = 64
    Public numWireSideIndices As Integer = 64

    ''' <summary>
    ''' Builds the concrete section at once, so SectionConcreteSection is set from the moment the
    ''' object exists, with D = 12 and SectionId = 0.
    ''' </summary>
    Sub New(ByVal name)

        Me.Name = name
        SectionId = 0
        D = 12
        ParametrizationConcreteSection()
    End Sub

    Public Overrides Function CheckMaterialIndexes()
        ' Clamps SectionId to the last valid index; with an empty collection, Min(id, -1) leaves
        ' -1.
        SectionId = Math.Min(SectionId, Project3D.StoneColumnSections.Count - 1)
    End Function

    Public Overrides Function getE()
        ' The modulus comes from the soil of stage 0 of the zone owned by the stone column section
        ' at SectionId.
        Dim zoneid As Integer = Project3D.StoneColumnSections(SectionId).MyZone.StageProperties(0).SoilIndex
        Return Project3D.Soils(zoneid).E
    End Function

    Public Overrides Function getI(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Example: D = 0.6 gives pi * 0.1296 / 64 ≈ 0.00636.
        Ieq = Math.PI * D ^ 4 / 64
        If isNonPrismatic = True Then
            ' Linear interpolation: percentage 0 gives the previous diameter times ConvLD, and 1
            ' gives D. With a previous diameter of 0.4, ConvLD 1, D 0.6 and percentage 0.5, prc2 =
            ' 0.5.
            Dim prc2 As Single = percentage * (D - Project3D.StoneColumnSections(previousSectionId).D * Project3D.GeneralInfo.ConvLD) _
                + Project3D.StoneColumnSections(previousSectionId).D * Project3D.GeneralInfo.ConvLD

            Return Math.PI * prc2 ^ 4 / 64
        Else
            Return Ieq
        End If
    End Function

    Public Overrides Function getA(Optional ByVal Isplugged As Boolean = False, Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Aeq is cached for the same reason as Ieq. ParametrizationConcreteSection calls getA and
        ' getI, so the section built in the constructor carries the computed A and Ixx.
        Aeq = Math.PI * D ^ 2 / 4
        ' The tapered branch returns the area of the interpolated diameter, while Aeq keeps the
        ' prismatic area set above.
        If isNonPrismatic = True Then
            Dim prc2 As Single = percentage * (D - Project3D.StoneColumnSections(previousSectionId).D * Project3D.GeneralInfo.ConvLD) _
                + Project3D.StoneColumnSections(previousSectionId).D * Project3D.GeneralInfo.ConvLD

            Return Math.PI * prc2 ^ 2 / 4
        Else
            Return Aeq
        End If
    End Function

    ''' <summary>
    ''' Same computation as getA: the whole disc counts as bearing area, and Isplugged is not used.
    ''' </summary>
    Public Overrides Function getAbearing(Optional ByVal Isplugged As Boolean = False, _
                                     Optional ByVal percentage As Single = 1, _
                                     Optional ByVal previousSectionId As Integer = 0, _
                                     Optional ByVal isNonPrismatic As Boolean = False)
        Aeq = Math.PI * D ^ 2 / 4
        If isNonPrismatic = True Then
            Dim prc2 As Single = percentage * (D - Project3D.StoneColumnSections(previousSectionId).D * Project3D.GeneralInfo.ConvLD) _
                + Project3D.StoneColumnSections(previousSectionId).D * Project3D.GeneralInfo.ConvLD

            Return Math.PI * prc2 ^ 2 / 4
        Else
            Return Aeq
        End If

    End Function

    ''' <summary>
    ''' Taper angle in degrees: the atan of half the diameter difference over the length Li*ConvLD.
    ''' Example: previous 0.8, D 0.6, Li 2, ConvLD 1 gives atan(0.05) ≈ 2.86°, positive when the
    ''' previous section is wider.
    ''' </summary>
    Public Overrides Function getOmega(Optional ByRef tampered As Object = False, Optional ByRef previousSectionid As Object = 0, Optional ByRef Li As Object = 0)
        If tampered Then
            Return 180 / Math.PI * Math.Atan((Project3D.StoneColumnSections(previousSectionid).D * Project3D.GeneralInfo.ConvLD - D) / 2 / (GeneralInfo.ConvLD * Li))
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' The tapered branch passes percentage and previoussectionid to each geometric getter, while
    ''' getE and getMass take no taper arguments. Both inertia slots get the same value because the
    ''' section is a circle.
    ''' </summary>
    Public Overrides Function getElasticSection(ByVal id As Object, ByVal scaleA As Object, ByVal scaleX As Object, ByVal scaleE As Object, ByVal scaleI As Object, _
                                                Optional istapered As Object = False, _
                                                Optional ByRef previoussectionid As Object = 0, Optional ByRef percentage As Object = 1)
        Dim EEP As New ElasticSection
        If istapered Then
            EEP.inputElastic(id,
                             scaleA * getA(Isplugged:=False, percentage:=percentage, previousSectionId:=previoussectionid, isNonPrismatic:=istapered),
                             scaleE * getE(),
                             scaleI * getI(percentage:=percentage, previousSectionId:=previoussectionid, isNonPrismatic:=istapered),
                             scaleI * getI(percentage:=percentage, previousSectionId:=previoussectionid, isNonPrismatic:=istapered),
                             scaleA * getMass(),
                             scaleX * getD(percentage:=percentage, previousSectionId:=previoussectionid, isNonPrismatic:=istapered),
                             scaleX * getDside(percentage:=percentage, previousSectionId:=previoussectionid, isNonPrismatic:=istapered))
        Else
            EEP.inputElastic(id,
                             scaleA * getA(),
                             scaleE * getE(),
                             scaleI * getI(),
                             scaleI * getI(),
                             scaleA * getMass(),
                             scaleX * getD(),
                             scaleX * getDside())
        End If
        Return EEP
    End Function

    Public Function getMass()
        ' Disc area on D*ConvLD times the gt value of the same soil getE uses; the result is then
        ' divided by the g of the first design section's Water().
        Dim Weight As Double = Math.PI * ((D * Project3D.GeneralInfo.ConvLD) ^ 2 / 4) * Project3D.Soils(Project3D.StoneColumnSections(SectionId).MyZone.StageProperties(0).SoilIndex).gt
        Return Weight / DesignSections(0).Water().g
    End Function

    Public Overrides Function getExternalMaterial()
        Return 2
    End Function

    ''' <summary>
    ''' Returns the interpolated diameter as a Single when tapered, otherwise D.
    ''' </summary>
    Public Overrides Function getD(Optional ByVal percentage As Single = 1, _
                                   Optional ByVal previousSectionId As Integer = 0, _
                                   Optional ByVal isNonPrismatic As Boolean = False)
        If isNonPrismatic Then
            Return CSng(percentage * (D - Project3D.StoneColumnSections(previousSectionId).D * Project3D.
              GeneralInfo.ConvLD) +
              Project3D.StoneColumnSections(previousSectionId).D * Project3D.
             GeneralInfo.ConvLD)
        Else
            Return D
        End If

    End Function

    ''' <summary>
    ''' Same result as getD; the side diameter equals the diameter for a circle.
    ''' </summary>
    Public Overrides Function getDside(Optional ByVal percentage As Single = 1, _
                                   Optional ByVal previousSectionId As Integer = 0, _
                                   Optional ByVal ISNONPRISMATIC As Boolean = False)
        If ISNONPRISMATIC Then
            Return CSng(percentage * (D - Project3D.StoneColumnSections(previousSectionId).D * Project3D.
              GeneralInfo.ConvLD) +
              Project3D.StoneColumnSections(previousSectionId).D * Project3D.
             GeneralInfo.ConvLD)
        Else
            Return D
        End If
    End Function

    ''' <summary>
    ''' Same result as getDside; the nonhelicalsections list is not read.
    ''' </summary>
    Public Function getDsideWiz(ByRef nonhelicalsections As List(Of Object), Optional ByVal percentage As Single = 1, _
                                   Optional ByVal previousSectionId As Integer = 0, _
                                   Optional ByVal ISNONPRISMATIC As Boolean = False)
        If ISNONPRISMATIC Then
            Return CSng(percentage * (D - Project3D.StoneColumnSections(previousSectionId).D * Project3D.
              GeneralInfo.ConvLD) +
              Project3D.StoneColumnSections(previousSectionId).D * Project3D.
             GeneralInfo.ConvLD)
        Else
            Return D
        End If
    End Function

    Public Overrides Function getPerimeter(Optional ByVal percentage As Single = 1, _
                                           Optional ByVal previousSectionId As Integer = 0, _
                                           Optional ByVal isNonPrismatic As Boolean = False)
        ' Per1 = pi*D; the tapered branch uses the interpolated diameter instead.
        Dim Per1 As Single = Math.PI * D
        If isNonPrismatic Then
            Dim prc2 As Single = percentage * (D - Project3D.StoneColumnSections(previousSectionId).D * Project3D.GeneralInfo.ConvLD) _
                + Project3D.StoneColumnSections(previousSectionId).D * Project3D.GeneralInfo.ConvLD

            Return Math.PI * prc2
        Else
            Return Per1
        End If
    End Function

    ''' <summary>
    ''' The constructor has already built a concrete section with D = 12.
    ''' ParametrizationConcreteSection is therefore run again after copying, so the clone's concrete
    ''' section reflects the copied D and SectionId.
    ''' </summary>
    Public Overrides Function cloneMe()
        Dim nSec As New GeotextileStoneCol(Name)
        nSec.SectionType = SectionType
        nSec.D = D
        nSec.SectionId = SectionId

        nSec.ParametrizationConcreteSection()
        Return nSec
    End Function

    Function getVolume(isplugged As Boolean,
                                       Optional ByVal percentage As Single = 1,
                                   Optional ByVal previousSectionId As Integer = 0,
                                   Optional ByVal isNonPrismatic As Boolean = False)
        ' Returns the cross-section area from getA, so the value is a volume per unit length.
        Return getA(False, percentage, previousSectionId, isNonPrismatic)
    End Function

    Public Overrides Sub DrawSection(ByRef illustration As System.Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics, Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        SectionGraphics.define(illustration, illustration.BackColor, False, 0)
        If isNonPrismatic Then
            ' In the tapered case the 2D view draws the interpolated diameter, not D.
            SectionGraphics.inputDrawdata(getD(percentage, previousSectionId, isNonPrismatic))
        Else
            SectionGraphics.inputDrawdata(D)
        End If
        SectionGraphics.rendering(graphics)
    End Sub

    Public Overrides Sub DrawSide(ByRef illustration As System.Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics, ByRef mybuffer As BufferedGraphics, ByVal Lall As Single, ByVal DL As Single, ByVal Li As Single, ByVal scaleX As Single, ByVal scaleY As Single, ByVal pointofAxis As Single, Optional ByVal isNonPrismatic As Boolean = False, Optional ByVal previousSectionId As Integer = 0)
        SideGraphics.define(illustration, illustration.BackColor, True, mybuffer)
        If isNonPrismatic Then
            ' The diameter goes to the drawing in ConvDX units; the tapered call also passes the
            ' previous diameter, scaled by ConvLD and then ConvDX.
            SideGraphics.inputDrawdata(Lall, DL, Li, D * GeneralInfo.ConvDX, pointofAxis, scaleX, scaleY, True, Project3D.StoneColumnSections(previousSectionId).D * Project3D.GeneralInfo.ConvLD * GeneralInfo.ConvDX)
        Else
            SideGraphics.inputDrawdata(Lall, DL, Li, D * GeneralInfo.ConvDX, pointofAxis, scaleX, scaleY, False, 0)
        End If
        SideGraphics.draw()
    End Sub

    Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
        x.WriteStartElement("NonHelicalSection")
        ' Ieq and Aeq are written as last cached by getI/getA, which the constructor and
        ' ReadFromXML run through ParametrizationConcreteSection.
        x.WriteAttributeString("ID", ID)
        ' The element names must match the cases in ReadFromXML. SectionType and UnitSystem are
        ' written but not read back there.
        x.WriteElementString("SectionType", SectionType)
        x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
        x.WriteElementString("Name", Name)
        x.WriteElementString("D", D)
        x.WriteElementString("Ieq", Ieq)
        x.WriteElementString("Aeq", Aeq)
        x.WriteElementString("StoneColumnId", SectionId)
        x.WriteEndElement()
    End Sub


    Sub ReadFromXML(ByRef xL As Xml.XmlNode)
        For Each child As Xml.XmlNode In xL.ChildNodes
            ' Unknown elements are skipped, and missing ones leave the current field values in
            ' place. CSng and CInt parse with the current culture.
            Select Case child.LocalName
                Case "Name"
                    Name = child.InnerText
                Case "D"
                    D = CSng(child.InnerText)
                Case "Ieq"
                    Ieq = CSng(child.InnerText)
                Case "Aeq"
                    Aeq = CSng(child.InnerText)
                Case "StoneColumnId"
                    SectionId = CInt(child.InnerText)
            End Select
        Next
        ' Rebuilds the concrete section. Because this calls getA and getI, the Ieq and Aeq just
        ' read are replaced by values computed from D.
        ParametrizationConcreteSection()
    End Sub

    Sub ParametrizationConcreteSection()
        ' A fresh ConcreteSection each time, so earlier references to the old one stop tracking
        ' this object.
        SectionConcreteSection = New MOD_ConcreteSections.ConcreteSection(1)
        SectionConcreteSection.Name = Name
        SectionConcreteSection.Type = ConcreteSection.SectionType.TimberCircular
        SectionConcreteSection.TimberMatIndex = SectionId
        SectionConcreteSection.H = D
        SectionConcreteSection.A = getA()
        SectionConcreteSection.Ixx = getI()
        ' Iyy equals Ixx because the section is a circle.
        SectionConcreteSection.Iyy = SectionConcreteSection.Ixx
    End Sub

    ''' <summary>
    ''' The inverse of ParametrizationConcreteSection, copying name, diameter and index back. It
    ''' does not rebuild SectionConcreteSection or the cached Ieq/Aeq.
    ''' </summary>
    Friend Sub ParametrizationFromConcreteSection(ByRef concretesection As MOD_ConcreteSections.ConcreteSection)
        Name = concretesection.Name
        D = concretesection.H
        SectionId = concretesection.TimberMatIndex
    End Sub

    Friend Sub WizardInput(D, istampered, L)
    End Sub

    Function getConcreteSection(Optional ByVal istappered As Object = False, Optional rescale As Object = 1)
        ' The tapered case builds a new section through Copy and RescaleSection(rescale, False).
        ' The prismatic case returns the shared instance, so changes made by the caller reach this
        ' object.
        If istappered Then
            Dim nsectionConcrete As New MOD_ConcreteSections.ConcreteSection(1)
            SectionConcreteSection.Copy(nsectionConcrete)
            nsectionConcrete = nsectionConcrete.RescaleSection(rescale, False)
            Return nsectionConcrete
        Else
            Return SectionConcreteSection
        End If
    End Function

    Friend Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
        ' The concrete section is converted first, then D, Name and SectionId are pulled back from
        ' it; reversing the order would read the old units.
        SectionConcreteSection.ModifyUnits(U, DoRound)
        ParametrizationFromConcreteSection(SectionConcreteSection)
    End Sub

    Function quickSummary(ByVal Type As Integer)
        ' Only types 0 to 3 produce text; any other value returns Nothing.
        If (Type = 0) Then
            Return " Section "
        ElseIf (Type = 1) Then
            Return " Circular stone column"
        ElseIf (Type = 2) Then
            Return "Section Dimensions"
        ElseIf (Type = 3) Then
            Return "D=" & D & GeneralInfo().UnitD
        End If
    End Function

    Public Overrides Function getSectionDescription(Optional ByVal istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0) As Object
        Dim myinfo(2, 1) As String
        myinfo(0, 0) = " Section Shape"
    End Function

    ''' <summary>
    ''' vertexId is the index of this ring's first vertex in the shared buffer. With
    ''' connectWithPrevious, the side indices reach 33 vertices back, so the previous ring must
    ''' occupy the 33 slots just before it.
    ''' </summary>
    Function DrawSection3D(xc, yc, zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional ByVal color = 0) As Object
        Dim SGP2 = New SectionGraphicsStorage
        SGP2.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        SGP2.Wirevertices = SectionWireVertices(xc, yc, zc, thetax, thetay, thetaz, wireOffset)
        SGP2.Sectionindices = SectionIndices(vertexId)
        SGP2.Sectioncolors = SectionColors(color)
        SGP2.Wireindices = WireIndices(vertexId)
        SGP2.Wirecolors = WireColors()

        If connectWithPrevious Then
            SGP2.SideIndices = SideIndices(vertexId)
            SGP2.WireSideIndices = WireSideIndices(vertexId)
        End If
        SGP2.renderingstyle = 1
        Return SGP2
    End Function

    ''' <summary>
    ''' Rim points sit at angles i/32*2π for i = 1..32, so the last one lies at 2π (angle 0). The
    ''' centre is stored at vertex 32 (RV 96..98), and all 33 points are then rotated about it.
    ''' </summary>
    Function SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        Dim RV(numVertex - 1) As Single
        Dim diameter = D * Project3D.GeneralInfo.ConvDX
        For i = 1 To 32 'each empty space has x,y,z 
            RV(3 * (i - 1)) = xc + diameter / 2 * Math.Cos(i / 32 * 2 * Math.PI)
            RV(3 * (i - 1) + 1) = yc + diameter / 2 * Math.Sin(i / 32 * 2 * Math.PI)
            RV(3 * (i - 1) + 2) = zc
        Next
        RV(96) = xc
        RV(97) = yc
        RV(98) = zc
        Dim vercount As Double = (RV.Count) / 3
        For i = 1 To vercount
            rotatePoint(RV(3 * (i - 1)), RV(3 * (i - 1) + 1), RV(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next
        Return RV
    End Function

    ''' <summary>
    ''' Triangle fan around the centre vertex 32: triangles (centre, i-1, i) for i = 1..31, plus the
    ''' closing triangle (centre, 31, 0). With vertexId 100, the first triangle is 132, 100, 101.
    ''' </summary>
    Function SectionIndices(ByVal vertexId)
        Dim RI(numIndices - 1) As Integer
        For i = 1 To 31
            RI(3 * (i - 1)) = vertexId + 32
            RI(3 * (i - 1) + 1) = vertexId + i - 1
            RI(3 * (i - 1) + 2) = vertexId + i
        Next
        RI(93) = vertexId + 32
        RI(94) = vertexId + 31
        RI(95) = vertexId + 0
        Return RI
    End Function

    ''' <summary>
    ''' Writes 33 RGB triples (RC 0..98), darkened or lightened by a cosine of the vertex position.
    ''' Example for the red variant: i = 33 gives cos(2π) = 1, so red = 0.7 - 0.15 = 0.55.
    ''' </summary>
    Function SectionColors(ByVal colorv)
        Dim RC(98) As Single
        If colorv = 0 Then
            For i = 1 To 33
                RC(3 * i - 3) = Color.SandyBrown.R / 255 - Math.Cos(i * 2 * (Math.PI) / 33) * 0.15
                RC(3 * i - 2) = Color.SandyBrown.G / 255 - Math.Cos(i * 2 * (Math.PI) / 33) * 0.15
                RC(3 * i - 1) = Color.SandyBrown.B / 255 - Math.Cos(i * 2 * (Math.PI) / 33) * 0.15
            Next
        Else
            For i = 1 To 33
                RC(3 * i - 3) = 0.7 - Math.Cos(i * 2 * (Math.PI) / 33) * 0.15
                RC(3 * i - 2) = 0
                RC(3 * i - 1) = 0
            Next
        End If
        Return RC
    End Function

    ''' <summary>
    ''' Two triangles per rim segment join this ring to the ring 33 vertices earlier; the last six
    ''' entries close the band between vertices 31 and 0. Example: vertexId 33, i = 1 gives 33, 34,
    ''' 0 and 0, 0, 1... wait no — it gives 33, 34, 0 and 0, 1, 34.
    ''' </summary>
    Function SideIndices(ByVal vertexId)
        Dim RI(numSideNdices - 1) As Integer
        Dim subfromvertexid = 33
        For i = 1 To 31 ' 31*6=186
            RI(6 * (i - 1)) = vertexId + i - 1
            RI(6 * (i - 1) + 1) = vertexId + i
            RI(6 * (i - 1) + 2) = vertexId + i - 1 - subfromvertexid
            RI(6 * (i - 1) + 3) = vertexId + i - 1 - subfromvertexid
            RI(6 * (i - 1) + 4) = vertexId + i - subfromvertexid
            RI(6 * (i - 1) + 5) = vertexId + i
        Next
        RI(186) = vertexId + 0
        RI(187) = vertexId + 31
        RI(188) = vertexId + 0 - subfromvertexid
        RI(189) = vertexId + 0 - subfromvertexid
        RI(190) = vertexId + 31 - subfromvertexid
        RI(191) = vertexId + 31
        Return RI
    End Function

    Function SectionWireVertices(xc, yc, zc, thetax, thetay, thetaz, offset)
        Dim RV(numVertex - 1) As Single
        ' Adding offset/2 to the diameter widens the radius by offset/4. Example: diameter 1,
        ' offset 0.2 gives radius 0.55.
        Dim diameter = D * Project3D.GeneralInfo.ConvDX + offset / 2
        For i = 1 To 32 'each empty space has x,y,z 
            RV(3 * (i - 1)) = xc + diameter / 2 * Math.Cos(i / 32 * 2 * Math.PI)
            RV(3 * (i - 1) + 1) = yc + diameter / 2 * Math.Sin(i / 32 * 2 * Math.PI)
            RV(3 * (i - 1) + 2) = zc
        Next
        RV(96) = xc
        RV(97) = yc
        RV(98) = zc
        Dim vercount = (RV.Count) / 3
        For i = 1 To vercount
            rotatePoint(RV(3 * (i - 1)), RV(3 * (i - 1) + 1), RV(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next
        Return RV
    End Function

    ''' <summary>
    ''' Line-list pairs (i-1, i) for the 31 rim segments, then the closing pair 0 to 31; the centre
    ''' vertex is not used.
    ''' </summary>
    Function WireIndices(ByVal vertexId)
        Dim RI(numWireIndices - 1) As Integer
        For i = 1 To 31
            RI(2 * (i - 1)) = vertexId + i - 1
            RI(2 * (i - 1) + 1) = vertexId + i
        Next
        RI(62) = vertexId + 0
        RI(63) = vertexId + 31
        Return RI
    End Function

    Function WireColors()
        Dim RC(98) As Single
        For i = 1 To 33
            RC(3 * i - 3) = 0
            RC(3 * i - 2) = 0
            RC(3 * i - 1) = 0
        Next
        Return RC
    End Function

    ''' <summary>
    ''' Produces the same pairs as WireIndices, all within this ring, without reaching into the
    ''' previous ring.
    ''' </summary>
    Function WireSideIndices(ByVal vertexId)
        Dim RI(numWireSideIndices - 1) As Integer
        For i = 1 To 31
            RI(2 * (i - 1)) = vertexId + i - 1
            RI(2 * (i - 1) + 1) = vertexId + i
        Next
        RI(62) = vertexId + 0
        RI(63) = vertexId + 31
        Return RI
    End Function

    ''' <summary>
    ''' Moves the point to the origin around the centre, rotates about z, then x, then y (radians),
    ''' and moves it back. The order matters because rotations do not commute, and zero angles are
    ''' skipped. The coordinates are changed in place through ByRef.
    ''' </summary>
    Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        Dim ynew, xnew, znew As Single
        x = x - xc
        y = y - yc
        z = z - zc
        If Not thetaz = 0 Then
            xnew = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            ynew = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = xnew
            y = ynew
        End If
        If Not thetax = 0 Then
            ynew = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            znew = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = znew
            y = ynew
        End If
        If Not thetay = 0 Then
            znew = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            xnew = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = xnew
            z = znew
        End If

        x = x + xc
        y = y + yc
        z = z + zc
    End Sub

    Sub adjustNumVertexes()
    End Sub

End Class
