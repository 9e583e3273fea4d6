' Models a pile cross-section made of a steel shape with an optional circular concrete fill of
' diameter D. From that it derives stiffness, areas, mass, perimeter and outer sizes for analysis,
' and it also produces 2D drawings, 3D mesh arrays, XML records and an inelastic section
' definition. For tapered members, callers pass a percentage and an index into NonHelicalSections,
' and steel diameter, wall thickness and fill diameter are interpolated linearly from that entry
' (percentage 0) to this section (percentage 1). A ConcreteSection mirror is rebuilt by
' ParametrizationConcreteSection after construction, cloning, XML reads and unit changes, so code
' that edits the fields directly has to call it too. The 3D builders emit index arrays that point
' back into the previous section's vertices, so sections must be emitted in order, with buffer
' sizes set by adjustNumVertexes.
Imports System.Math
Imports System.Xml
Imports HelixPile.MOD_SteelBeams

''' <summary>
''' Holds one section's geometry: steelbeam carries the steel shape and its properties, while D,
''' HasConcrete and ConcreteId describe the circular fill and select its entry in the Concrete
''' table.
''' </summary>
Friend Class SteelVarSec
    Inherits ParentSection
    ''' <summary>
    ''' Fill diameter: area formulas use PI * D ^ 2 / 4, getD and getDside treat it as a lower bound
    ''' on the overall size when HasConcrete is set, and getSectionDescription reports it as the
    ''' grout diameter whenever it is above zero.
    ''' </summary>
    Public D As Single
    ''' <summary>
    ''' Index into Concrete for the fill material; CheckMaterialIndexes keeps it within the table's
    ''' upper bound, and it is copied into SectionConcreteSection.ConcMatIndex.
    ''' </summary>
    Public ConcreteId As Integer
    ''' <summary>
    ''' When False, the fill is left out of getA, getD, getDside, getPerimeter, getMass and
    ''' getExternalMaterial even if D is positive; the tapered branch of getAbearing and
    ''' getSectionDescription look only at the diameter.
    ''' </summary>
    Public HasConcrete As Boolean
    ''' <summary>
    ''' Mirror of this section as a ConcreteSection; ParametrizationConcreteSection replaces it with
    ''' a new object, so references obtained earlier from getConcreteSection keep the old one.
    ''' </summary>
    Friend SectionConcreteSection As MOD_ConcreteSections.ConcreteSection
    Friend DetailedSection As MOD_ConcreteDetailSection.ConcreteDetailedSection
    Friend DetailedSectionYY As MOD_ConcreteDetailSection.ConcreteDetailedSection
    Friend steelbeam As New SteelBeam
    ''' <summary>
    ''' Drawing helpers live as long as the section, and define reconfigures them on every
    ''' DrawSection or DrawSide call.
    ''' </summary>
    Public SectionGraphics As GraphicsSteel = New GraphicsSteel
    Public SideGraphics As GraphicsSteelSide = New GraphicsSteelSide
    ''' <summary>
    ''' Buffer sizes for the 3D builders. The defaults equal the hollow-square counts, and
    ''' adjustNumVertexes resets all five from steelbeam.Type. numVertex counts coordinates, three
    ''' per vertex, so 36 means 12 vertices.
    ''' </summary>
    Public numVertex As Integer = 36
    Public numIndices As Integer = 16
    Public numSideNdices As Integer = 32
    Public numWireIndices As Integer = 16
    Public numWireSideIndices As Integer = 16
    ''' <summary>
    ''' Name is set before ParametrizationConcreteSection because the mirror copies it. A new
    ''' section has no concrete, material 0 and D = 50, and its SectionConcreteSection is already
    ''' built when the constructor returns.
    ''' </summary>
    Public Sub New(ByVal name)
        MyBase.New()
        SectionType = 3
        Me.Name = name
        ConcreteId = 0
        D = 50
        ParametrizationConcreteSection()
    End Sub

    ''' <summary>
    ''' Clamps only from above, so after the Project3D.Concrete table shrinks, ConcreteId points at
    ''' the last entry rather than past the end.
    ''' </summary>
    Public Overrides Function CheckMaterialIndexes()
        ConcreteId = Min(ConcreteId, Project3D.Concrete.GetUpperBound(0))
    End Function
    ''' <summary>
    ''' Steel modulus; getA measures the concrete as steel-equivalent area against this value.
    ''' </summary>
    Public Overrides Function getE()
        getE = steelbeam.E
    End Function
    ''' <summary>
    ''' Second moment of area about the bending axis. The prismatic branch applies the axis-rotation
    ''' formula (Ixx+Iyy)/2 + (Ixx-Iyy)/2·cos(2θ): Rotation 0 gives Ixx, and Rotation 90 gives
    ''' cos(π) = -1 and so Iyy. The tapered branch ignores rotation and uses a circular ring with
    ''' the interpolated diameter and wall thickness.
    ''' </summary>
    Public Overrides Function getI(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Rotation is stored in degrees and converted to radians here; for example, 45 becomes
        ' π/4, and cos(π/2) = 0 gives the mean of Ixx and Iyy.
        Dim dr As Single = steelbeam.Rotation * 2 * PI / 360
        If isNonPrismatic Then
            ' Linear interpolation from the previous section to this one: previous D 0.6, this D
            ' 0.4 and percentage 0.25 give 0.25·(0.4−0.6)+0.6 = 0.55.
            Dim Do1 As Single = percentage * (steelbeam.D - NonHelicalSections(previousSectionId).getSteelSection.D) + NonHelicalSections(previousSectionId).getSteelSection.D
            Dim t As Single = (-NonHelicalSections(previousSectionId).getSteelSection.tp + steelbeam.tP) * percentage + NonHelicalSections(previousSectionId).getSteelSection.tp
            ' Outer disc minus inner disc of diameter Do1 − 2t, each π·d⁴/64.
            getI = PI * (Do1) ^ 4 / 64 - PI * (Do1 - 2 * t) ^ 4 / 64
        Else
            getI = (steelbeam.Ixx + steelbeam.Iyy) / 2 + ((steelbeam.Ixx - steelbeam.Iyy) / 2) * Cos(2 * dr)
        End If
    End Function
    ''' <summary>
    ''' Same as getI but about the perpendicular axis. The extra π/2 flips the cosine's sign, so
    ''' Rotation 0 gives Iyy and Rotation 90 gives Ixx. The tapered value equals getI's, since a
    ''' circular ring has equal moments about both axes.
    ''' </summary>
    Public Function getIz(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        Dim dr As Single = PI / 2 + steelbeam.Rotation * 2 * PI / 360
        If isNonPrismatic Then
            Dim Do1 As Single = percentage * (steelbeam.D - NonHelicalSections(previousSectionId).getSteelSection.D) + NonHelicalSections(previousSectionId).getSteelSection.D
            Dim t As Single = (-NonHelicalSections(previousSectionId).getSteelSection.tp + steelbeam.tP) * percentage + NonHelicalSections(previousSectionId).getSteelSection.tp
            getIz = PI * (Do1) ^ 4 / 64 - PI * (Do1 - 2 * t) ^ 4 / 64
        Else
            getIz = (steelbeam.Ixx + steelbeam.Iyy) / 2 + ((steelbeam.Ixx - steelbeam.Iyy) / 2) * Cos(2 * dr)
        End If
    End Function
    ''' <summary>
    ''' Axial area transformed to steel: the fill is added scaled by Concrete(ConcreteId).E over the
    ''' steel E. When the fill is at least as wide as the steel, only the part of the fill circle
    ''' not already counted as steel is added. A narrower positive fill adds its whole circle.
    ''' Without concrete, the result is the bare steel area.
    ''' </summary>
    Public Overrides Function getA(Optional ByVal Isplugged As Boolean = False, Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        Dim toR As Single = 0
        If isNonPrismatic Then
            Dim Do1 As Single = percentage * (steelbeam.D - NonHelicalSections(previousSectionId).getSteelSection.D) + NonHelicalSections(previousSectionId).getSteelSection.D
            Dim t As Single = (-NonHelicalSections(previousSectionId).getSteelSection.tp + steelbeam.tP) * percentage + NonHelicalSections(previousSectionId).getSteelSection.tp
            Dim D2 As Single = (-NonHelicalSections(previousSectionId).D + D) * percentage + NonHelicalSections(previousSectionId).D
            ' Zeroing D2 disables both concrete branches below, leaving only the interpolated
            ' steel ring.
            If HasConcrete = False Then D2 = 0
            toR = PI * (Do1) ^ 2 / 4 - PI * (Do1 - 2 * t) ^ 2 / 4
            If D2 >= Do1 Then
                ' Example: ring 0.01, fill circle π·0.5²/4 ≈ 0.19635 and Ec/Es = 0.15 give 0.01 +
                ' 0.15·(0.19635 − 0.01) ≈ 0.03795.
                toR = toR + Concrete(ConcreteId).E / steelbeam.E * (PI * D2 ^ 2 / 4 - toR)
            ElseIf D2 < Do1 And D2 > 0 Then
                toR = toR + Concrete(ConcreteId).E / steelbeam.E * (PI * D2 ^ 2 / 4)
            End If
        Else
            ' The prismatic branch starts from steelbeam.A rather than a ring formula, so it
            ' covers every steel Type; the width test compares with steelbeam.D only.
            toR = steelbeam.A
            If HasConcrete Then
                If D >= steelbeam.D Then
                    toR = toR + Concrete(ConcreteId).E / steelbeam.E * (PI * D ^ 2 / 4 - toR)
                ElseIf D < steelbeam.D And D > 0 Then
                    toR = toR + Concrete(ConcreteId).E / steelbeam.E * (PI * D ^ 2 / 4)
                End If
            End If
        End If
        Return toR
    End Function
    ''' <summary>
    ''' Gross area bearing at the tip. Plugging replaces the steel area with the area inside the
    ''' outer outline. A fill at least as wide as the steel replaces everything with the fill
    ''' circle. A narrower fill is added on top, except when plugged, where it already lies inside
    ''' the plug; Type 0 is exempt from that exception in the prismatic branch.
    ''' </summary>
    Public Overrides Function getAbearing(Optional ByVal Isplugged As Boolean = False, Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        Dim toR As Single
        If isNonPrismatic Then
            Dim Do1 As Single = percentage * (steelbeam.D - NonHelicalSections(previousSectionId).getSteelSection.D) + NonHelicalSections(previousSectionId).getSteelSection.D
            Dim t As Single = (-NonHelicalSections(previousSectionId).getSteelSection.tp + steelbeam.tP) * percentage + NonHelicalSections(previousSectionId).getSteelSection.tp
            Dim D2 As Single = (-NonHelicalSections(previousSectionId).D + D) * percentage + NonHelicalSections(previousSectionId).D
            toR = PI * (Do1) ^ 2 / 4 - PI * (Do1 - 2 * t) ^ 2 / 4
            ' A plugged tapered ring counts as the full disc of the interpolated outer diameter.
            If Isplugged Then toR = PI * (Do1) ^ 2 / 4
            If D2 >= Do1 Then
                toR = PI * D2 ^ 2 / 4
            ElseIf D2 < Do1 And D2 > 0 AndAlso Not Isplugged Then
                toR = toR + PI * D2 ^ 2 / 4
            End If
        Else
            toR = steelbeam.A
            ' Plug areas by Type: full circle for 1, D² for 2, the D × bf bounding rectangle for 0
            ' and 3, and for 10 the steel area plus (bf − tw)·(D − 2·tf). Example: plugged Type 1
            ' with D = 0.5 gives π·0.25/4 ≈ 0.19635, whatever the wall thickness.
            If Isplugged And steelbeam.Type = 1 Then toR = PI * steelbeam.D ^ 2 / 4
            If Isplugged And steelbeam.Type = 2 Then toR = steelbeam.D ^ 2
            If Isplugged And steelbeam.Type = 0 Then toR = steelbeam.D * steelbeam.bf
            If Isplugged And steelbeam.Type = 3 Then toR = steelbeam.D * steelbeam.bf
            If Isplugged And steelbeam.Type = 10 Then toR = toR + (steelbeam.bf - steelbeam.tw) * (steelbeam.D - steelbeam.tf * 2)
            If HasConcrete Then
                ' A fill wider than the steel overrides any plug area with its own circle.
                If D >= steelbeam.D Then
                    toR = PI * D ^ 2 / 4
                ElseIf D < steelbeam.D And D > 0 AndAlso (Not Isplugged Or steelbeam.Type = 0) Then
                    toR = toR + PI * D ^ 2 / 4
                End If
            End If
        End If
        Return toR
    End Function
    ''' <summary>
    ''' Zero with concrete or when not plugged; otherwise plug area minus steel area. Example:
    ''' plugged pipe D = 0.5 and A = 0.03 gives 0.19635 − 0.03 = 0.16635.
    ''' </summary>
    Public Overrides Function getAbearingSoil(Optional ByVal Isplugged As Boolean = False)
        'the area obtained is the section area of an eventual closure of a steel pipe
        If HasConcrete Then
            getAbearingSoil = 0
            Exit Function
        End If
        If Not Isplugged Then
            getAbearingSoil = 0
            Exit Function
        End If
        ' Starting from the steel area makes the final subtraction give zero for Types that none
        ' of the lines below handle.
        Dim totArea As Double = steelbeam.A
        If steelbeam.Type = 1 Then totArea = PI * steelbeam.D ^ 2 / 4
        If steelbeam.Type = 2 Then totArea = steelbeam.D ^ 2
        If steelbeam.Type = 0 Then totArea = steelbeam.D * steelbeam.bf
        If steelbeam.Type = 3 Then totArea = steelbeam.D * steelbeam.bf
        If steelbeam.Type = 10 Then totArea = totArea + (steelbeam.bf - steelbeam.tw) * (steelbeam.D - steelbeam.tf * 2)
        getAbearingSoil = totArea - steelbeam.A
    End Function
    ''' <summary>
    ''' Packs the stiffness properties into an ElasticSection, each multiplied by its scale factor,
    ''' with mass scaled by scaleA. In the tapered case every getter except getMass receives the
    ''' interpolation arguments, so the result describes the section at that fraction of the way
    ''' from the previous one. getMass takes none, so mass always comes from this section's own
    ''' values.
    ''' </summary>
    Public Overrides Function getElasticSection(ByVal id, ByVal scaleA, ByVal scaleX, ByVal scaleE, ByVal scaleI, Optional ByVal istapered = False, Optional ByRef previoussectionid = 0, Optional ByRef percentage = 1)

        Dim elsec As New ElasticSection
        If istapered Then
            elsec.inputElastic(id, scaleA * getA(False, percentage, previoussectionid, istapered), scaleE * getE, scaleI * getI(percentage, previoussectionid, istapered), scaleI * getIz(percentage, previoussectionid, istapered), scaleA * getMass(), scaleX * getD(percentage, previoussectionid, istapered), scaleX * getDside(percentage, previoussectionid, istapered))
        Else
            elsec.inputElastic(id, scaleA * getA(), scaleE * getE, scaleI * getI(), scaleI * getIz, scaleA * getMass(), scaleX * getD(), scaleX * getDside())
        End If
        getElasticSection = elsec
    End Function

    ''' <summary>
    ''' Returns 1 when concrete is present and its diameter exceeds the steel height measure (bf for
    ''' Type 0, D otherwise), meaning the concrete forms the outer surface; otherwise returns 0.
    ''' </summary>
    Public Overrides Function getExternalMaterial()
        If HasConcrete Then
            Dim ratioheight As Single = steelbeam.D
            If steelbeam.Type = 0 Then ratioheight = steelbeam.bf
            If D > ratioheight Then
                getExternalMaterial = 1
            Else
                getExternalMaterial = 0
            End If
        Else
            getExternalMaterial = 0
        End If

    End Function
    Public Function getTp()
        getTp = steelbeam.tP
    End Function

    ''' <summary>
    ''' Overall size along one axis. Tapered: the larger of the interpolated steel diameter and this
    ''' section's D, whether or not HasConcrete is set. Prismatic, for Types 0, 3 and 2: the rotated
    ''' width bf·|cos θ| + D·|sin θ|, so Rotation 0 gives bf and Rotation 90 gives D; other Types
    ''' use D. When present, concrete sets a minimum.
    ''' </summary>
    Public Overrides Function getD(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        If isNonPrismatic Then
            getD = Max(CSng(percentage * (steelbeam.D - NonHelicalSections(previousSectionId).getSteelSection.D) + NonHelicalSections(previousSectionId).getSteelSection.D), D)
        Else
            Dim SteelHeight As Single
            If steelbeam.Type = 0 Or steelbeam.Type = 3 Or steelbeam.Type = 2 Then
                ' Converted with π/180, the same factor as the 2π/360 used in getI.
                Dim angolo_trave As Single = steelbeam.Rotation * PI / 180
                SteelHeight = steelbeam.bf * Math.Abs(Cos(angolo_trave)) + steelbeam.D * Math.Abs(Sin(angolo_trave))
            Else
                SteelHeight = steelbeam.D
            End If
            If HasConcrete Then
                getD = Max(D, SteelHeight)
            Else
                getD = SteelHeight
            End If
        End If

    End Function
    ''' <summary>
    ''' Taper angle in degrees for a tapered Type 1 member: the arctangent of half the diameter
    ''' change over the converted length. Example: previous D 0.6, this D 0.4, Li 2 and ConvLD 1
    ''' give atan(0.1/2) ≈ 2.86°. The angle is positive when the previous section is wider. All
    ''' other cases return 0.
    ''' </summary>
    Public Overrides Function getOmega(Optional ByRef tampered = False, Optional ByRef previousSectionid = 0, Optional ByRef Li = 0)
        If steelbeam.Type = 1 And tampered Then
            getOmega = 180 / PI * Atan(((NonHelicalSections(previousSectionid).getSteelSection.D - steelbeam.D) / 2) / (GeneralInfo.ConvLD * Li))
        Else
            getOmega = 0
        End If
    End Function
    ''' <summary>
    ''' Size across the other axis: like getD, but with D and bf swapped in the rotation formula, so
    ''' Rotation 0 gives the steel D. The tapered branch returns only the interpolated steel
    ''' diameter, without concrete.
    ''' </summary>
    Public Overrides Function getDside(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        If isNonPrismatic Then
            getDside = CSng(percentage * (steelbeam.D - NonHelicalSections(previousSectionId).getSteelSection.D) + NonHelicalSections(previousSectionId).getSteelSection.D)

        Else
            Dim SteelHeight As Single
            If steelbeam.Type = 0 Or steelbeam.Type = 3 Or steelbeam.Type = 2 Then
                Dim angolo_trave As Single = steelbeam.Rotation * PI / 180
                SteelHeight = Math.Abs(Cos(angolo_trave)) * steelbeam.D + Math.Abs(Sin(angolo_trave)) * steelbeam.bf
            Else
                SteelHeight = steelbeam.D
            End If
            If HasConcrete Then
                getDside = Math.Max(D, SteelHeight)
            Else
                getDside = SteelHeight
            End If
        End If
    End Function
    ''' <summary>
    ''' Variant of getDside that takes the section list as an argument instead of reading
    ''' NonHelicalSections. The prismatic branch ignores rotation and uses steelbeam.D for every
    ''' Type, with the concrete diameter as a minimum.
    ''' </summary>
    Public Function getDsideWiz(ByRef nonhelicalsections As List(Of Object), Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        If isNonPrismatic Then
            getDsideWiz = CSng(percentage * (steelbeam.D - nonhelicalsections(previousSectionId).getSteelSection.D) + nonhelicalsections(previousSectionId).getSteelSection.D)

        Else
            Dim SteelHeight As Single
            If steelbeam.Type = 0 Then
                SteelHeight = steelbeam.D
            Else
                SteelHeight = steelbeam.D
            End If
            If HasConcrete Then
                getDsideWiz = Max(D, SteelHeight)
            Else
                getDsideWiz = SteelHeight
            End If
        End If
    End Function
    ''' <summary>
    ''' The larger of the concrete circumference π·D (zero without concrete) and the steel perimeter
    ''' from steelBeamPerimeter, so a fill narrower than the steel leaves the steel outline
    ''' governing.
    ''' </summary>
    Public Overrides Function getPerimeter(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        Dim perimeter As Single = PI * D
        If HasConcrete = False Then perimeter = 0
        perimeter = Max(perimeter, InterfaceAdditionalFunctions.steelBeamPerimeter(steelbeam))
        Return perimeter
    End Function
    ''' <summary>
    ''' Returns a cross-sectional area by getAbearing's rules. The prismatic branch delegates to it
    ''' directly. The tapered branch repeats the ring, plug and fill logic, but interpolates from
    ''' the previous entry's getD and getTp rather than from its steel section.
    ''' </summary>
    Public Function getVolume(ByVal isplugged As Boolean, Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        If isNonPrismatic Then
            Dim sectBM As SteelBeam = steelbeam
            Dim sectarea As Single = 0
            Dim Do1 As Single = percentage * (steelbeam.D - NonHelicalSections(previousSectionId).getD) + NonHelicalSections(previousSectionId).getD
            Dim t As Single = (-NonHelicalSections(previousSectionId).getTp + steelbeam.tP) * percentage + NonHelicalSections(previousSectionId).getTp
            Dim D2 As Single = (-NonHelicalSections(previousSectionId).D + D) * percentage + NonHelicalSections(previousSectionId).D
            sectarea = PI * (Do1) ^ 2 / 4 - PI * (Do1 - 2 * t) ^ 2 / 4
            If isplugged Then sectarea = PI * (Do1) ^ 2 / 4
            If D2 >= Do1 Then
                sectarea = PI * D2 ^ 2 / 4
            ElseIf D2 < Do1 And D2 > 0 AndAlso Not isplugged Then
                sectarea = sectarea + PI * D2 ^ 2 / 4
            End If
            getVolume = sectarea
        Else

            getVolume = getAbearing(isplugged)
        End If
    End Function
    ''' <summary>
    ''' The With initializer assigns fields after the constructor has already built
    ''' SectionConcreteSection from defaults, so the mirror is rebuilt here from the copied values.
    ''' </summary>
    Public Overrides Function cloneMe()
        Dim clone As New SteelVarSec(Me.Name) With {.SectionType = Me.SectionType, .D = Me.D, .ConcreteId = Me.ConcreteId, .HasConcrete = Me.HasConcrete, .steelbeam = Me.steelbeam}
        clone.ParametrizationConcreteSection()
        cloneMe = clone
    End Function
    ''' <summary>
    ''' define must run before inputDrawdata and rendering. The tapered case draws the interpolated
    ''' concrete diameter and the steel section interpolated at percentage.
    ''' </summary>
    Public Overrides Sub DrawSection(ByRef illustration As PictureBox, ByRef graphics As System.Drawing.Graphics, Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        SectionGraphics.define(illustration, illustration.BackColor, False, 0)

        If isNonPrismatic Then
            Dim totD As Single = NonHelicalSections(previousSectionId).D + (D - NonHelicalSections(previousSectionId).D) * percentage
            Dim BC As SteelBeam = getSteelSection(percentage, previousSectionId, True)
            SectionGraphics.inputDrawdata(totD, BC, HasConcrete)
        Else
            SectionGraphics.inputDrawdata(D, steelbeam, HasConcrete)
        End If

        SectionGraphics.rendering(graphics)

    End Sub
    ''' <summary>
    ''' Side view. A tapered member passes the previous section's steel and concrete diameter as the
    ''' other end; a prismatic one passes its own steelbeam for both ends and 0 for the second
    ''' diameter. Diameters are multiplied by ConvDX before drawing.
    ''' </summary>
    Public Overrides Sub DrawSide(ByRef illustration As PictureBox, ByRef graphics As System.Drawing.Graphics, ByRef mybuffer As Drawing.BufferedGraphics, ByVal Lall As Single, ByVal DL As Single, ByVal Li As Single, ByVal scaleX As Single, ByVal scaleY As Single, ByVal pointofAxis As Single, Optional ByVal isNonPrismatic As Boolean = False, Optional ByVal previousSectionId As Integer = 0)
        SideGraphics.define(illustration, illustration.BackColor, True, mybuffer)
        If isNonPrismatic Then
            SideGraphics.inputDrawdata(Lall, DL, Li, D * GeneralInfo.ConvDX, steelbeam, NonHelicalSections(previousSectionId).getSteelSection, pointofAxis, scaleX, scaleY, Project3D.GeneralInfo.ConvDX, isNonPrismatic, NonHelicalSections(previousSectionId).D * GeneralInfo.ConvDX)
        Else
            SideGraphics.inputDrawdata(Lall, DL, Li, D * GeneralInfo.ConvDX, steelbeam, steelbeam, pointofAxis, scaleX, scaleY, Project3D.GeneralInfo.ConvDX, False, 0)

        End If
        SideGraphics.draw()
    End Sub
    ''' <summary>
    ''' Writes one NonHelicalSection element with an ID attribute. Values go through VB's implicit
    ''' string conversion, and the steel shape becomes a nested SteelBeamSection element written by
    ''' SteelBeamToXML.
    ''' </summary>
    Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)
        x.WriteStartElement("NonHelicalSection")
        x.WriteAttributeString("ID", ID)
        x.WriteElementString("SectionType", SectionType)
        x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
        x.WriteElementString("Name", Name)
        x.WriteElementString("D", D)
        x.WriteElementString("ConcreteId", ConcreteId)
        x.WriteElementString("HasConcrete", HasConcrete)
        SteelBeamToXML(x, "Steel 1", steelbeam, "SteelBeamSection")

        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Reads child elements by name. SectionType, UnitSystem and unknown elements fall to Case
    ''' Else, and absent elements leave current values unchanged. Values convert implicitly from
    ''' InnerText, so a non-numeric D or ConcreteId, or a HasConcrete that is not a Boolean string,
    ''' raises a cast exception. The mirror is rebuilt at the end.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xL As System.Xml.XmlNode)
        For Each x As XmlNode In xL.ChildNodes
            Select Case x.LocalName

                Case "Name"
                    Name = (x.InnerText)
                Case "D"
                    D = x.InnerText
                Case "ConcreteId"
                    ConcreteId = x.InnerText
                Case "HasConcrete"
                    HasConcrete = x.InnerText

                Case "SteelBeamSection"
                    SteelBeamFromXML(x, "Steel 1", steelbeam)

                Case Else

            End Select
        Next
        ParametrizationConcreteSection()
    End Sub
    ''' <summary>
    ''' Rebuilds SectionConcreteSection from the current fields, with this steel shape as its single
    ''' steel beam. Clear runs before Add so the list holds exactly one entry, which
    ''' ParametrizationFromConcreteSection reads back as Item(0).
    ''' </summary>
    Public Sub ParametrizationConcreteSection()
        SectionConcreteSection = New ConcreteSection(1)
        With SectionConcreteSection
            .Name = Name
            .Type = 9
            .ConcMatIndex = ConcreteId
            .H = D
            .HasSteelBeams = True
            .SteelSecHasConc = HasConcrete
            .SteelBMS.Clear()
            Dim sb As New PositionedSteelBeam
            sb.BM = steelbeam
            .SteelBMS.Add(sb)
        End With
    End Sub

    ''' <summary>
    ''' Inverse of ParametrizationConcreteSection: copies the name, diameter, fill flag, material
    ''' index and first steel beam from concretesection. SetFcFy is applied to
    ''' SectionConcreteSection, the mirror this object holds, and the mirror is not rebuilt here.
    ''' </summary>
    Friend Sub ParametrizationFromConcreteSection(ByRef concretesection As MOD_ConcreteSections.ConcreteSection)
        Name = concretesection.Name
        D = concretesection.H
        HasConcrete = concretesection.SteelSecHasConc
        ConcreteId = concretesection.ConcMatIndex
        steelbeam = concretesection.SteelBMS.Item(0).BM
        SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)

        ' A zero modulus is replaced by the first steel material's modulus, so getA's Concrete E /
        ' steel E ratio has a nonzero divisor whenever Steel(0).E is set.
        If steelbeam.E = 0 Then steelbeam.E = Steel(0).E
    End Sub
    ''' <summary>
    ''' Late-bound setter used by the wizard. The Object arguments convert on assignment, and the
    ''' mirror is not rebuilt, so a caller needing getConcreteSection to match must call
    ''' ParametrizationConcreteSection afterwards.
    ''' </summary>
    Friend Sub WizardInput(ByVal H As Object, ByVal ConcMatindex As Object, ByVal BM As Object, ByVal HasConcB As Object)
        D = H
        ConcreteId = ConcMatindex
        HasConcrete = HasConcB
        steelbeam = BM
        If steelbeam.E = 0 Then steelbeam.E = Steel(0).E
    End Sub
    ''' <summary>
    ''' Tapered: copies the mirror into a new ConcreteSection and rescales it by percentage, leaving
    ''' the stored mirror untouched. Otherwise returns the stored object itself, which callers then
    ''' share.
    ''' </summary>
    Public Function getConcreteSection(Optional ByVal istappered As Object = False, Optional ByVal percentage As Object = 1)
        If istappered Then
            Dim auxSection As New ConcreteSection(1)
            SectionConcreteSection.Copy(auxSection)
            auxSection = auxSection.RescaleSection(percentage, False)
            getConcreteSection = auxSection
        Else
            getConcreteSection = SectionConcreteSection
        End If
    End Function
    ''' <summary>
    ''' Steel shape at an intermediate point: a pipe whose diameter and wall thickness are Dprev −
    ''' p·(Dprev − D); for example, Dprev 0.6, D 0.4 and p 0.5 give 0.5. Any percentage other than 1
    ''' takes this branch even when isNonPrismatic is False, reading
    ''' NonHelicalSections(previousSectionId), entry 0 by default. The branch builds a pipe through
    ''' CalculateSteelbeamPipe whatever this section's Type.
    ''' </summary>
    Public Function getSteelSection(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)

        If isNonPrismatic Or percentage <> 1 Then
            Dim auxsteel As SteelBeam = steelbeam
            CalculateSteelbeamPipe(auxsteel, (-percentage) * (NonHelicalSections(previousSectionId).getSteelSection.D - steelbeam.D) + NonHelicalSections(previousSectionId).getSteelSection.D, (-percentage) * (NonHelicalSections(previousSectionId).getSteelSection.tp - steelbeam.tP) + NonHelicalSections(previousSectionId).getSteelSection.tp)

            getSteelSection = auxsteel
        Else
            getSteelSection = steelbeam
        End If
    End Function
    ''' <summary>
    ''' True only when concrete is present and wider than the steel: for Type 0 it must exceed both
    ''' D and bf, for other Types only D. Equal sizes count as not internal.
    ''' </summary>
    Public Function isInternal()
        If HasConcrete Then
            If steelbeam.Type = 0 Then
                If D > steelbeam.D And D > steelbeam.bf Then
                    isInternal = True
                Else
                    isInternal = False
                End If
            Else
                If D > steelbeam.D Then
                    isInternal = True
                Else
                    isInternal = False
                End If
            End If
        Else
            isInternal = False
        End If
    End Function
    ''' <summary>
    ''' Converts the steel shape via ModifyUnits_SteelBeam and scales D by U.Dx, then rebuilds the
    ''' mirror so it holds the converted values.
    ''' </summary>
    Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
        ModifyUnits_SteelBeam(steelbeam, U, DoRound)
        D *= U.Dx
        ParametrizationConcreteSection()
    End Sub
    Public Function getSteelBeamType()
        Return steelbeam.Type
    End Function
    Public Function getSteelbeam() As SteelBeam
        getSteelbeam = steelbeam
    End Function
    ''' <summary>
    ''' Returns one cell of a two-column summary chosen by Type: 0 and 2 give headers, 1 gives the
    ''' shape name, 3 gives the dimensions, and any other value gives an empty string. Shapes other
    ''' than steel Types 0 and 2 are labelled as pipes, and istampered switches to two-end text
    ''' using the D2 and Tp2 passed in.
    ''' </summary>
    Public Function quickSummary(ByVal Type As Integer, Optional ByVal istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0)
        Dim temp As String = ""
        If Type = 0 Then
            temp = " Section "
        ElseIf Type = 1 Then
            If steelbeam.Type = 0 Then
                temp = " Steel I beam"
            ElseIf steelbeam.Type = 2 Then
                temp = " Steel Hollow Square"
            Else
                If istampered Then
                    temp = " Tampered Steel Pipe"
                Else
                    temp = " Steel Pipe"
                End If
            End If

        ElseIf Type = 2 Then
            temp = "Section Dimensions"
        ElseIf Type = 3 Then
            If steelbeam.Type = 0 Then
                temp = "H=" & steelbeam.D & GeneralInfo.UnitD & ", bf=" & steelbeam.bf & GeneralInfo.UnitD & ",tf=" & steelbeam.tf & GeneralInfo.UnitD & ",tw=" & steelbeam.tw & GeneralInfo.UnitD
            ElseIf steelbeam.Type = 2 Then
                temp = "D=" & steelbeam.D & GeneralInfo.UnitD & ", tp=" & steelbeam.tP & GeneralInfo.UnitD
            Else
                If istampered Then
                    temp = "Dp1=" & steelbeam.D & GeneralInfo.UnitD & ", tp1=" & steelbeam.tP & GeneralInfo.UnitD & "Dp2=" & D2 & GeneralInfo.UnitD & ", tp2=" & Tp2 & GeneralInfo.UnitD
                Else
                    temp = "Dp=" & steelbeam.D & GeneralInfo.UnitD & ", tp=" & steelbeam.tP & GeneralInfo.UnitD
                End If
            End If
        End If
        quickSummary = temp
    End Function
    ''' <summary>
    ''' Builds a 3×2 string table: row 0 holds the shape, row 1 the dimensions, row 2 the concrete
    ''' diameter, each with the same text rules as quickSummary. Row 2 tests D &gt; 0 rather than
    ''' HasConcrete.
    ''' </summary>
    Public Overrides Function getSectionDescription(Optional ByVal istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0)
        Dim ToR(2, 1) As String
        ToR(0, 0) = " Section Shape"
        If steelbeam.Type = 0 Then
            ToR(0, 1) = " Steel I beam section"
            ToR(1, 0) = "Section Dimensions"
            ToR(1, 1) = "H=" & steelbeam.D & GeneralInfo.UnitD & ", bf=" & steelbeam.bf & GeneralInfo.UnitD & ",tf=" & steelbeam.tf & GeneralInfo.UnitD & ",tw=" & steelbeam.tw & GeneralInfo.UnitD
        ElseIf steelbeam.Type = 2 Then
            ToR(0, 1) = " Steel Hollow Square section"
            ToR(1, 0) = "Section Dimensions"
            ToR(1, 1) = "D=" & steelbeam.D & GeneralInfo.UnitD & ", tp=" & steelbeam.tP & GeneralInfo.UnitD
        Else
            If istampered Then
                ToR(0, 1) = " Tampered Steel Pipe Section"
                ToR(1, 0) = "Section Dimensions"
                ToR(1, 1) = "Dp1=" & steelbeam.D & GeneralInfo.UnitD & ", tp1=" & steelbeam.tP & GeneralInfo.UnitD & "Dp2=" & D2 & GeneralInfo.UnitD & ", tp2=" & Tp2 & GeneralInfo.UnitD
            Else
                ToR(0, 1) = " Steel Pipe Section"
                ToR(1, 0) = "Section Dimensions"
                ToR(1, 1) = "Dp=" & steelbeam.D & GeneralInfo.UnitD & ", tp=" & steelbeam.tP & GeneralInfo.UnitD
            End If
        End If
        ToR(2, 0) = "Section Grouting"

        If D > 0 Then
            ToR(2, 1) = "Dgrout=" & D & GeneralInfo.UnitD
        Else
            ToR(2, 1) = "No grouting"
        End If
        Return ToR
    End Function
    ''' <summary>
    ''' Picks the 3D builder by Type and converts every dimension with ConvDX; the pipe builder
    ''' receives the inner diameter D − 2·tP. The chosen builder's array lengths match the counts
    ''' adjustNumVertexes sets for the same Type.
    ''' </summary>
    Public Function DrawSection3D(ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional ByVal color = 0)
        If steelbeam.Type = 0 Then
            Return DrawSection3Dbeam(steelbeam.bf * GeneralInfo.ConvDX, steelbeam.D * GeneralInfo.ConvDX, steelbeam.tf * GeneralInfo.ConvDX, steelbeam.tw * GeneralInfo.ConvDX, xc, yc, zc, vertexId, connectWithPrevious, thetax, thetay, thetaz, wireOffset, color)
        ElseIf steelbeam.Type = 2 Then
            Return DrawSection3Dhs(steelbeam.D * GeneralInfo.ConvDX, steelbeam.tP * GeneralInfo.ConvDX, xc, yc, zc, vertexId, connectWithPrevious, thetax, thetay, thetaz, wireOffset, color)
        Else
            Return DrawSection3DPipe(steelbeam.D * GeneralInfo.ConvDX, (steelbeam.D - 2 * steelbeam.tP) * GeneralInfo.ConvDX, xc, yc, zc, vertexId, connectWithPrevious, thetax, thetay, thetaz, wireOffset, color)
        End If
    End Function

    Public Sub adjustNumVertexes()
        If steelbeam.Type = 0 Then
            numVertex = 36
            numIndices = 12
            numSideNdices = 48
            numWireIndices = 24
            numWireSideIndices = 24
        ElseIf steelbeam.Type = 2 Then
            numVertex = 36
            numIndices = 16
            numSideNdices = 32
            numWireIndices = 16
            numWireSideIndices = 16
        Else
            numVertex = 192
            numIndices = 128
            numSideNdices = 256
            numWireIndices = 128
            numWireSideIndices = 64
        End If
    End Sub
    ''' <summary>
    ''' Assembles the pipe mesh. Side indices reference the previous section's vertices, so they are
    ''' built only when connectWithPrevious is set, and the first section in a chain leaves them
    ''' empty.
    ''' </summary>
    Public Function DrawSection3DPipe(ByVal D, ByVal D0, ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional ByVal color = 0)

        Dim sec3Dp As New SectionGraphicsStorage
        sec3Dp.Sectionvertices = SectionVerticesPipe(D, D0, xc, yc, zc, thetax, thetay, thetaz)
        sec3Dp.Wirevertices = SectionWireVerticesPipe(D, D0, xc, yc, zc, thetax, thetay, thetaz, wireOffset)
        sec3Dp.Sectionindices = SectionIndicesPipe(vertexId)
        sec3Dp.Sectioncolors = SectionColorsPipe(color)
        sec3Dp.Wireindices = WireIndicesPipe(vertexId)
        sec3Dp.Wirecolors = WireColorsPipe()
        If connectWithPrevious Then
            sec3Dp.SideIndices = SideIndicesPipe(vertexId)
            sec3Dp.WireSideIndices = WireSideIndicesPipe(vertexId)
        End If
        sec3Dp.renderingstyle = 0
        Return sec3Dp
    End Function
    ''' <summary>
    ''' Places 32 points on the outer circle at angles j·2π/32 for j = 1..32, then 32 on the inner
    ''' circle starting at array offset 96, all at height zc; j = 32 lands on 2π, the same position
    ''' as angle 0. Every point is then rotated about the centre.
    ''' </summary>
    Public Function SectionVerticesPipe(ByVal D, ByVal D0, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        Dim toR(191) As Single
        For j = 1 To 32
            toR(3 * (j - 1)) = xc + D / 2 * Cos(j / 32 * 2 * PI)
            toR(3 * (j - 1) + 1) = yc + D / 2 * Sin(j / 32 * 2 * PI)
            toR(3 * (j - 1) + 2) = zc
        Next
        For j = 1 To 32
            toR(3 * (j - 1) + 96) = xc + D0 / 2 * Cos(j / 32 * 2 * PI)
            toR(3 * (j - 1) + 1 + 96) = yc + D0 / 2 * Sin(j / 32 * 2 * PI)
            toR(3 * (j - 1) + 2 + 96) = zc
        Next
        ' 192 / 3 = 64 points; the loop passes each x, y, z triple to rotatePoint, which updates
        ' it in place.
        Dim mysize As Double = toR.Count / 3
        Dim i As Double = 1
        Do While i <= mysize
            rotatePoint(toR(3 * (i - 1)), toR(3 * (i - 1) + 1), toR(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
            i = i + 1
        Loop
        SectionVerticesPipe = toR
    End Function
    ''' <summary>
    ''' Face quads between the rings, with inner vertices numbered 32 above outer ones. Segment j
    ''' uses outer j, outer j+1, inner j+1 and inner j. The last quad, k = 31, closes the ring by
    ''' reusing vertex 0 and vertex 32.
    ''' </summary>
    Public Function SectionIndicesPipe(ByVal vertexId)
        Dim toR(127) As Integer
        For j = 0 To 30
            toR(4 * j) = vertexId + j
            toR(4 * j + 1) = vertexId + j + 1
            toR(4 * j + 2) = vertexId + 32 + j + 1
            toR(4 * j + 3) = vertexId + 32 + j
        Next
        Dim k As Integer = 31
        toR(4 * k) = vertexId + k
        toR(4 * k + 1) = vertexId

        toR(4 * k + 2) = vertexId + 32
        toR(4 * k + 3) = vertexId + 32 + k
        SectionIndicesPipe = toR
    End Function
    ''' <summary>
    ''' Per-vertex RGB triples with equal channels, so each vertex is a grey shade that varies with
    ''' the index, giving a gradient across the face. color 0 selects the sine variant; any other
    ''' value selects the cosine variant.
    ''' </summary>
    Public Function SectionColorsPipe(ByVal color)
        Dim toR(191) As Single
        If color = 0 Then
            For j = 1 To 32
                toR(3 * j - 3) = 105 / 255 + Math.Sin(j * PI / 33) * 0.1
                toR(3 * j - 2) = 105 / 255 + Math.Sin(j * PI / 33) * 0.1
                toR(3 * j - 1) = 105 / 255 + Math.Sin(j * PI / 33) * 0.1
            Next
            For j = 1 To 32
                toR(3 * j - 3 + 96) = 105 / 255 + Math.Sin(j * PI / 33) * 0.1
                toR(3 * j - 2 + 96) = 105 / 255 + Math.Sin(j * PI / 33) * 0.1
                toR(3 * j - 1 + 96) = 105 / 255 + Math.Sin(j * PI / 33) * 0.1
            Next
        Else
            For j = 1 To 32
                toR(3 * j - 3) = 0.7 - Math.Cos(j * 2 * PI / 33) * 0.15
                toR(3 * j - 2) = 0.7 - Math.Cos(j * 2 * PI / 33) * 0.15
                toR(3 * j - 1) = 0.7 - Math.Cos(j * 2 * PI / 33) * 0.15
            Next
            For j = 1 To 32
                toR(3 * j - 3 + 96) = 0.7 - Math.Cos(j * 2 * PI / 33) * 0.15
                toR(3 * j - 2 + 96) = 0.7 - Math.Cos(j * 2 * PI / 33) * 0.15
                toR(3 * j - 1 + 96) = 0.7 - Math.Cos(j * 2 * PI / 33) * 0.15
            Next
        End If
        SectionColorsPipe = toR
    End Function
    ''' <summary>
    ''' Joins this section to the previous one, whose 64 vertices sit immediately before vertexId
    ''' (basis = 64). Each segment gives an outer-wall quad and an inner-wall quad; for example,
    ''' vertexId 64 and j 0 give the outer quad 64, 65, 1, 0. The last segment wraps to the first
    ''' vertex of each ring.
    ''' </summary>
    Public Function SideIndicesPipe(ByVal vertexId)
        Dim toR(255) As Integer
        Dim basis As Integer = 64
        For j = 0 To 30
            toR(8 * j) = vertexId + j
            toR(8 * j + 1) = vertexId + j + 1
            toR(8 * j + 2) = vertexId + j + 1 - basis
            toR(8 * j + 3) = vertexId + j - basis
            toR(8 * j + 4) = vertexId + 32 + j
            toR(8 * j + 5) = vertexId + 32 + j + 1
            toR(8 * j + 6) = vertexId + 32 + j + 1 - basis
            toR(8 * j + 7) = vertexId + 32 + j - basis
        Next
        Dim k As Integer = 31
        toR(8 * k) = vertexId + k
        toR(8 * k + 1) = vertexId
        toR(8 * k + 2) = vertexId - basis
        toR(8 * k + 3) = vertexId + k - basis
        toR(8 * k + 4) = vertexId + 32 + k
        toR(8 * k + 5) = vertexId + 32
        toR(8 * k + 6) = vertexId + 32 - basis
        toR(8 * k + 7) = vertexId + 32 + k - basis
        SideIndicesPipe = toR
    End Function
    ''' <summary>
    ''' Same ring layout and rotation as SectionVerticesPipe, returned as a separate array for the
    ''' wireframe buffer.
    ''' </summary>
    Public Function SectionWireVerticesPipe(ByVal D, ByVal d0, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal offset)
        Dim toR(191) As Single
        For j = 1 To 32
            toR(3 * (j - 1)) = xc + D / 2 * Cos(j / 32 * 2 * PI)
            toR(3 * (j - 1) + 1) = yc + D / 2 * Sin(j / 32 * 2 * PI)
            toR(3 * (j - 1) + 2) = zc
        Next
        For j = 1 To 32
            toR(3 * (j - 1) + 96) = xc + d0 / 2 * Cos(j / 32 * 2 * PI)
            toR(3 * (j - 1) + 1 + 96) = yc + d0 / 2 * Sin(j / 32 * 2 * PI)
            toR(3 * (j - 1) + 2 + 96) = zc
        Next
        Dim mysize As Double = toR.Count / 3
        Dim i As Double = 1
        Do While i <= mysize
            rotatePoint(toR(3 * (i - 1)), toR(3 * (i - 1) + 1), toR(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
            i = i + 1
        Loop
        SectionWireVerticesPipe = toR
    End Function
    ''' <summary>
    ''' Line pairs for the wireframe: per segment, an outer edge j→j+1 and an inner edge j→j+1
    ''' (inner ring offset 32), four indices each. k = 31 closes both rings back to their first
    ''' vertex.
    ''' </summary>
    Public Function WireIndicesPipe(ByVal vertexId)
        Dim toR(127) As Integer
        For j = 0 To 30
            toR(4 * j) = vertexId + j
            toR(4 * j + 1) = vertexId + j + 1
            toR(4 * j + 2) = vertexId + 32 + j
            toR(4 * j + 3) = vertexId + 32 + j + 1
        Next
        Dim k As Integer = 31
        toR(4 * k) = vertexId + k
        toR(4 * k + 1) = vertexId

        toR(4 * k + 2) = vertexId + 32 + k
        toR(4 * k + 3) = vertexId + 32
        WireIndicesPipe = toR
    End Function
    ''' <summary>
    ''' 192 zeros, one RGB triple per wire vertex, so the lines are black.
    ''' </summary>
    Public Function WireColorsPipe()
        Dim toR(191) As Single
        WireColorsPipe = toR
    End Function
    ''' <summary>
    ''' Pairs consecutive outer-ring vertices into 32 line segments, the last joining vertex 0 and
    ''' vertex 31; every index stays within this section's outer ring.
    ''' </summary>
    Public Function WireSideIndicesPipe(ByVal vertexId)
        Dim toR(63) As Integer
        For j = 1 To 31
            toR(2 * (j - 1)) = vertexId + (j - 1)
            toR(2 * (j - 1) + 1) = vertexId + j
        Next
        toR(62) = vertexId + 0
        toR(63) = vertexId + 31
        WireSideIndicesPipe = toR
    End Function
    ''' <summary>
    ''' Square hollow section: one outer size B for both sides and one wall thickness th for both
    ''' walls; faces and wires share the same vertex layout.
    ''' </summary>
    Public Function DrawSection3Dhs(ByVal B, ByVal th, ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional ByVal color = 0)

        Dim sec3Dhs As New SectionGraphicsStorage
        sec3Dhs.Sectionvertices = SectionVerticesHS(xc, yc, zc, B, B, th, th, thetax, thetay, thetaz)
        sec3Dhs.Wirevertices = SectionVerticesHS(xc, yc, zc, B, B, th, th, thetax, thetay, thetaz)
        sec3Dhs.Sectionindices = SectionIndicesHS(vertexId)
        sec3Dhs.Sectioncolors = SectionColorsHS(color)
        sec3Dhs.Wireindices = WireIndicesHS(vertexId)
        sec3Dhs.Wirecolors = WireColorsHS()
        If connectWithPrevious Then
            sec3Dhs.SideIndices = SideIndicesHS(vertexId)
            sec3Dhs.WireSideIndices = WireSideIndicesHS(vertexId)
        End If
        sec3Dhs.renderingstyle = 0
        Return sec3Dhs
    End Function
    ''' <summary>
    ''' 12 vertices in four rows: 0–1 are the outer bottom corners, 2–5 lie one wall in from the
    ''' bottom, 6–9 one wall in from the top, and 10–11 are the outer top corners. In rows 2–5 and
    ''' 6–9, the middle two points are the inner corners. x extents use By and y extents use Bx, and
    ''' every vertex is then rotated about the centre.
    ''' </summary>
    Public Function SectionVerticesHS(ByVal xc, ByVal yc, ByVal zc, ByVal Bx, ByVal By, ByVal tx, ByVal ty, Optional ByVal thetax = 0, Optional ByVal thetay = 0, Optional ByVal thetaz = 0)
        Dim toR() As Single = {xc - By / 2, yc - Bx / 2, zc, xc + By / 2, yc - Bx / 2, zc, xc - By / 2, yc - Bx / 2 + tx, zc, xc - By / 2 + ty, yc - Bx / 2 + tx, zc, xc + By / 2 - ty, yc - Bx / 2 + tx, zc, xc + By / 2, yc - Bx / 2 + tx, zc, xc - By / 2, yc + Bx / 2 - tx, zc, xc - By / 2 + ty, yc + Bx / 2 - tx, zc, xc + By / 2 - ty, yc + Bx / 2 - tx, zc, xc + By / 2, yc + Bx / 2 - ty, zc, xc - By / 2, yc + Bx / 2, zc, xc + By / 2, yc + Bx / 2, zc}
        Dim mysize As Double = toR.Count / 3
        Dim i As Double = 1
        Do While i <= mysize
            rotatePoint(toR(3 * (i - 1)), toR(3 * (i - 1) + 1), toR(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
            i = i + 1
        Loop
        SectionVerticesHS = toR

    End Function
    ''' <summary>
    ''' Four quads: bottom band 0,1,5,2; top band 6,9,11,10; left wall 2,3,7,6; right wall 4,5,9,8.
    ''' </summary>
    Public Function SectionIndicesHS(ByVal vertexId)
        Dim toR() As Integer = {vertexId + 0, vertexId + 1, vertexId + 5, vertexId + 2, vertexId + 6, vertexId + 9, vertexId + 11, vertexId + 10, vertexId + 2, vertexId + 3, vertexId + 7, vertexId + 6, vertexId + 4, vertexId + 5, vertexId + 9, vertexId + 8}

        SectionIndicesHS = toR
    End Function
    ''' <summary>
    ''' Twelve RGB triples with equal channels, grey shades that vary with the vertex index.
    ''' </summary>
    Public Function SectionColorsHS(ByVal color)
        Dim toR(35) As Single
        If color = 0 Then
            For j = 1 To 12
                toR(3 * j - 3) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
                toR(3 * j - 2) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
                toR(3 * j - 1) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
            Next
        Else
            For j = 1 To 12
                toR(3 * j - 3) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
                toR(3 * j - 2) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
                toR(3 * j - 1) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
            Next
        End If
        SectionColorsHS = toR
    End Function
    ''' <summary>
    ''' Eight quads joined to the previous section, 12 vertices back: four on the outer faces along
    ''' edges 0–1, 0–10, 1–11 and 10–11, and four on the inner faces along 3–4, 7–8, 3–7 and 4–8.
    ''' </summary>
    Public Function SideIndicesHS(ByVal vertexId)
        Dim basis As Integer = 12
        Dim toR() As Integer = {vertexId, vertexId + 1, vertexId + 1 - basis, vertexId - basis, vertexId, vertexId + 10, vertexId + 10 - basis, vertexId - basis, vertexId + 1, vertexId + 11, vertexId + 11 - basis, vertexId + 1 - basis, vertexId + 10, vertexId + 11, vertexId + 11 - basis, vertexId + 10 - basis, vertexId + 3, vertexId + 4, vertexId + 4 - basis, vertexId + 3 - basis, vertexId + 7, vertexId + 8, vertexId + 8 - basis, vertexId + 7 - basis, vertexId + 3, vertexId + 7, vertexId + 7 - basis, vertexId + 3 - basis, vertexId + 4, vertexId + 8, vertexId + 8 - basis, vertexId + 4 - basis}
        SideIndicesHS = toR
    End Function
    ''' <summary>
    ''' Eight wire segments: the outer rectangle 0–1, 0–10, 1–11, 10–11 and the inner rectangle 3–4,
    ''' 3–7, 4–8, 7–8.
    ''' </summary>
    Public Function WireIndicesHS(ByVal vertexId)
        Dim toR() As Integer = {vertexId + 0, vertexId + 1, vertexId + 0, vertexId + 10, vertexId + 1, vertexId + 11, vertexId + 10, vertexId + 11, vertexId + 3, vertexId + 4, vertexId + 3, vertexId + 7, vertexId + 4, vertexId + 8, vertexId + 7, vertexId + 8}
        WireIndicesHS = toR
    End Function
    ''' <summary>
    ''' Twelve zero RGB triples, black wire vertices.
    ''' </summary>
    Public Function WireColorsHS()

        Dim toR(35) As Single
        For j = 1 To 12
            toR(3 * j - 3) = 0
            toR(3 * j - 2) = 0
            toR(3 * j - 1) = 0
        Next
        WireColorsHS = toR
    End Function
    ''' <summary>
    ''' Eight longitudinal lines, each from a corner of this section to the same corner 12 vertices
    ''' earlier in the previous section.
    ''' </summary>
    Public Function WireSideIndicesHS(ByVal vertexId)
        Dim basis As Integer = 12
        Dim toR() As Integer = {vertexId, vertexId - basis, vertexId + 1, vertexId + 1 - basis, vertexId + 10, vertexId + 10 - basis, vertexId + 11, vertexId + 11 - basis, vertexId + 3, vertexId + 3 - basis, vertexId + 4, vertexId + 4 - basis, vertexId + 7, vertexId + 7 - basis, vertexId + 8, vertexId + 8 - basis}
        WireSideIndicesHS = toR
    End Function
    ''' <summary>
    ''' I-beam variant: flange width Bf runs along x and depth D along y before rotation, and faces
    ''' and wires share the same 12 vertices.
    ''' </summary>
    Public Function DrawSection3Dbeam(ByVal Bf, ByVal D, ByVal tf, ByVal tw, ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional ByVal color = 0)

        Dim sec3Db As New SectionGraphicsStorage
        sec3Db.Sectionvertices = SectionVerticesbeam(xc, yc, zc, Bf, D, tf, tw, thetax, thetay, thetaz)
        sec3Db.Wirevertices = SectionVerticesbeam(xc, yc, zc, Bf, D, tf, tw, thetax, thetay, thetaz)
        sec3Db.Sectionindices = SectionIndicesbeam(vertexId)
        sec3Db.Sectioncolors = SectionColorsbeam(color)
        sec3Db.Wireindices = WireIndicesbeam(vertexId)
        sec3Db.Wirecolors = WireColorsbeam()
        If connectWithPrevious Then
            sec3Db.SideIndices = SideIndicesbeam(vertexId)
            sec3Db.WireSideIndices = WireSideIndicesbeam(vertexId)
        End If
        sec3Db.renderingstyle = 0
        Return sec3Db

    End Function
    Public Function SectionVerticesbeam(ByVal xc, ByVal yc, ByVal zc, ByVal Bf, ByVal D, ByVal tf, ByVal tw, Optional ByVal thetax = 0, Optional ByVal thetay = 0, Optional ByVal thetaz = 0)
        Dim toR() As Single = {xc - Bf / 2, yc - D / 2, zc, xc + Bf / 2, yc - D / 2, zc, xc + Bf / 2, yc - D / 2 + tf, zc, xc + tw / 2, yc - D / 2 + tf, zc, xc + tw / 2, yc + D / 2 - tf, zc, xc + Bf / 2, yc + D / 2 - tf, zc, xc + Bf / 2, yc + D / 2, zc, xc - Bf / 2, yc + D / 2, zc, xc - Bf / 2, yc + D / 2 - tf, zc, xc - tw / 2, yc + D / 2 - tf, zc, xc - tw / 2, yc + -D / 2 + tf, zc, xc - Bf / 2, yc + -D / 2 + tf, zc}
        Dim mysize As Double = toR.Count / 3
        Dim i As Double = 1
        Do While i <= mysize
            rotatePoint(toR(3 * (i - 1)), toR(3 * (i - 1) + 1), toR(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
            i = i + 1
        Loop
        SectionVerticesbeam = toR

    End Function
    ''' <summary>
    ''' Three quads: bottom flange 0,1,2,11; web 10,3,4,9; top flange 8,5,6,7.
    ''' </summary>
    Public Function SectionIndicesbeam(ByVal vertexId)
        Dim toR() As Integer = {vertexId + 0, vertexId + 1, vertexId + 2, vertexId + 11, vertexId + 10, vertexId + 3, vertexId + 4, vertexId + 9, vertexId + 8, vertexId + 5, vertexId + 6, vertexId + 7}
        SectionIndicesbeam = toR
    End Function
    ''' <summary>
    ''' Twelve grey RGB triples that vary with the vertex index, as for the other shapes.
    ''' </summary>
    Public Function SectionColorsbeam(ByVal color)
        Dim toR(35) As Single
        If color = 0 Then
            For j = 1 To 12
                toR(3 * j - 3) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
                toR(3 * j - 2) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
                toR(3 * j - 1) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
            Next
        Else
            For j = 1 To 12
                toR(3 * j - 3) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
                toR(3 * j - 2) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
                toR(3 * j - 1) = 105 / 255 + Math.Sin(j * PI / 12) * 0.1
            Next
        End If
        SectionColorsbeam = toR
    End Function
    ''' <summary>
    ''' Twelve quads, one per outline edge i→i+1 with 11→0 last, each joined to the same edge 12
    ''' vertices back in the previous section.
    ''' </summary>
    Public Function SideIndicesbeam(ByVal vertexId)
        Dim basis As Integer = 12
        Dim toR() As Integer = {vertexId, vertexId + 1, vertexId + 1 - basis, vertexId - basis, vertexId + 1, vertexId + 2, vertexId + 2 - basis, vertexId + 1 - basis, vertexId + 2, vertexId + 3, vertexId + 3 - basis, vertexId + 2 - basis, vertexId + 3, vertexId + 4, vertexId + 4 - basis, vertexId + 3 - basis, vertexId + 4, vertexId + 5, vertexId + 5 - basis, vertexId + 4 - basis, vertexId + 5, vertexId + 6, vertexId + 6 - basis, vertexId + 5 - basis, vertexId + 6, vertexId + 7, vertexId + 7 - basis, vertexId + 6 - basis, vertexId + 7, vertexId + 8, vertexId + 8 - basis, vertexId + 7 - basis, vertexId + 8, vertexId + 9, vertexId + 9 - basis, vertexId + 8 - basis, vertexId + 9, vertexId + 10, vertexId + 10 - basis, vertexId + 9 - basis, vertexId + 10, vertexId + 11, vertexId + 11 - basis, vertexId + 10 - basis, vertexId + 11, vertexId, vertexId - basis, vertexId + 11 - basis}
        SideIndicesbeam = toR
    End Function
    ''' <summary>
    ''' The outline as 12 line segments, closing with 11→0.
    ''' </summary>
    Public Function WireIndicesbeam(ByVal vertexId)
        Dim toR() As Integer = {vertexId + 0, vertexId + 1, vertexId + 1, vertexId + 2, vertexId + 2, vertexId + 3, vertexId + 3, vertexId + 4, vertexId + 4, vertexId + 5, vertexId + 5, vertexId + 6, vertexId + 6, vertexId + 7, vertexId + 7, vertexId + 8, vertexId + 8, vertexId + 9, vertexId + 9, vertexId + 10, vertexId + 10, vertexId + 11, vertexId + 11, vertexId + 0}
        WireIndicesbeam = toR
    End Function
    Public Function WireColorsbeam()
        Dim toR(35) As Single
        For j = 1 To 12
            toR(3 * j - 3) = 0
            toR(3 * j - 2) = 0
            toR(3 * j - 1) = 0
        Next
        WireColorsbeam = toR
    End Function
    ''' <summary>
    ''' Twelve lines, one per outline vertex, each to its counterpart in the previous section.
    ''' </summary>
    Public Function WireSideIndicesbeam(ByVal vertexId)
        Dim basis As Integer = 12
        Dim toR() As Integer = {vertexId, vertexId - basis, vertexId + 1, vertexId + 1 - basis, vertexId + 2, vertexId + 2 - basis, vertexId + 3, vertexId + 3 - basis, vertexId + 4, vertexId + 4 - basis, vertexId + 5, vertexId + 5 - basis, vertexId + 6, vertexId + 6 - basis, vertexId + 7, vertexId + 7 - basis, vertexId + 8, vertexId + 8 - basis, vertexId + 9, vertexId + 9 - basis, vertexId + 10, vertexId + 10 - basis, vertexId + 11, vertexId + 11 - basis}
        WireSideIndicesbeam = toR
    End Function
    ''' <summary>
    ''' Rotates a point in place about (xc, yc, zc): translate to the origin, rotate about z, then
    ''' x, then y, and translate back. Angles are in radians, and a zero angle skips its step. The
    ''' order matters because these rotations do not commute; for example, thetaz = π/2 alone takes
    ''' offset (1, 0, 0) to (0, 1, 0).
    ''' </summary>
    Public Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        x = x - xc
        y = y - yc
        z = z - zc
        Dim xs As Single
        Dim ys As Single
        Dim zs As Single
        If thetaz <> 0 Then
            ' Each step computes the new pair from the old values before either is overwritten,
            ' which is why the temporaries xs, ys and zs exist.
            xs = x * Cos(thetaz) - y * Sin(thetaz)
            ys = x * Sin(thetaz) + y * Cos(thetaz)
            x = xs
            y = ys
        End If
        If thetax <> 0 Then
            ys = y * Cos(thetax) - z * Sin(thetax)
            zs = y * Sin(thetax) + z * Cos(thetax)
            z = zs
            y = ys
        End If
        If thetay <> 0 Then
            zs = z * Cos(thetay) - x * Sin(thetay)
            xs = z * Sin(thetay) + x * Cos(thetay)
            x = xs
            z = zs
        End If
        x = x + xc
        y = y + yc
        z = z + zc
    End Sub
    ''' <summary>
    ''' Concrete area times Concrete(ConcreteId).g (zero without concrete), plus steel area times
    ''' Steel(0).g, all divided by the water g times ConvG from DesignSections(0). The steel term
    ''' always uses the first steel material.
    ''' </summary>
    Public Function getMass()
        Dim Vc As Double = If(HasConcrete, PI * D ^ 2 / 4 * Concrete(ConcreteId).g, 0)
        Dim Vs As Double = Steel(0).g * steelbeam.A
        Dim Vw As Double = DesignSections(0).Water.g
        getMass = (Vc + Vs) / (Vw * DesignSections(0).ProjectInfo.ConvG)

    End Function


    ''' <summary>
    ''' Emits the inelastic section: a steel material at materialId, an unconfined concrete at
    ''' materialId + 1 and a Type-dependent third material at materialId + 2, then a section object
    ''' printed with sectionId and a torsional stiffness. Both counters are ByRef and advance by 1
    ''' and 3, so the next call starts on unused ids.
    ''' </summary>
    Public Sub GenerateSection(ByRef sectionId As Integer, ByRef materialId As Integer)
        ' lc scales lengths; ce scales strengths and moduli, taken as 1 / ConvDX² when UnitSystem
        ' is 1 and as ConvE otherwise.
        Dim cl As Double = GeneralInfo.ConvDX ^ 4
        Dim c As Double = GeneralInfo.ConvDX ^ 2
        Dim lc As Double = GeneralInfo.ConvDX
        Dim ce As Double

        If GeneralInfo.UnitSystem = 1 Then
            ce = 1 / GeneralInfo.ConvDX ^ 2
        Else
            ce = GeneralInfo.ConvE
        End If

        ' Without arguments, getSteelSection returns steelbeam. Do1 is the concrete diameter D,
        ' passed on even when HasConcrete is False.
        Dim steelsecs As MOD_SteelBeams.SteelBeam = getSteelSection()
        Dim Do1 As Single = D
        Dim Idx As Integer = ConcreteId

        'define steel
        Dim steelmat As New steel01
        steelmat.id = materialId
        steelmat.inputsteel(steelsecs.Fy * ce, steelsecs.E * ce)
        steelmat.printmaterial(steelmat.id)

        'inelasticsection
        Dim myconc As New concPopovic
        myconc.id = materialId + 1
        myconc.inputconcrete(Concrete(Idx).Fc * ce, 0.002, Concrete(Idx).E * ce)
        myconc.printmaterial(myconc.id)
        Dim mysection As New List(Of InelasticSection)
        ' Only Types 1, 2 and 0 add an entry, and the mysection(mysection.Count - 1) calls below
        ' need one of them.
        If steelsecs.Type = 1 Then
            ' Pipe: a confined concrete model built from the steel Fy, outer D and wall tP feeds
            ' the SteelPipe, whose inner diameter is D − 2·tP.
            Dim myconcc As New concLiangCir
            myconcc.id = materialId + 2
            myconcc.inputconfinedConcrete(Concrete(Idx).Fc * ce, 0.002, Concrete(Idx).E * ce, steelsecs.Fy * ce, steelsecs.Type, steelsecs.D * lc, steelsecs.tP * lc)
            mysection.Add(New SteelPipe)
            mysection(mysection.Count - 1).inputSteelPipe(steelmat.id, myconcc.id, myconc.id, (steelsecs.D - 2 * steelsecs.tP) * lc, steelsecs.D * lc, steelsecs.E * ce, Do1 * lc, Concrete(Idx).E * ce, 0, 0)
        ElseIf steelsecs.Type = 2 Then
            ' Hollow square: the same inputs go to the rectangular confined model, feeding a
            ' SteelHollowSquare of side D and wall tP.
            Dim myconcr As New ConcLiangRec
            myconcr.id = materialId + 2
            myconcr.inputconfinedConcrete(Concrete(Idx).Fc * ce, 0.002, Concrete(Idx).E * ce, steelsecs.Fy * ce, steelsecs.Type, steelsecs.D * lc, steelsecs.tP * lc)
            mysection.Add(New SteelHollowSquare)
            mysection(mysection.Count - 1).inputSteelHollowSquare(steelmat.id, myconcr.id, myconc.id, steelsecs.D * lc, steelsecs.tP * lc, steelsecs.E * ce, Do1 * lc, Concrete(Idx).E * ce, 0, 0)
        ElseIf steelsecs.Type = 0 Then
            Dim myconcr As New concPopovic
            myconcr.id = materialId + 2
            myconcr.inputconcrete(Concrete(Idx).Fc * ce, 0.002, Concrete(Idx).E * ce)
            mysection.Add(New steelIbeam)
            mysection(mysection.Count - 1).inputSteelIbeam(steelmat.id, myconcr.id, myconc.id, steelsecs.bf * lc, steelsecs.tf * lc, steelsecs.D * lc, steelsecs.tw * lc, steelsecs.E * ce, steelsecs.J, steelsecs.Iyy, Do1 * lc, Concrete(Idx).E * ce)
        End If

        ' Torsional stiffness: steel E/1.6 times J, plus concrete E/1.4 times the concrete
        ' circle's second moment π·Do1⁴/64.
        Dim torsstiff As Double = steelsecs.E * ce / 1.6 * steelsecs.J
        torsstiff = torsstiff + Concrete(Idx).E * ce / 1.4 * (PI * Do1 ^ 4 / 64)


        mysection(mysection.Count - 1).PrintSection(sectionId, torsstiff)
        ' The id is stored before sectionId advances, so OpenseesSectionid holds the id this
        ' section was printed with.
        Me.OpenseesSectionid = sectionId
        sectionId += 1
        materialId += 3

    End Sub
End Class
