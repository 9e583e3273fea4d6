''' <summary>
''' Models a circular reinforced concrete pile section that can also carry positioned steel
''' profiles, user-defined rebar layers and prestress parameters. Its public fields hold geometry,
''' rebar data and material indexes. ParametrizationConcreteSection pushes those fields into
''' SectionConcreteSection, and ParametrizationFromConcreteSection reads them back, for example
''' after ModifyUnits has converted units. ParametrizationConcreteDetailedSection then builds the XX
''' and YY interaction envelopes that GetChecks and GetChecksYY query. The area, inertia, mass and
''' depth getters feed getElasticSection, while GenerateSection writes OpenSees materials and a
''' circular section. The drawing methods emit a 33-vertex ring (32 rim points plus a centre) for 3D
''' rendering, and the XML methods persist the fields and rebuild the concrete section after
''' reading.
''' </summary>
Friend Class ConcreteCirSec
    Inherits ParentSection
    'Tipe seksi berbentuk lingkaran dengan tulangan dengan beban:
    '1. Aksial gaya tekan
    '2. Bending
    '3. Kombinasi aksial gaya tekan dan bending

    'are Properties and Methods taken from anywhere else?
    '-no

    'BASIC PROPERTIES

    Public SectionType As Integer = 0

    'Section dimensions
    Public D As Double 'Diamater dengan sengkang
    Public hc As Double 'Jarak dari pusat tulangan longitudinal ke tepi luar beton (Concrete Cover)
    ''' <summary>
    ''' Copied into Cclear of both the top and bottom rebar sets in ParametrizationConcreteSection,
    ''' and read back from RStop(0).Cclear.
    ''' </summary>
    Public hcClear As Double
    ''' <summary>
    ''' Passed unchanged to SectionConcreteSection.ClearanceType and round-tripped through XML.
    ''' </summary>
    Public ClearanceType As Integer
    'steel rebars
    Public Nlong As Single 'longitudinal rebar quantity
    ''' <summary>
    ''' Area of a single longitudinal bar. Bar diameters elsewhere are derived from it as
    ''' sqrt(4*Along/pi), so 314.16 gives 20.
    ''' </summary>
    Public Along As Single 'longitudinal rebar area
    ''' <summary>
    ''' Passed twice to SectionGraphics.inputDrawdata and saved to XML. None of the stiffness or
    ''' capacity code in this class reads it.
    ''' </summary>
    Public Nbundle As Single
    Public Atrans As Single 'transversal shear rebar area
    Public Strans As Single 'Spasi
    ''' <summary>
    ''' Overwritten by every getI call, so the value written to XML is whatever the last getI call
    ''' left.
    ''' </summary>
    Public Ieq As Single 'Moment of Inertia
    ''' <summary>
    ''' Overwritten by both getA and getAbearing, which use different rules for profiles, so it
    ''' holds the result of whichever ran last.
    ''' </summary>
    Public Aeq As Single
    'material properties
    Public ConcreteId As Integer
    Public SteelRebarId As Integer

    'Rebar name
    Public nameLong As String 'Diameter of longitudinal rebar
    Public nameTrans As String 'Diameter of trasversal rebar

    'Rebar(s) Secondary Characteristics
    Public ShearSpace As Double 'Spasi sengkang
    ''' <summary>
    ''' Passed to the concrete section as Sh and saved under the XML tag "Sh".
    ''' </summary>
    Public sh As Double
    'Sections from Concrete Masterclass
    Friend SectionConcreteSection As ConcreteSection 'standard reinforced concrete section
    ''' <summary>
    ''' Stays Nothing until ParametrizationConcreteDetailedSection runs; GetChecks and
    ''' getDetailedSection read it.
    ''' </summary>
    Friend DetailedSection As ConcreteDetailedSection 'detailed reinforced concrete section
    ''' <summary>
    ''' Filled only in ParametrizationConcreteDetailedSection, as a copy of SectionConcreteSection
    ''' whose detailed section is built at a pi/2 rotation.
    ''' </summary>
    Friend SectionConcreteSectionYY As ConcreteSection 'same section rotated by 90 degree
    Friend DetailedSectionYY As ConcreteDetailedSection 'detailed reinforced concrete section
    'USER DEFINED REINFORCEMENTS
    Public hasUserDefinedReinforcement As Boolean
    ''' <summary>
    ''' Read only while hasUserDefinedReinforcement is True. Cloning, XML writing and
    ''' parametrization skip the list otherwise.
    ''' </summary>
    Public UserRebars As New List(Of ReinforcementLayer)
    Public hasSteelBeams As Boolean
    ''' <summary>
    ''' The IsInternal flag on each entry decides whether that profile counts toward area, depth,
    ''' perimeter and getExternalMaterial. Inertia and mass include every profile.
    ''' </summary>
    Public PositionedBeams As New List(Of PositionedSteelBeam)

    ' GRAPHICS
    Public SectionGraphics As New GraphicsConcreteCircular
    Public SideGraphics As New GraphicsConcreteCircularSide
    'prestressed rebars
    Public PRS As New PrestressParameters
    'RENDERING
    Public numVertex As Integer = 99 'number of vertexes in opensees model for sections
    ''' <summary>
    ''' Matches the 96-entry triangle fan from SectionIndices: 32 triangles of 3 indices.
    ''' </summary>
    Public numIndices As Integer = 96 '32 x 3
    ''' <summary>
    ''' Matches SideIndices: 32 rim segments, each drawn as two triangles of 3 indices.
    ''' </summary>
    Public numSideNdices As Integer = 192 '32 x 6
    ''' <summary>
    ''' Matches WireIndices: 32 line segments of 2 indices around the rim.
    ''' </summary>
    Public numWireIndices As Integer = 64 'number of vertex indices required to calculate the wire of the section faces
    Public numWireSideIndices As Integer = 64 '2 for each face (vertical wires)

    'CONSTRUCTOR
    Public Sub New(ByVal name As Object)
        MyBase.New()
        Me.Name = name
        'initialise strings
        Me.ConcreteId = 0
        ' Entries 3 and 1 of the Rebars table supply the default longitudinal and stirrup names
        ' and areas, so the table needs at least four entries before any section is constructed.
        Me.nameLong = Rebars(3).Name 'default rebar
        Me.nameTrans = Rebars(1).Name
        Me.SteelRebarId = 0

        'dimensions
        Me.D = 50
        Me.hc = 5
        Me.Nlong = 10
        Me.Along = Rebars(3).Ast
        Me.Nbundle = 1
        Me.Atrans = Rebars(1).Ast
        Me.Strans = 10

        ' The default stirrup spacing is twice the cover, so with hc = 5 both ShearSpace and sh
        ' become 10.
        Me.ShearSpace = Me.hc * 2
        sh = ShearSpace
        ' Builds SectionConcreteSection at construction, so getConcreteSection and the description
        ' methods find it even before any XML or wizard input.
        Me.ParametrizationConcreteSection()
    End Sub

    ''' <summary>
    ''' Clamps both material indexes into the bounds of the project tables. For example, -2 becomes
    ''' 0, and an index past the end becomes the table's upper bound.
    ''' </summary>
    Public Overrides Function CheckMaterialIndexes()
        SteelRebarId = Math.Max(SteelRebarId, 0)
        ConcreteId = Math.Max(ConcreteId, 0)
        SteelRebarId = Math.Min(SteelRebarId, Project3D.RebarSteel.GetUpperBound(0))
        ConcreteId = Math.Min(ConcreteId, Project3D.Concrete.GetUpperBound(0))
    End Function

    'Returns Elastic Modulus
    Public Overrides Function getE()
        ' Enforces only the lower bound before the lookup; a negative index reads entry 0.
        ConcreteId = Math.Max(ConcreteId, 0)
        Return Concrete(ConcreteId).E
    End Function

    'Returns Moment of Inertia 
    Public Overrides Function getI(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)


        Dim Ixx, A As Single 'local variables
        Dim E0 As Single 'beam elastic modulus

        'Section Moment of inertia (Concrete)
        Me.Ieq = Math.PI * D ^ 4 / 64

        'Include conribute of additional beams

        If Me.hasSteelBeams Then
            ' E1 is the concrete modulus. Each profile's inertia is scaled by E0/E1, so steel is
            ' expressed as equivalent concrete.
            Dim E1 As Single = Project3D.Concrete(Me.ConcreteId).E
            For i = 1 To PositionedBeams.Count
                'get steel properties
                E0 = PositionedBeams(i - 1).BM.E 'elastic modulus
                Ixx = PositionedBeams(i - 1).BM.Ixx
                Dim Iyy As Single = PositionedBeams(i - 1).BM.Iyy
                ' Rotation is stored in degrees and converted to radians here, so 90 becomes pi/2.
                Dim theta As Single = PositionedBeams(i - 1).BM.Rotation / 360 * Math.PI * 2
                A = PositionedBeams(i - 1).BM.A
                ' Rotates the profile inertia with (Ixx+Iyy)/2 + (Ixx-Iyy)/2*cos(2θ), then adds
                ' the parallel-axis term A*y². At θ=0 this gives Ixx; at θ=90° cos(180°)=-1 gives
                ' Iyy. Internal and external profiles are both added.
                Me.Ieq += E0 / E1 * ((Ixx + Iyy) / 2 + ((Ixx - Iyy) / 2 * Math.Cos(2 * theta) + A * PositionedBeams(i - 1).y ^ 2))
            Next
        End If
        ' For D=50 with no profiles, the result is pi*50^4/64 ≈ 306796.
        Return Ieq
    End Function

    'COMPUTE CROSS SECTION AREA
    Public Overrides Function getA(Optional ByVal Isplugged As Boolean = False, Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)

        'section area
        Me.Aeq = Math.PI * D ^ 2 / 4
        ' Only profiles not flagged IsInternal add area, each scaled by the modular ratio. For
        ' example, E0/E1 = 200000/30000 adds about 6.67 times the steel area.
        If Me.hasSteelBeams Then
            Dim E1 As Single = Concrete(Me.ConcreteId).E
            ' Include contribute of additional beams

            For i = 1 To PositionedBeams.Count
                If Not PositionedBeams(i - 1).IsInternal Then
                    Dim E0 As Single = PositionedBeams(i - 1).BM.E
                    Me.Aeq += E0 / E1 * PositionedBeams(i - 1).BM.A
                End If
            Next
        End If
        ' For D=50 with no profiles, the result is pi*2500/4 ≈ 1963.5.
        Return Aeq
    End Function
    Public Function getMass()
        ' Concrete area times its g, plus each profile's area times the g of Steel entry 0. Every
        ' profile counts here, internal or not.
        Dim Tot = Math.PI * D ^ 2 / 4 * Concrete(Me.ConcreteId).g

        'include conribute of additional profiles
        If Me.hasSteelBeams Then

            For i = 1 To PositionedBeams.Count
                Tot += Steel(0).g * PositionedBeams(i - 1).BM.A
            Next

            ' Divides the total by the water g of design section 0 times its ConvG, so
            ' DesignSections(0) must exist. Both branches return the same expression.
            Return Tot / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
        Else
            Return Tot / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
        End If
    End Function

    'effective shear area to estimate the proper diameter of the pile cap
    Public Overrides Function getAbearing(Optional ByVal Isplugged As Boolean = False, Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        'section area
        Me.Aeq = Math.PI * D ^ 2 / 4
        ' Same concrete area as getA, but external profile areas are added without the E0/E1
        ' ratio, so steel counts at its raw area.
        If Me.hasSteelBeams Then
            Dim E1 As Single = Concrete(Me.ConcreteId).E
            ' Include contribute of additional beams

            For i = 1 To PositionedBeams.Count
                If Not PositionedBeams(i - 1).IsInternal Then
                    Me.Aeq += PositionedBeams(i - 1).BM.A
                End If
            Next
        End If
        Return Aeq
    End Function
    ''' <summary>
    ''' Returns 0 whatever Isplugged is.
    ''' </summary>
    Public Overrides Function getAbearingSoil(Optional ByVal Isplugged As Boolean = False)
        Return 0
    End Function
    ''' <summary>
    ''' Returns 0 and leaves its ByRef arguments unchanged.
    ''' </summary>
    Public Overrides Function getOmega(Optional ByRef tampered = False, Optional ByRef previousSectionid = 0, Optional ByRef Li = 0)
        Return 0
    End Function



    'Return section to opensees model
    Public Overrides Function getElasticSection(ByVal id As Object, ByVal scaleA As Object, ByVal scaleX As Object, ByVal scaleE As Object, ByVal scaleI As Object, Optional ByVal istapered As Object = False, Optional ByRef previoussectionid As Object = 0, Optional ByRef percentage As Object = 1)
        ' Packs scaled area, modulus, the same inertia for both axes, mass and depth for both
        ' directions. Calling getA and getI here also rewrites Aeq and Ieq.
        Dim Elastic_Section As New ElasticSection
        ' Mass is scaled by scaleA, the same factor as area, and both depth slots use getD scaled
        ' by scaleX.
        Elastic_Section.inputElastic(id, scaleA * Me.getA(), scaleE * Me.getE(), scaleI * Me.getI(), scaleI * Me.getI(), scaleA * Me.getMass(), scaleX * Me.getD(), scaleX * Me.getD())
        Return Elastic_Section
    End Function

    ''' <summary>
    ''' Returns 0 as soon as one profile is external. It returns 1 when every profile is internal or
    ''' there are no profiles.
    ''' </summary>
    Public Overrides Function getExternalMaterial()
        If Me.hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                ' The first external profile found ends the loop with 0.
                If Not PositionedBeams(i - 1).IsInternal Then Return 0
            Next
            Return 1
        Else
            Return 1
        End If
    End Function

    'COMPUTE MAXIMUM SECTION DEPTH
    Public Overrides Function getD(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Takes the larger of the concrete diameter and the depth of each external profile whose
        ' type is not Generic_SLS. D=50 with an external profile 60 deep gives 60.
        Dim hs As Double = D
        If Me.hasSteelBeams Then
            ' Include contribute of additional beams
            For i = 1 To PositionedBeams.Count
                If Not PositionedBeams(i - 1).IsInternal Then
                    If Not PositionedBeams(i - 1).BM.Type = Steel_Section_List.Generic_SLS Then
                        hs = Math.Max(hs, PositionedBeams(i - 1).BM.D)
                    End If
                End If
            Next
        End If
        Return hs
    End Function

    'COMPUTE SECTION DEPTH TO BE DRAWN IN SIDE VIEW
    Public Overrides Function getDside(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal tampered As Boolean = False)
        ' Uses the same rule as getD to give the depth drawn in the side view.
        Dim hs = D
        If Me.hasSteelBeams Then
            ' Include contribute of additional beams
            For i = 1 To PositionedBeams.Count
                If Not PositionedBeams(i - 1).IsInternal Then
                    If Not PositionedBeams(i - 1).BM.Type = Steel_Section_List.Generic_SLS Then
                        hs = Math.Max(hs, PositionedBeams(i - 1).BM.D)
                    End If
                End If
            Next
        End If
        Return hs
    End Function
    Public Overrides Function getPerimeter(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Starts from the circumference pi*D (D=50 gives ≈157.08) in single precision. Any
        ' external, non-generic profile with a larger steelBeamPerimeter replaces it.
        Dim hs As Single = Math.PI * D
        If Me.hasSteelBeams Then
            ' Include contribute of additional beams
            For i = 1 To PositionedBeams.Count
                If Not PositionedBeams(i - 1).IsInternal Then
                    If Not PositionedBeams(i - 1).BM.Type = Steel_Section_List.Generic_SLS Then
                        hs = Math.Max(hs, steelBeamPerimeter(PositionedBeams(i - 1).BM))
                    End If
                End If
            Next
        End If
        Return hs
    End Function

    'CLONE SECTION
    Public Overrides Function cloneMe()
        ' The new instance starts from constructor defaults, including its own
        ' SectionConcreteSection, and each field is then overwritten.
        Dim myCirSect As New ConcreteCirSec(Name)
        myCirSect.SectionType = SectionType
        myCirSect.D = D
        myCirSect.hc = hc
        myCirSect.hcClear = hcClear
        myCirSect.ClearanceType = ClearanceType
        myCirSect.Nlong = Nlong
        myCirSect.Along = Along
        myCirSect.Nbundle = Nbundle
        myCirSect.Atrans = Atrans
        myCirSect.Strans = Strans
        myCirSect.ShearSpace = ShearSpace
        myCirSect.sh = sh
        myCirSect.nameLong = nameLong
        myCirSect.nameTrans = nameTrans
        myCirSect.ConcreteId = ConcreteId
        myCirSect.SteelRebarId = SteelRebarId
        myCirSect.hasUserDefinedReinforcement = hasUserDefinedReinforcement
        If Me.hasUserDefinedReinforcement Then
            For i = 1 To Me.UserRebars.Count
                ' The clone gets its own list objects, filled entry by entry through
                ' copyReinforcmentLayer and copyPositionedSteelBeam.
                myCirSect.UserRebars.Add(copyReinforcmentLayer(Me.UserRebars(i - 1)))
            Next
        End If
        'additional beams
        myCirSect.hasSteelBeams = Me.hasSteelBeams
        If Me.hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                myCirSect.PositionedBeams.Add(copyPositionedSteelBeam(PositionedBeams(i - 1)))
            Next
        End If
        ' The clone's PRS is passed as the argument, following the source.Copy(target) calls used
        ' elsewhere in this class.
        PRS.Copy(myCirSect.PRS)
        ' Rebuilds the clone's concrete section from the copied fields, replacing the one built
        ' from the constructor defaults.
        myCirSect.ParametrizationConcreteSection()
        Return myCirSect
    End Function

    ''' <summary>
    ''' Returns getA with Isplugged False, so external profiles are included at their modular-ratio
    ''' weight and Aeq is rewritten.
    ''' </summary>
    Public Function getVolume(ByRef isPlugged) 'Area
        Return Me.getA(False)
    End Function

    Public Overrides Sub DrawSection(ByRef illustration As PictureBox, ByRef graphics As Graphics, Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' define must run before inputDrawdata and rendering, because it binds the graphics object
        ' to the picture box.
        Me.SectionGraphics.define(illustration, illustration.BackColor, False)
        ' The bar diameter for drawing is recovered from area: Along = 314.16 gives
        ' sqrt(4*314.16/pi) = 20.
        SectionGraphics.inputDrawdata(Me.D, Me.hc, Me.Nbundle, Me.Nlong, Math.Sqrt(Me.Along * 4 / Math.PI), Me.Nbundle, Me.PositionedBeams, Me.hasSteelBeams, Me.hasUserDefinedReinforcement, Me.UserRebars, Me.PRS)
        SectionGraphics.rendering(graphics)
    End Sub
    'BUFFERED DRAWING
    Public Overrides Sub DrawSide(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByRef mybuffer As BufferedGraphics, ByVal Lall As Single, ByVal DL As Single, ByVal Li As Single, ByVal scaleX As Single, ByVal scaleY As Single, ByVal pointofAxis As Single, Optional ByVal isNonPrismatic As Boolean = False, Optional ByVal previousSectionId As Integer = 0)
        Me.SideGraphics.define(illustration, illustration.BackColor, True, mybuffer)
        ' The diameter is converted with GeneralInfo.ConvDX, the same factor the 3D vertex methods
        ' use.
        SideGraphics.inputDrawdata(Me.D * GeneralInfo.ConvDX, Lall, DL, pointofAxis, Li, scaleX, scaleY)
        SideGraphics.draw()
    End Sub

    ' WRITE SECTION TO XML
    Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
        ' Child tag names here must match the Select cases in ReadFromXML, or the values will not
        ' load back.
        x.WriteStartElement("NonHelicalSection")

        x.WriteAttributeString("ID", ID)

        x.WriteElementString("SectionType", Me.SectionType)

        'conversion system
        x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
        'section name
        x.WriteElementString("Name", Me.Name)

        'dimensions
        x.WriteElementString("D", Me.D)
        x.WriteElementString("hc", Me.hc)

        'rebars
        x.WriteElementString("Nlong", Me.Nlong)
        x.WriteElementString("Along", Me.Along)
        x.WriteElementString("Nbundle", Me.Nbundle)
        x.WriteElementString("Atrans", Me.Atrans)
        x.WriteElementString("Strans", Me.Strans)
        ' Writes the cached Ieq and Aeq as last computed by the getters; they are not recomputed
        ' here.
        x.WriteElementString("Ieq", Me.Ieq)
        x.WriteElementString("Aeq", Me.Aeq)

        'material index
        x.WriteElementString("ConcreteId", Me.ConcreteId)
        x.WriteElementString("SteelRebarId", Me.SteelRebarId)

        'rebar name
        x.WriteElementString("nameLong", Me.nameLong)
        x.WriteElementString("nameTrans", Me.nameTrans)


        'rebar(s) secondary features
        x.WriteElementString("Sh", Me.sh)
        ' ShearSpace is written twice, under Sv and ShearSpace; ReadFromXML restores it from Sv.
        x.WriteElementString("Sv", Me.ShearSpace)
        x.WriteElementString("ShearSpace", Me.ShearSpace)
        x.WriteElementString("ClearanceType", Me.ClearanceType)
        x.WriteElementString("hcClear", Me.hcClear)

        'write userDefinedReinforcement
        x.WriteElementString("hasUserDefinedReinforcement", Me.hasUserDefinedReinforcement)
        If Me.hasUserDefinedReinforcement Then
            For i = 1 To Me.UserRebars.Count
                ' WriteReinforcementLayerXML writes each layer inside this section element, and
                ' WritePositionedSteelBeamXML below does the same for each profile.
                WriteReinforcementLayerXML(x, ID, UserRebars(i - 1))
            Next
        End If

        'write additionalBeams
        x.WriteElementString("hasSteelBeams", Me.hasSteelBeams)
        If Me.hasSteelBeams Then
            For j = 1 To Me.PositionedBeams.Count
                WritePositionedSteelBeamXML(PositionedBeams(j - 1), x, ID)
            Next
        End If

        'write prestressedrebars
        PRS.WriteXML(x, "PRS")
        ' Closes the NonHelicalSection element opened at the start; nested writers must all finish
        ' before this call.
        x.WriteEndElement()


    End Sub

    'READ SECTION FROM XML
    Public Sub ReadFromXML(ByRef xL As Xml.XmlNode)

        'read inputs and create
        For Each y As Xml.XmlNode In xL.ChildNodes

            ' Tags with no matching case are skipped. Text converts to numbers and Booleans
            ' implicitly, so malformed text throws.
            Select Case y.LocalName

                Case "Name" : Me.Name = y.InnerText

                    'dimensions
                Case "D" : Me.D = y.InnerText
                Case "hc" : Me.hc = y.InnerText

                    'rebars
                Case "Nlong" : Me.Nlong = y.InnerText
                Case "Along" : Me.Along = y.InnerText
                Case "Nbundle" : Me.Nbundle = y.InnerText
                Case "Atrans" : Me.Atrans = y.InnerText
                Case "Strans" : Me.Strans = y.InnerText
                Case "Ieq" : Me.Ieq = y.InnerText
                Case "Aeq" : Me.Aeq = y.InnerText

                    'material index
                Case "ConcreteId" : Me.ConcreteId = y.InnerText
                Case "SteelRebarId" : Me.SteelRebarId = y.InnerText

                    'rebar name
                Case "nameLong" : Me.nameLong = y.InnerText
                Case "nameTrans" : Me.nameTrans = y.InnerText

                    'additional beams
                Case "hasSteelBeams" : Me.hasSteelBeams = y.InnerText
                    'rebar(s) secondary features
                Case "Sh" : Me.sh = y.InnerText
                Case "Sv" : Me.ShearSpace = y.InnerText
                Case "PositionedSteelBeam"
                    ' Each PositionedSteelBeam element appends a new entry. Reading into a section
                    ' that already has profiles adds to the list rather than replacing it.
                    Me.PositionedBeams.Add(New PositionedSteelBeam)
                    ReadPositionedSteelBeamXML(PositionedBeams(PositionedBeams.Count - 1), y)
                Case "hasUserDefinedReinforcement" : hasUserDefinedReinforcement = y.InnerText
                Case "ReinforcementLayer"
                    ' Same append behaviour for ReinforcementLayer elements.
                    Me.UserRebars.Add(New ReinforcementLayer)
                    ReadReinforcementLayerXML(y, UserRebars(UserRebars.Count - 1))
                Case "PrestressParameters"
                    Me.PRS.ReadXML(y.ChildNodes)
                Case "ClearanceType" : ClearanceType = y.InnerText
                Case "hcClear" : hcClear = y.InnerText
            End Select

        Next
        ' Rebuilds SectionConcreteSection from the loaded fields; without this it would keep the
        ' values from construction.
        Me.ParametrizationConcreteSection()
    End Sub
    ''' <summary>
    ''' Clamps the material indexes first, then builds a new ConcreteSection from the fields. Call
    ''' it after any field change that capacity checks or getConcreteSection must see.
    ''' </summary>
    Public Sub ParametrizationConcreteSection()
        'import properties
        CheckMaterialIndexes()

        ' A new object replaces the previous reference, so earlier data on the old concrete
        ' section is not carried over.
        Me.SectionConcreteSection = New ConcreteSection(1)
        Me.SectionConcreteSection.Name = Me.Name
        Me.SectionConcreteSection.Type = ConcreteCodesSections.circularSingleReinforcedSection_code

        'materials
        Me.SectionConcreteSection.ConcMatIndex = Me.ConcreteId

        Me.SectionConcreteSection.RebarMatIndex = Me.SteelRebarId

        'section dimensions 
        Me.SectionConcreteSection.H = Me.D

        'main reinforcement
        ReDim Me.SectionConcreteSection.RStop(0)

        Me.SectionConcreteSection.RStop(0) = New ReinforcementSet
        ' The same bar ring is written to RStop(0) and RSbot(0): Nlong bars of area Along at cover
        ' hc. The diameter comes from the area, so 314.16 gives 20.
        Me.SectionConcreteSection.RStop(0).R.D = Math.Sqrt(4 * Me.Along / Math.PI)
        Me.SectionConcreteSection.RStop(0).R.Name = Me.nameLong
        Me.SectionConcreteSection.RStop(0).R.Ast = Me.Along
        Me.SectionConcreteSection.RStop(0).N = Me.Nlong
        Me.SectionConcreteSection.RStop(0).C = Me.hc
        Me.SectionConcreteSection.RStop(0).Cclear = hcClear
        SectionConcreteSection.ClearanceType = ClearanceType

        ' RSbot is neither ReDim'd nor created here, so a freshly constructed ConcreteSection must
        ' already provide element 0.
        Me.SectionConcreteSection.RSbot(0).R.D = Math.Sqrt(4 * Me.Along / Math.PI)
        Me.SectionConcreteSection.RSbot(0).R.Name = Me.nameLong
        Me.SectionConcreteSection.RSbot(0).R.Ast = Me.Along
        Me.SectionConcreteSection.RSbot(0).N = Me.Nlong
        Me.SectionConcreteSection.RSbot(0).C = Me.hc
        Me.SectionConcreteSection.RSbot(0).Cclear = hcClear

        'secondary reinforcement
        Me.SectionConcreteSection.Rv.Ast = Me.Atrans
        Me.SectionConcreteSection.Rv.Name = Me.nameTrans
        ' Stirrup diameter from area: Atrans = 78.54 gives sqrt(4*78.54/pi) = 10.
        Me.SectionConcreteSection.Rv.D = Math.Sqrt(4 * Me.Atrans / Math.PI)
        Me.SectionConcreteSection.Sv = Me.ShearSpace
        Me.SectionConcreteSection.Sh = sh


        'user defined reinforcement
        Me.SectionConcreteSection.UseUserRebars = Me.hasUserDefinedReinforcement

        If Me.hasUserDefinedReinforcement Then
            ' Cleared before refilling, so repeated calls do not duplicate layers.
            Me.SectionConcreteSection.UserRebars.Clear()
            For i = 1 To Me.UserRebars.Count
                Me.SectionConcreteSection.UserRebars.Add(copyReinforcmentLayer(Me.UserRebars(i - 1)))
            Next
        End If

        'additional beams
        SectionConcreteSection.HasSteelBeams = Me.hasSteelBeams
        'create steel beams if required
        If hasSteelBeams Then
            'recreate positioned beams
            For j = 1 To Me.PositionedBeams.Count
                ' Each profile is added through copyPositionedSteelBeam rather than as the same
                ' list entry.
                Me.SectionConcreteSection.SteelBMS.Add(copyPositionedSteelBeam(Me.PositionedBeams(j - 1)))
            Next
        End If

        'prestressed rebars
        PRS.Copy(SectionConcreteSection.PRS)
    End Sub

    'TRANSLATE FROM REINFORCED CONCRETE SECTION TO HELICAL REINFORCED CONCRETE SECTION
    Friend Sub ParametrizationFromConcreteSection(ByRef concretesection As ConcreteSection)
        'import properties
        With concretesection
            ' Reads the fields back from the given concrete section; cover, bar area, count and
            ' name come from RStop(0) only.
            Me.Name = .Name
            Me.D = .H
            Me.hc = .RStop(0).C
            Me.Along = .RStop(0).R.Ast
            Me.Nlong = .RStop(0).N
            Me.nameLong = .RStop(0).R.Name


            'shear rebars
            Me.Atrans = .Rv.Ast 'area
            Me.nameTrans = .Rv.Name 'name
            Me.ConcreteId = .ConcMatIndex 'concrete mat id
            Me.SteelRebarId = .RebarMatIndex 'reinforcement mat id

            Me.ShearSpace = .Sv
            Me.sh = .Sh
            Me.hcClear = .RStop(0).Cclear
            Me.ClearanceType = .ClearanceType
            ' Copies the source into this section's own SectionConcreteSection, following the
            ' source.Copy(target) pattern.
            .Copy(Me.SectionConcreteSection)

            'manage if reinfocement should be user defined 
            'user defined reinforcement
            Me.UserRebars.Clear()
            Me.hasUserDefinedReinforcement = .UseUserRebars
            If Me.hasUserDefinedReinforcement Then
                If .UserRebars IsNot Nothing Then
                    For i = 1 To .UserRebars.Count
                        Me.UserRebars.Add(copyReinforcmentLayer(.UserRebars(i - 1)))
                    Next
                End If
            End If

            'manage additional beams
            Me.PositionedBeams.Clear()
            Me.hasSteelBeams = .HasSteelBeams
            If Me.hasSteelBeams Then
                If .SteelBMS IsNot Nothing Then
                    For i = 1 To .SteelBMS.Count
                        PositionedBeams.Add(copyPositionedSteelBeam(.SteelBMS(i - 1)))
                    Next
                End If
            End If

            'prestress
            .PRS.Copy(Me.PRS)

        End With
    End Sub

    ''' <summary>
    ''' Loads wizard values and takes the stirrup from Rebars(0). With Nlong = 1, a single
    ''' user-defined bar at (0,0) replaces the ring, with a diameter derived from Along. Any other
    ''' count keeps the standard ring.
    ''' </summary>
    Friend Sub WizardInput(ByVal H, ByVal hc, ByVal Along, ByVal Nlong, ByVal namelong, ByVal concreteId, ByVal steelrebarId)


        'dimensions
        Me.D = H
        Me.hc = hc

        'rebars
        Me.Along = Along
        Me.Nlong = Nlong
        'rebar names
        Me.nameLong = namelong
        Me.Atrans = Rebars(0).Ast
        Me.nameTrans = Rebars(0).Name
        'material index
        Me.ConcreteId = concreteId
        Me.SteelRebarId = steelrebarId

        If Nlong = 1 Then
            Me.hasUserDefinedReinforcement = True
            Me.UserRebars.Clear()
            Dim myReinf As New ReinforcementLayer
            myReinf.X1 = 0
            myReinf.Y1 = 0
            myReinf.nBars = 1
            myReinf.R.D = Math.Sqrt(4 * Along / Math.PI)
            myReinf.R.Name = namelong
            myReinf.R.Ast = Along
            Me.UserRebars.Add(myReinf)
        Else
            Me.hasUserDefinedReinforcement = False
        End If
        'additional beams
        Me.hasSteelBeams = False
    End Sub

    'PARAMETRIZATION OF DETAILED REINFORCED CONCRETE SECTION
    Public Sub ParametrizationConcreteDetailedSection(ByVal ConcCodeIndex)
        'SET DETAILED SECTION
        Me.DetailedSection = New ConcreteDetailedSection()
        ' The same phi factor is used for both the XX and YY envelopes.
        Dim phi As Double = GFRP_DesignCode.Return_PHI_MAT(True, True)

        ' Strengths and design values are set on SectionConcreteSection before it is handed to
        ' SetFromConcreteSection and GenerateEnvelope.
        SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)   'setfcfy
        SectionConcreteSection.Pass_Fcd_Fyd(MOD_Concrete.ConcreteCodes(ConcCodeIndex))    'Pass_Fcd_Fyd
        DetailedSection.SetFromConcreteSection(SectionConcreteSection, 0, True, True, True, 0, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        DetailedSection.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, SectionConcreteSection, MOD_Concrete.ConcreteCodes(ConcCodeIndex), phi, Project3D.GeneralInfo, False, False, 0)

        'REINFORCED CONCRETE SECTION (YY Section )
        SectionConcreteSectionYY = New ConcreteSection(1)
        ' The YY section starts as a copy of the XX section, with its own strengths and design
        ' values set.
        SectionConcreteSection.Copy(SectionConcreteSectionYY)
        SectionConcreteSectionYY.SetFcFy(Project3D.Concrete, Project3D.RebarSteel) 'setfcfy
        SectionConcreteSectionYY.Pass_Fcd_Fyd(MOD_Concrete.ConcreteCodes(ConcCodeIndex)) 'Pass_Fcd_Fyd

        'create detailed section
        DetailedSectionYY = New ConcreteDetailedSection()

        ' Built at pi/2 rotation, so its envelope covers bending about the other axis.
        DetailedSectionYY.SetFromConcreteSection(SectionConcreteSectionYY, Math.PI / 2, True, True, True, 0, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        ' The section counts as circle-only when there are no profiles, or when every profile is a
        ' solid or hollow round bar. In that case the XX envelope is copied to YY instead of being
        ' generated again.
        Dim OnlyCircle As Boolean = True
        ' The loop stops at the first profile that is not a round bar.
        If Me.SectionConcreteSection.SteelBMS.Count > 0 AndAlso SectionConcreteSection.HasSteelBeams Then
            For Each bm In Me.SectionConcreteSection.SteelBMS
                If bm.BM.Type <> Steel_Section_List.Round_Bar_Solid_SLS And bm.BM.Type <> Steel_Section_List.Round_Bar_Hollow_SLS Then
                    OnlyCircle = False
                    Exit For
                End If
            Next
        End If

        If OnlyCircle Then
            ' Copies both the moment and the axial envelope arrays from the XX detailed section.
            Mod_Math.Array_Copy(DetailedSection.Menv, DetailedSectionYY.Menv)
            Mod_Math.Array_Copy(DetailedSection.Nenv, DetailedSectionYY.Nenv)
        Else
            DetailedSectionYY.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, SectionConcreteSectionYY, MOD_Concrete.ConcreteCodes(ConcCodeIndex), phi, Project3D.GeneralInfo, False, True, Math.PI / 2)
        End If
    End Sub

    ' GET SLU DESIGN CHECK RATIOS FOR CONCRETE CIRC SECTIONS
    Public Function GetChecks(ByVal Myl, ByVal Fstr1)
        ' DetailedSection must exist, so ParametrizationConcreteDetailedSection has to run first.
        Return DetailedSection.GetChecks(Myl, Fstr1)
    End Function

    ''' <summary>
    ''' Checks against the rotated envelope; DetailedSectionYY comes only from
    ''' ParametrizationConcreteDetailedSection.
    ''' </summary>
    Public Function GetChecksYY(ByVal Myl, ByVal Fstr1)
        Return DetailedSectionYY.GetChecks(Myl, Fstr1)
    End Function

    'return concrete section for interface call
    Public Function getConcreteSection()
        ' Refreshes strengths, H and top cover from the current fields, then returns the section
        ' object itself, so callers' changes affect this section.
        SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)   'setfcfy
        SectionConcreteSection.H = Me.D
        SectionConcreteSection.RStop(0).C = Me.hc


        ' In the Imperial_K unit system, H is rounded to 6 decimals.
        If Project3D.GeneralInfo.UnitSystem = Unit_System_List.Imperial_K Then
            SectionConcreteSection.H = Math.Round(SectionConcreteSection.H, 6)
        End If

        Return SectionConcreteSection
    End Function

    'return detailed concrete section for interface call
    Public Function getDetailedSection()
        Return DetailedSection
    End Function
    Public Function getDetailedSectionYY()
        Return DetailedSectionYY
    End Function

    'modify units of the pile section
    Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
        ' Converts units on the concrete section, then reads every field back from it so the
        ' scalar fields follow the new units.
        SectionConcreteSection.ModifyUnits(U, DoRound)
        ParametrizationFromConcreteSection(SectionConcreteSection)
    End Sub

    'add positioned steel beams
    Friend Sub WizardInputSteel(ByRef beam As SteelBeam, ByRef internal As Boolean)
        ' Appends a profile and turns composite mode on; repeated calls add more profiles.
        ' SectionConcreteSection picks them up only on the next ParametrizationConcreteSection.
        Me.hasSteelBeams = True
        Dim newbeam As New PositionedSteelBeam
        newbeam.BM = beam
        newbeam.IsInternal = internal
        Me.PositionedBeams.Add(newbeam)
    End Sub

    'return a quick summary of the section 
    Public Function quickSummary(ByVal Type As Integer)
        ' Type selects the text: 0 and 2 give fixed labels, 1 gives the shape name (composite when
        ' profiles exist), and 3 gives the diameter plus reinforcement ratio. Any other value
        ' leaves description unassigned.
        Dim description As String
        If Type = 0 Then
            description = " Section "
        ElseIf Type = 1 Then
            If Me.hasSteelBeams And Me.PositionedBeams.Count > 0 Then
                Dim myBeams As String = ""
                For i = 1 To Me.PositionedBeams.Count
                    myBeams &= ", " & PositionedBeams(i - 1).BM.DES
                Next
                description = "Composite Circular Concrete"
            Else
                description = " Circular Concrete "
            End If
        ElseIf Type = 2 Then
            description = "Section Dimensions"
        ElseIf Type = 3 Then
            ' The diameter is followed by the unit label from GeneralInfo.UnitD.
            description = "D=" & Me.D & GeneralInfo.UnitD
            If SectionConcreteSection IsNot Nothing Then
                Dim RH = SectionConcreteSection.ReturnReinforcementPercent()
                ' The ratio is appended only when it is positive, rounded to two decimals; 1.2345
                ' shows as 1.23%.
                If RH > 0 Then
                    description &= ", " & GREEK_R & "= " & Math.Round(RH, 2) & "%"
                End If
            End If

        End If

        Return description
    End Function
    Public Overrides Function getSectionDescription(Optional ByVal istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0)
        ' A 3x2 array: rows are shape, dimensions and reinforcement; column 0 holds the label and
        ' column 1 the value.
        Dim description(2, 1) As String
        description(0, 0) = "Shape"
        If Me.hasSteelBeams And Me.PositionedBeams.Count > 0 Then
            Dim myBeams As String = ""
            For i = 1 To Me.PositionedBeams.Count
                myBeams &= ", " & PositionedBeams(i - 1).BM.DES
            Next
            ' Profile designations follow the shape name, each preceded by a comma.
            description(0, 1) = "Composite Circular Concrete section with" & myBeams
        Else
            description(0, 1) = " Circular Concrete section"
        End If
        description(1, 0) = "Section Dimensions"
        description(1, 1) = "D=" & Me.D & GeneralInfo.UnitD
        If SectionConcreteSection IsNot Nothing Then
            Dim RH = SectionConcreteSection.ReturnReinforcementPercent()
            If RH > 0 Then
                description(1, 1) &= ",  " & GREEK_R & "= " & Math.Round(RH, 2) & "%"
            End If
        End If
        description(2, 0) = "Section Reinforcement"
        ' User-defined layouts show only a label; standard ones show the bar count and bar name,
        ' such as "10" plus nameLong.
        If Not hasUserDefinedReinforcement Then
            description(2, 1) = Me.Nlong & " " & Me.nameLong

        Else
            description(2, 1) = "User Defined"
        End If
        Return description
    End Function


    'draw section in 3d 
    Public Function DrawSection3D(ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional ByVal color = 0)
        ' Gathers vertex, wire, index and colour arrays for one ring. vertexId is the index of
        ' this ring's first vertex in the shared vertex buffer.
        Dim Storage As New SectionGraphicsStorage
        'SECTION DRAWING
        Storage.Sectionvertices = Me.SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        Storage.Wirevertices = Me.SectionWireVertices(xc, yc, zc, thetax, thetay, thetaz, wireOffset)
        Storage.Sectionindices = Me.SectionIndices(vertexId)
        Storage.Sectioncolors = Me.SectionColors(color)
        Storage.Wireindices = Me.WireIndices(vertexId)
        Storage.Wirecolors = Me.WireColors()

        ' Side triangles link this ring to the one 33 vertices earlier, so set connectWithPrevious
        ' only when the previous section's ring was emitted immediately before.
        If connectWithPrevious Then ' DRAW SIDE 
            Storage.SideIndices = Me.SideIndices(vertexId)
            ' Side wires are left as an empty array.
            Storage.WireSideIndices = New Integer(-1) {}
        End If

        'set material rendering style
        Storage.renderingstyle = Rendering_Style.Cylindrical

        Return Storage

    End Function

    'draw section vertices
    'Center point is in FEM SPACE 
    Public Function SectionVertices(ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)

        ' Holds 32 rim points followed by the centre at slots 96–98.
        Dim Section_Vertexes(98) As Single 'x y z for each vertex (32 + center)
        ' R holds the converted diameter, so the rim radius is R/2. Point i sits at angle i/32*2π:
        ' i=8 is at 90°, and i=32 lands back at 0°.
        Dim R = D * GeneralInfo.ConvDX
        For i = 1 To 32
            Section_Vertexes(3 * (i - 1)) = xc + R / 2 * Math.Cos(i / 32 * 2 * Math.PI) ' x
            Section_Vertexes(3 * (i - 1) + 1) = yc + R / 2 * Math.Sin(i / 32 * 2 * Math.PI)
            Section_Vertexes(3 * (i - 1) + 2) = zc
        Next
        Section_Vertexes(96) = xc
        Section_Vertexes(97) = yc
        Section_Vertexes(98) = zc
        ' 99/3 gives 33 points. The centre is rotated about itself, so it stays put.
        Dim totvertexes = Section_Vertexes.Count / 3
        For i = 1 To totvertexes
            Me.rotatePoint(Section_Vertexes(3 * (i - 1)), Section_Vertexes(3 * (i - 1) + 1), Section_Vertexes(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next

        Return Section_Vertexes
    End Function

    'return indeces of coordinate seesions
    Public Function SectionIndices(ByVal vertexId)
        ' A triangle fan of 32 triangles, each made of the centre (local 32), rim k and rim k+1.
        ' With vertexId=100, i=1 gives 132, 100, 101.
        Dim Section_Index(95) As Integer

        For i = 1 To 31
            Section_Index(i * 3 - 3) = vertexId + 32
            Section_Index(i * 3 - 2) = vertexId + i - 1
            Section_Index(i * 3 - 1) = vertexId + i
        Next
        ' The final triangle closes the fan between rim 31 and rim 0.
        Section_Index(93) = vertexId + 32
        Section_Index(94) = vertexId + 31
        Section_Index(95) = vertexId + 0
        Return Section_Index
    End Function

    'Return seciton colors 
    Public Function SectionColors(ByVal color)

        ' One RGB triplet per vertex, 33 in all, centre included.
        Dim Section_Colors(98) As Single

        If color = 0 Then ' CONCRETE

            ' Concrete is DarkGray brightened by up to 0.23 through sin(iπ/33), which peaks near
            ' the middle of the ring and shades it unevenly.
            For i = 1 To 33
                Section_Colors(i * 3 - 3) = System.Drawing.Color.DarkGray.R / 255 + Math.Sin(i * Math.PI / 33) * 0.23
                Section_Colors(i * 3 - 2) = System.Drawing.Color.DarkGray.G / 255 + Math.Sin(i * Math.PI / 33) * 0.23
                Section_Colors(i * 3 - 1) = System.Drawing.Color.DarkGray.B / 255 + Math.Sin(i * Math.PI / 33) * 0.23
            Next

        Else 'SPRING

            ' Any non-zero colour gives a red-only shade, 0.7 - 0.15*cos(2πi/33), ranging from
            ' 0.55 to 0.85.
            For i = 1 To 33
                Section_Colors(i * 3 - 3) = 0.7 - Math.Cos(i * 2 * Math.PI / 33) * 0.15
                Section_Colors(i * 3 - 2) = 0
                Section_Colors(i * 3 - 1) = 0

            Next
        End If
        Return Section_Colors
    End Function


    'Return section indeces for side view 
    Public Function SideIndices(ByVal vertexId)

        ' Two triangles per rim segment between this ring and the previous ring. The loop covers
        ' segments 0–30, and the closing segment joins rim 31 to rim 0.
        Dim Section_SideIndex(191) As Integer

        ' 33 is the vertex count per ring (32 rim points plus the centre), so subtracting it
        ' addresses the same rim point one ring back.
        Dim Dx As Integer = 33

        For i = 1 To 31
            ' With vertexId=133, i=1 gives 133, 134, 100, 100, 101, 134.
            Section_SideIndex(6 * i - 6) = vertexId + (i - 1)
            Section_SideIndex(6 * i - 5) = vertexId + i
            Section_SideIndex(6 * i - 4) = vertexId + i - 1 - Dx
            Section_SideIndex(6 * i - 3) = vertexId + i - 1 - Dx
            Section_SideIndex(6 * i - 2) = vertexId + i - Dx
            Section_SideIndex(6 * i - 1) = vertexId + i

        Next
        Section_SideIndex(186) = vertexId + 0
        Section_SideIndex(187) = vertexId + 31
        Section_SideIndex(188) = vertexId + 0 - Dx
        Section_SideIndex(189) = vertexId + 0 - Dx
        Section_SideIndex(190) = vertexId + 31 - Dx
        Section_SideIndex(191) = vertexId + 31

        Return Section_SideIndex
    End Function

    'INPUT COORDINATE FOR SEESION OFFSET FROM AXIS
    'center is in FEM space
    Public Function SectionWireVertices(ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal offset)
        Dim Section_Vertexes(98) As Single 'x y z for each vertex (32 + center)
        ' The diameter is enlarged by offset/2 before halving, so the wire rim sits offset/4
        ' outside the solid rim.
        Dim R As Double = D * GeneralInfo.ConvDX + offset / 2
        For i = 1 To 32
            Section_Vertexes(3 * (i - 1)) = xc + R / 2 * Math.Cos(i / 32 * 2 * Math.PI) ' x
            Section_Vertexes(3 * (i - 1) + 1) = yc + R / 2 * Math.Sin(i / 32 * 2 * Math.PI)
            Section_Vertexes(3 * (i - 1) + 2) = zc
        Next
        Section_Vertexes(96) = xc   'center of axis
        Section_Vertexes(97) = yc
        Section_Vertexes(98) = zc
        Dim totvertexes = Section_Vertexes.Count / 3
        For i = 1 To totvertexes
            Me.rotatePoint(Section_Vertexes(3 * (i - 1)), Section_Vertexes(3 * (i - 1) + 1), Section_Vertexes(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next
        Return Section_Vertexes
    End Function
    Public Function WireIndices(ByVal vertexId)
        ' A line list of 32 segments around the rim; the last segment joins rim 0 and 31, and the
        ' centre is not used.
        Dim Section_Index(63) As Integer
        For i = 1 To 31
            Section_Index(i * 2 - 2) = vertexId + (i - 1)
            Section_Index(i * 2 - 1) = vertexId + i
        Next
        Section_Index(62) = vertexId + 0
        Section_Index(63) = vertexId + 31

        Return Section_Index
    End Function
    Public Function WireColors()
        ' 33 black RGB triplets, matching the vertex count.
        Dim Section_Colors(98) As Single
        For i = 1 To 33
            Section_Colors(i * 3 - 3) = 0
            Section_Colors(i * 3 - 2) = 0
            Section_Colors(i * 3 - 1) = 0
        Next
        Return Section_Colors
    End Function

    'Return section indeces for side view 
    Public Function WireSideIndices(ByVal vertexId)
        ' Builds the same rim line list as WireIndices; DrawSection3D assigns an empty array
        ' instead of calling it.
        Dim Section_SideIndex(63) As Integer
        For i = 1 To 31
            Section_SideIndex(i * 2 - 2) = vertexId + (i - 1)
            Section_SideIndex(i * 2 - 1) = vertexId + i
        Next
        Section_SideIndex(62) = vertexId + 0
        Section_SideIndex(63) = vertexId + 31

        Return Section_SideIndex
    End Function


    ''' <summary>
    ''' Moves the point to the origin, rotates about Z, then X, then Y, and moves it back. Rotations
    ''' do not commute, so changing this order changes the result. thetaz=π/2 turns offset (1,0)
    ''' into (0,1).
    ''' </summary>
    Public Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        'traslate point
        x -= xc
        y -= yc
        z -= zc

        ' Intermediate results are Single, so every non-zero rotation rounds the coordinates to
        ' single precision.
        Dim x1, y1, z1 As Single
        'rotate around Z
        If thetaz <> 0 Then
            x1 = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            y1 = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = x1
            y = y1
        End If
        'rotate around x
        If thetax <> 0 Then
            y1 = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            z1 = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = z1
            y = y1
        End If
        'rotate around y
        If thetay <> 0 Then
            z1 = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            x1 = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = x1
            z = z1
        End If
        'traslate point
        x += xc
        y += yc
        z += zc
    End Sub
    ''' <summary>
    ''' Writes OpenSees materials and a circular section. sectionId advances by 1 and materialId by
    ''' 3 plus the profile count, both ByRef, so the caller's numbering continues past them.
    ''' </summary>
    Public Sub GenerateSection(ByRef sectionId As Integer, ByRef materialId As Integer)
        'properties
        Dim a As Double
        ' Converts length units: u (ConvDX^4) for inertia, u2 (ConvDX^2) for area and ul (ConvDX)
        ' for length.
        Dim u As Double = Math.Pow(GeneralInfo.ConvDX, 4)
        Dim u2 As Double = Math.Pow(GeneralInfo.ConvDX, 2)
        Dim ul As Double = (GeneralInfo.ConvDX)
        ' With UnitSystem 1, stresses and moduli are scaled by 1/ConvDX²; otherwise by ConvE.
        If GeneralInfo.UnitSystem = 1 Then
            a = 1 / (GeneralInfo.ConvDX ^ 2)
        Else : a = GeneralInfo.ConvE
        End If

        Dim E1 As Double = a

        Dim A1 As Single = Along
        Dim N_Long As Single = Nlong

        Dim conciso As concPopovic = New concPopovic()
        conciso.id = materialId
        ' Peak strain is fixed at 0.002; the confined material below gets identical inputs.
        conciso.inputconcrete(Concrete(ConcreteId).Fc * E1, 0.002, Concrete(ConcreteId).E * a)
        conciso.printmaterial(conciso.id)

        'confined concrete
        Dim concisoC As concPopovic = New concPopovic()
        concisoC.id = materialId + 1
        concisoC.inputconcrete(Concrete(ConcreteId).Fc * E1, 0.002, Concrete(ConcreteId).E * a)

        concisoC.printmaterial(concisoC.id)
        'longitudinal reinforcement
        Dim acciaio As steel01 = New steel01()
        acciaio.id = materialId + 2
        acciaio.inputsteel(RebarSteel(SteelRebarId).Fc * E1, RebarSteel(SteelRebarId).E * a)
        acciaio.printmaterial(acciaio.id)

        'section area reinforced concrete
        Dim mysect As concreteCirc = New concreteCirc()
        mysect.inputConcreteCircular(conciso.id, concisoC.id, acciaio.id, D * ul, hc * ul, N_Long, A1 * u2, Concrete(ConcreteId).E * a)

        Dim Ipoint As Double
        If hasSteelBeams Then
            For z = 1 To PositionedBeams.Count
                Dim myBeam As SteelBeam = PositionedBeams(z - 1).BM
                Dim accia As steel01 = New steel01()
                ' Profile materials take ids after the three base materials, so z=1 gets
                ' materialId+3.
                accia.id = materialId + 2 + z
                accia.inputsteel(myBeam.Fy * E1, myBeam.E * a)
                accia.printmaterial(accia.id)
                ' Type 0 becomes an I-beam and 1 a pipe; type 2 is a hollow section with D for
                ' both sides. Other types get a material but no shape.
                If myBeam.Type = 0 Then
                    mysect.InputIbeam(accia.id, myBeam.bf * ul, myBeam.D * ul, myBeam.tw * ul, myBeam.tf * ul, myBeam.E * a, myBeam.J * u)
                ElseIf myBeam.Type = 1 Then
                    mysect.InputPipe(accia.id, myBeam.D * ul, myBeam.tP * ul, myBeam.E * a)
                ElseIf myBeam.Type = 2 Then
                    mysect.InputHS(accia.id, myBeam.D * ul, myBeam.D * ul, myBeam.tP * ul, myBeam.E * a)
                End If
            Next
        End If
        'inerzia
        Ipoint += Concrete(ConcreteId).E * a / 1.4 * (Math.PI * (D * ul) ^ 4 / 64)

        mysect.PrintSection(sectionId, Ipoint)
        ' Stores the id written to OpenSees before sectionId is incremented for the next section.
        Me.OpenseesSectionid = sectionId
        sectionId += 1
        materialId += 3 + PositionedBeams.Count
    End Sub
    Public Sub adjustNumVertexes()

    End Sub

End Class
