' Models an octagonal concrete pile section, optionally composite with positioned steel beams,
' user-defined rebar layers and prestress data, whose width D drives every geometric result. Area,
' inertia, depth, perimeter and mass come from closed-form octagon formulas, with steel beams
' added, in most of them scaled by their modulus over the concrete modulus. The public fields are
' the editable state: ParametrizationConcreteSection copies them into SectionConcreteSection,
' ParametrizationConcreteDetailedSection must then run before GetChecks or GetChecksYY, and
' ParametrizationFromConcreteSection copies values back the other way. XML read and write persist
' the fields, GenerateSection prints OpenSees materials and a fibre section, and the 3D routines
' emit a nine-vertex octagon ring with index arrays offset by a caller-supplied vertexId.
Imports System.Xml


Friend Class ConcreteOctaSec
    Inherits HelixPile.ParentSection
    ''' <summary>
    ''' Type code written to XML as SectionType; ReadFromXML does not read it back, so it keeps this
    ''' initial value.
    ''' </summary>
    Public SectionType As Integer = 2
    ''' <summary>
    ''' Octagon width across flats: the area 0.828·D² and the side length D/(√2+1) used below both
    ''' follow from reading D this way.
    ''' </summary>
    Public D As Single
    Public hc As Single
    Public hcClear As Single
    Public ClearanceType As Integer
    ''' <summary>
    ''' Longitudinal bar count and single-bar area; ParametrizationConcreteSection places this same
    ''' bar set in both the top and bottom reinforcement sets.
    ''' </summary>
    Public Nlong As Single
    Public Along As Single
    Public Nbundle As Single
    Public Atrans As Single
    Public Strans As Single
    ''' <summary>
    ''' Ieq and Aeq are caches overwritten by getI and getA/getAbearing, and WriteToXML saves
    ''' whatever those calls last stored.
    ''' </summary>
    Public Ieq As Single
    Public Aeq As Single
    Public ConcreteId As Integer
    Public SteelRebarId As Integer
    Public nameLong As String
    Public nameTrans As String
    Public ShearSpace As Double
    ''' <summary>
    ''' Derived objects, rebuilt from the fields by the parametrization methods; the YY pair is
    ''' evaluated at an angle of π/2 for checks about the perpendicular axis.
    ''' </summary>
    Friend SectionConcreteSection As MOD_ConcreteSections.ConcreteSection
    Friend DetailedSection As MOD_ConcreteDetailSection.ConcreteDetailedSection
    Friend SectionConcreteSectionYY As MOD_ConcreteSections.ConcreteSection
    Friend DetailedSectionYY As MOD_ConcreteDetailSection.ConcreteDetailedSection
    Public hasUserDefinedReinforcement As Boolean
    ''' <summary>
    ''' Only read when hasUserDefinedReinforcement is True, and likewise PositionedBeams only when
    ''' hasSteelBeams is True.
    ''' </summary>
    Public UserRebars As New List(Of MOD_ConcreteSections.ReinforcementLayer)
    Public hasSteelBeams As Boolean
    Public PositionedBeams As New List(Of MOD_ConcreteSections.PositionedSteelBeam)
    Public PRS As New MOD_ConcreteSections.PrestressParameters


    Public SectionGraphics As New GraphicsConcreteOCta
    Public SideGraphics As New GraphicsConcreteOctaSide
    ''' <summary>
    ''' Buffer sizes for the 3D routines: 9 vertices (8 rim points plus the centre) × 3 coordinates
    ''' = 27, 8 fan triangles × 3 = 24 indices, 8 side quads × 2 triangles × 3 = 48, and 8 two-index
    ''' lines for both the rim and side wireframes.
    ''' </summary>
    Public numVertex As Integer = 9 * 3
    Public numIndices As Integer = 8 * 3
    Public numSideNdices As Integer = 8 * 2 * 3
    Public numWireIndices As Integer = 8 * 2
    Public numWireSideIndices As Integer = 8 * 2
    ' Constructor  
    Public Sub New(name)
        MyBase.New()
        Me.Name = name
        ConcreteId = 0
        ' Default bar names and areas come from the shared Rebars table, entry 3 for longitudinal
        ' bars and entry 1 for ties, so that table needs at least four entries when a section is
        ' constructed.
        nameLong = Rebars(3).Name
        nameTrans = Rebars(1).Name
        SteelRebarId = 0
        D = 50.0
        hc = 5.0
        Nlong = 20
        Along = Rebars(3).Ast
        Nbundle = 1
        Atrans = Rebars(1).Ast
        Strans = 10.0
        ShearSpace = 6
        ' Building SectionConcreteSection here means getConcreteSection and
        ' ParametrizationConcreteDetailedSection never see Nothing on a new instance.
        ParametrizationConcreteSection()
    End Sub
    'All Section Must run a similar sub whenever a material is changed in the library
    Public Overrides Function CheckMaterialIndexes()
        ' Clamps each material index to the last entry of the project library, so after a library
        ' entry is removed a section that pointed past the end uses the last material rather than
        ' indexing out of range.
        SteelRebarId = Math.Min(SteelRebarId, Project3D.RebarSteel.GetUpperBound(0))
        ConcreteId = Math.Min(ConcreteId, Project3D.Concrete.GetUpperBound(0))
    End Function
    Public Overrides Function getE()
        Return Concrete(ConcreteId).E
    End Function
    Public Overrides Function getI(Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Concrete moment of inertia from D alone; with D = 50: 0.828·2500 = 2070, /12 = 172.5,
        ' ×2500 = 431250, ×0.792893219 ≈ 341939.
        Ieq = 0.828 * D ^ 2 / 12 * D ^ 2 * 0.792893219
        If hasSteelBeams Then
            Dim Ix As Single
            Dim Iy As Single
            Dim rot As Single
            Dim A As Single
            Dim E As Single = Concrete(ConcreteId).E
            ' Each beam adds its modulus ratio times its inertia about the rotated axis ((Ix+Iy)/2
            ' + (Ix−Iy)/2·cos 2θ) plus the parallel-axis term A·y²; unlike getA, internal beams
            ' are included here.
            For i = 1 To PositionedBeams.Count
                Dim Ei_eq As Single = PositionedBeams(i - 1).BM.E
                Ix = PositionedBeams(i - 1).BM.Ixx
                Iy = PositionedBeams(i - 1).BM.Iyy
                ' Rotation is stored in degrees and converted to radians for Math.Cos, e.g. 90° →
                ' π/2, giving cos 2θ = −1 and so Iy.
                rot = PositionedBeams(i - 1).BM.Rotation / 360 * Math.PI * 2
                A = PositionedBeams(i - 1).BM.A
                Ieq = Ieq + Ei_eq / E * ((Ix + Iy) / 2 + (Ix - Iy) / 2 * Math.Cos(2 * rot) + A * PositionedBeams(i - 1).y ^ 2)
            Next
        End If
        Return Ieq
    End Function
    Public Overrides Function getA(Optional Isplugged As Boolean = False, Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Regular octagon area from the across-flats width; D = 50 gives 0.828·2500 = 2070.
        Aeq = 0.828 * D ^ 2
        'Add steel areas
        If hasSteelBeams Then
            Dim Ec As Single = Project3D.Concrete(ConcreteId).E
            For i = 1 To PositionedBeams.Count
                ' Only beams not flagged IsInternal add area, each transformed to concrete by
                ' E_beam/E_concrete; a beam with E eight times the concrete's and A = 10 adds 80.
                If Not PositionedBeams(i - 1).IsInternal Then
                    Dim Ei_eq As Single = PositionedBeams(i - 1).BM.E
                    Aeq = Aeq + Ei_eq / Ec * PositionedBeams(i - 1).BM.A
                End If
            Next
        End If
        Return Aeq
    End Function
    Public Overrides Function getAbearing(Optional Isplugged As Boolean = False, Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        Aeq = 0.828 * D ^ 2
        'Add steel areas
        If hasSteelBeams Then
            Dim Ec As Single = Project3D.Concrete(ConcreteId).E
            For i = 1 To PositionedBeams.Count
                If Not PositionedBeams(i - 1).IsInternal Then
                    ' Unlike getA, the bearing area adds the raw steel area with no modulus ratio.
                    Aeq = Aeq + PositionedBeams(i - 1).BM.A
                End If
            Next
        End If
        Return Aeq
    End Function


    Public Overrides Function getAbearingSoil(Optional Isplugged As Boolean = False)
        Return 0
    End Function

    ''' <summary>
    ''' Return the warping constant of the cross section
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function getOmega(Optional ByRef tampered As Object = False, Optional ByRef previousSectionid As Object = 0, Optional ByRef Li As Object = 0)
        Return 0
    End Function

    'Return a conventional elastic section
    Public Overrides Function getElasticSection(ByVal id As Object, ByVal scaleA As Object, ByVal scaleX As Object, ByVal scaleE As Object, ByVal scaleI As Object, Optional ByVal istapered As Object = False, Optional ByRef previoussectionid As Object = 0, Optional ByRef percentage As Object = 1)
        Dim psec As New ElasticSection()
        ' The same inertia and depth are passed for both axes, relying on the octagon being doubly
        ' symmetric; mass is scaled with the area factor.
        psec.inputElastic(id, scaleA * getA(), scaleE * getE(), scaleI * getI(), scaleI * getI(), getMass() * scaleA, scaleX * getD(), scaleX * getD())
        Return psec
    End Function

    Public Overrides Function getExternalMaterial()

        ' Returns 0 as soon as any beam is not internal; with no beams, or only internal ones, the
        ' result is 1.
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                If Not PositionedBeams(i - 1).IsInternal Then
                    Return 0
                End If
            Next i
            Return 1
        Else
            Return 1

        End If

    End Function
    Public Overrides Function getD(Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False) As Object
        Dim d1 As Single = D
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                ' Depth is the larger of D and the depth of any external beam that is not a
                ' wide-flange I-beam; D = 50 with an external pipe of depth 60 gives 60.
                If Not PositionedBeams(i - 1).IsInternal AndAlso PositionedBeams(i - 1).BM.Type <> ModMain.SteelSectionType.IBeam_WideFlange_H_AISC Then d1 = Math.Max(d1, PositionedBeams(i - 1).BM.D)
            Next i
        End If
        Return d1
    End Function

    Public Overrides Function getDside(Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional tampered As Boolean = False) As Object
        Dim d1 As Single = D
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                If Not PositionedBeams(i - 1).IsInternal AndAlso PositionedBeams(i - 1).BM.Type <> ModMain.SteelSectionType.IBeam_WideFlange_H_AISC Then d1 = Math.Max(d1, PositionedBeams(i - 1).BM.D)
            Next i
        End If
        Return d1
    End Function

    Public Overrides Function getPerimeter(Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Eight sides of length D/(√2+1); D = 50 gives 50/2.4142 ≈ 20.71 per side and ≈ 165.7 in
        ' all, which an external non-I-beam section replaces only if its own perimeter is larger.
        Dim p1 As Single = D / (Math.Sqrt(2) + 1) * 8
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                If Not PositionedBeams(i - 1).IsInternal AndAlso PositionedBeams(i - 1).BM.Type <> ModMain.SteelSectionType.IBeam_WideFlange_H_AISC Then p1 = Math.Max(p1, InterfaceAdditionalFunctions.steelBeamPerimeter(PositionedBeams(i - 1).BM))
            Next i
        End If
        Return p1
    End Function

    Function getVolume(ByRef isPlugged) As Object
        Return getA()
    End Function

    Public Overrides Function cloneMe()
        ' The constructor fills defaults from the Rebars table, which the assignments below then
        ' overwrite field by field.
        Dim csec As New ConcreteOctaSec(Name)
        csec.SectionType = SectionType
        csec.D = D
        csec.hc = hc
        csec.hcClear = hcClear
        csec.ClearanceType = ClearanceType
        csec.Nlong = Nlong
        csec.Along = Along
        csec.Nbundle = Nbundle
        csec.Atrans = Atrans
        csec.Strans = Strans
        csec.nameLong = nameLong
        csec.nameTrans = nameTrans
        csec.ConcreteId = ConcreteId
        csec.SteelRebarId = SteelRebarId
        csec.ShearSpace = ShearSpace
        csec.hasUserDefinedReinforcement = hasUserDefinedReinforcement
        If hasUserDefinedReinforcement Then
            For i = 1 To UserRebars.Count
                ' Layers and beams are copied through the copy helpers so the clone's lists hold
                ' their own entries.
                csec.UserRebars.Add(MOD_ConcreteSections.copyReinforcmentLayer(UserRebars(i - 1)))
            Next i
        End If
        csec.hasSteelBeams = hasSteelBeams
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                csec.PositionedBeams.Add(InterfaceAdditionalFunctions.copyPositionedSteelBeam(PositionedBeams(i - 1)))
            Next i
        End If
        ' Copies this section's prestress data into the clone's PRS; the receiver is the source.
        PRS.Copy(csec.PRS)
        ' Rebuilds the clone's SectionConcreteSection from the copied fields; its detailed
        ' sections stay Nothing until ParametrizationConcreteDetailedSection is called on it.
        csec.ParametrizationConcreteSection()
        Return csec
    End Function
    Public Overrides Sub DrawSection(ByRef illustration As PictureBox, ByRef graphics As Drawing.Graphics, Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        SectionGraphics.define(illustration, illustration.BackColor, False)
        ' Passes the octagon side length and a bar diameter derived from the bar area as √(4A/π),
        ' e.g. A = 1.0 gives ≈ 1.128.
        SectionGraphics.inputDrawdata(D, D / (Math.Sqrt(2) + 1), hc, Nbundle, Nlong, Math.Sqrt(Along * 4 / Math.PI), Nbundle, PositionedBeams, hasSteelBeams, hasUserDefinedReinforcement, UserRebars, PRS)
        SectionGraphics.rendering(graphics)

    End Sub
    Public Overrides Sub DrawSide(ByRef illustration As PictureBox, ByRef graphics As Drawing.Graphics, ByRef mybuffer As Drawing.BufferedGraphics, ByVal Lall As Single, ByVal DL As Single, ByVal Li As Single, ByVal scaleX As Single, ByVal scaleY As Single, ByVal pointofAxis As Single, Optional ByVal isNonPrismatic As Boolean = False, Optional ByVal previousSectionId As Integer = 0)
        SideGraphics.define(illustration, illustration.BackColor, True, mybuffer)
        ' Width and side length are scaled by GeneralInfo.ConvDX into drawing units before the
        ' side view is drawn.
        SideGraphics.inputDrawdata(D * GeneralInfo.ConvDX, D / (Math.Sqrt(2) + 1) * GeneralInfo.ConvDX, Lall, DL, pointofAxis, Li, scaleX, scaleY)
        SideGraphics.draw()
    End Sub


    Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
        x.WriteStartElement("NonHelicalSection")
        x.WriteAttributeString("ID", ID)
        x.WriteElementString("SectionType", SectionType)
        x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
        x.WriteElementString("Name", Name)
        x.WriteElementString("D", D)
        x.WriteElementString("hc", hc)
        x.WriteElementString("Nlong", Nlong)
        x.WriteElementString("Along", Along)
        x.WriteElementString("Nbundle", Nbundle)
        x.WriteElementString("Atrans", Atrans)
        x.WriteElementString("Strans", Strans)
        x.WriteElementString("Ieq", Ieq)
        x.WriteElementString("Aeq", Aeq)
        x.WriteElementString("ConcreteId", ConcreteId)
        x.WriteElementString("SteelRebarId", SteelRebarId)
        x.WriteElementString("nameLong", nameLong)
        x.WriteElementString("nameTrans", nameTrans)
        x.WriteElementString("ShearSpace", ShearSpace)
        x.WriteElementString("ClearanceType", ClearanceType)
        x.WriteElementString("hcClear", hcClear)
        x.WriteElementString("hasUserDefinedReinforcement", hasUserDefinedReinforcement)
        ' Reinforcement layers and beams are written right after their flags, and only when the
        ' flag is True, so ReadFromXML finds them as sibling elements.
        If hasUserDefinedReinforcement Then
            For i = 1 To UserRebars.Count
                InterfaceAdditionalFunctions.WriteReinforcementLayerXML(x, ID, UserRebars(i - 1))
            Next
        End If
        x.WriteElementString("hasSteelBeams", hasSteelBeams)
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                InterfaceAdditionalFunctions.WritePositionedSteelBeamXML(PositionedBeams(i - 1), x, ID)
            Next
        End If
        PRS.WriteXML(x, "PRS")
        x.WriteEndElement()
    End Sub

    Public Sub ReadFromXML(ByRef xL As XmlNode)

        ' Children are matched by local name, so element order does not matter and unknown
        ' elements such as SectionType or UnitSystem are skipped; beams and layers are appended to
        ' the existing lists for each matching element.
        For Each xmlPar As XmlNode In xL.ChildNodes
            Select Case xmlPar.LocalName
                Case Is = "Name"
                    Me.Name = xmlPar.InnerText
                Case Is = "D"
                    D = CSng(xmlPar.InnerText)
                Case Is = "hc"
                    hc = CSng(xmlPar.InnerText)
                Case Is = "Nlong"
                    Nlong = CSng(xmlPar.InnerText)
                Case Is = "Along"
                    Along = CSng(xmlPar.InnerText)
                Case Is = "Nbundle"
                    Nbundle = CSng(xmlPar.InnerText)
                Case Is = "Atrans"
                    Atrans = CSng(xmlPar.InnerText)
                Case Is = "Strans"
                    Strans = CSng(xmlPar.InnerText)
                Case Is = "Ieq"
                    Ieq = CSng(xmlPar.InnerText)
                Case Is = "Aeq"
                    Aeq = CSng(xmlPar.InnerText)
                Case Is = "ConcreteId"
                    ConcreteId = CInt(xmlPar.InnerText)
                Case Is = "SteelRebarId"
                    SteelRebarId = CInt(xmlPar.InnerText)
                Case Is = "nameLong"
                    nameLong = xmlPar.InnerText
                Case Is = "nameTrans"
                    nameTrans = xmlPar.InnerText
                Case Is = "ShearSpace"
                    ShearSpace = CDbl(xmlPar.InnerText)
                Case Is = "ClearanceType"
                    ClearanceType = CInt(xmlPar.InnerText)
                Case Is = "hcClear"
                    hcClear = CSng(xmlPar.InnerText)
                Case Is = "hasSteelBeams"
                    hasSteelBeams = CBool(xmlPar.InnerText)
                Case Is = "PositionedSteelBeam"
                    PositionedBeams.Add(New MOD_ConcreteSections.PositionedSteelBeam)
                    InterfaceAdditionalFunctions.ReadPositionedSteelBeamXML(PositionedBeams(PositionedBeams.Count - 1), xmlPar)
                Case Is = "hasUserDefinedReinforcement"
                    hasUserDefinedReinforcement = CBool(xmlPar.InnerText)
                Case Is = "ReinforcementLayer"
                    UserRebars.Add(New MOD_ConcreteSections.ReinforcementLayer)
                    InterfaceAdditionalFunctions.ReadReinforcementLayerXML(xmlPar, UserRebars(UserRebars.Count - 1))
                Case Is = "PrestressParameters"
                    PRS.ReadXML(xmlPar.ChildNodes)
            End Select
        Next
        ' Rebuilds the concrete section so it reflects the values just read.
        ParametrizationConcreteSection()
    End Sub

    Public Sub ParametrizationConcreteSection()
        ' Starts from a new ConcreteSection each time, so nothing from an earlier parametrization
        ' survives.
        SectionConcreteSection = New MOD_ConcreteSections.ConcreteSection(1)
        SectionConcreteSection.Name = Name
        SectionConcreteSection.Type = ModMain.ConcreteSectionType.CircularHelix
        SectionConcreteSection.ConcMatIndex = ConcreteId
        SectionConcreteSection.RebarMatIndex = SteelRebarId
        SectionConcreteSection.H = D
        SectionConcreteSection.RStop(0).C = hc
        ' ReDim leaves RStop with a single slot, which then receives a new ReinforcementSet that
        ' the following lines fill.
        ReDim SectionConcreteSection.RStop(0)
        SectionConcreteSection.RStop(0) = New MOD_ConcreteSections.ReinforcementSet
        ' Bar diameter is recovered from the bar area: Along = 3.14 gives √(12.56/π) ≈ 2.0.
        SectionConcreteSection.RStop(0).R.D = Math.Sqrt(Along * 4 / Math.PI)
        SectionConcreteSection.RStop(0).R.Name = nameLong
        SectionConcreteSection.RStop(0).R.Ast = Along
        SectionConcreteSection.RStop(0).N = Nlong
        SectionConcreteSection.RStop(0).C = hc
        ' The bottom set mirrors the top set with the same bars, count and cover.
        SectionConcreteSection.RSbot(0).R.D = Math.Sqrt(Along * 4 / Math.PI)
        SectionConcreteSection.RSbot(0).R.Name = nameLong
        SectionConcreteSection.RSbot(0).R.Ast = Along
        SectionConcreteSection.RSbot(0).N = Nlong
        SectionConcreteSection.RSbot(0).C = hc
        SectionConcreteSection.RSbot(0).Cclear = hcClear
        SectionConcreteSection.RStop(0).Cclear = hcClear
        SectionConcreteSection.ClearanceType = ClearanceType
        SectionConcreteSection.Rv.Ast = Atrans
        SectionConcreteSection.Rv.Name = nameTrans
        SectionConcreteSection.Rv.D = Math.Sqrt(Atrans * 4 / Math.PI)
        SectionConcreteSection.UseUserRebars = hasUserDefinedReinforcement
        If hasUserDefinedReinforcement Then
            ' Layers are deep-copied, so later edits to UserRebars do not reach this section until
            ' it is rebuilt.
            SectionConcreteSection.UserRebars.Clear()
            For i = 1 To UserRebars.Count
                SectionConcreteSection.UserRebars.Add(New MOD_ConcreteSections.ReinforcementLayer)
                SectionConcreteSection.UserRebars(i - 1) = MOD_ConcreteSections.copyReinforcmentLayer(UserRebars(i - 1))
            Next i
        End If
        SectionConcreteSection.HasSteelBeams = hasSteelBeams
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                SectionConcreteSection.SteelBMS.Add(InterfaceAdditionalFunctions.copyPositionedSteelBeam(PositionedBeams(i - 1)))
            Next i
        End If
        PRS.Copy(SectionConcreteSection.PRS)
    End Sub

    ''' <summary>
    ''' Inverse of ParametrizationConcreteSection: longitudinal data is taken from the top set only,
    ''' and Nbundle, Strans and ShearSpace are left as they are.
    ''' </summary>
    Friend Sub ParametrizationFromConcreteSection(ByRef concretesection As MOD_ConcreteSections.ConcreteSection)
        Name = concretesection.Name
        D = concretesection.H
        hc = concretesection.RStop(0).C
        Along = concretesection.RStop(0).R.Ast
        Nlong = concretesection.RStop(0).N
        nameLong = concretesection.RStop(0).R.Name
        Atrans = concretesection.Rv.Ast
        nameTrans = concretesection.Rv.Name
        ConcreteId = concretesection.ConcMatIndex
        SteelRebarId = concretesection.RebarMatIndex
        hcClear = concretesection.RStop(0).Cclear
        ClearanceType = concretesection.ClearanceType
        ' Both lists are cleared before refilling, so repeated calls do not accumulate entries,
        ' and a Nothing list on the source leaves them empty.
        UserRebars.Clear()
        hasUserDefinedReinforcement = concretesection.UseUserRebars
        If hasUserDefinedReinforcement Then
            If Not concretesection.UserRebars Is Nothing Then
                For i = 1 To concretesection.UserRebars.Count
                    UserRebars.Add(MOD_ConcreteSections.copyReinforcmentLayer(concretesection.UserRebars(i - 1)))
                Next i
            End If
        End If
        PositionedBeams.Clear()
        hasSteelBeams = concretesection.HasSteelBeams
        If hasSteelBeams Then
            If Not concretesection.SteelBMS Is Nothing Then
                For i = 1 To concretesection.SteelBMS.Count
                    PositionedBeams.Add(InterfaceAdditionalFunctions.copyPositionedSteelBeam(concretesection.SteelBMS(i - 1)))
                Next i
            End If
        End If
        concretesection.PRS.Copy(PRS)
    End Sub

    ''' <summary>
    ''' SectionConcreteSection must already hold the current fields: the strengths are set from the
    ''' project materials, reduced to design values by the chosen code, and used to build the
    ''' detailed section at angle 0 and its envelope.
    ''' </summary>
    Public Sub ParametrizationConcreteDetailedSection(ConcCodeIndex)
        DetailedSection = New MOD_ConcreteDetailSection.ConcreteDetailedSection
        Dim PHI_mat As Double = GFRP_DesignCode.Return_PHI_MAT(True, True)
        SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        SectionConcreteSection.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))
        DetailedSection.SetFromConcreteSection(SectionConcreteSection, 0, True, True, True, 0, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        DetailedSection.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, SectionConcreteSection, ConcreteCodes(ConcCodeIndex), PHI_mat, Project3D.GeneralInfo)
        ' The YY section is copied from the prepared XX section, given its strengths again, and
        ' evaluated at π/2 so checks about the other axis have their own envelope.
        SectionConcreteSectionYY = New MOD_ConcreteSections.ConcreteSection(1)
        SectionConcreteSection.Copy(SectionConcreteSectionYY)
        SectionConcreteSectionYY.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        SectionConcreteSectionYY.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))
        DetailedSectionYY = New MOD_ConcreteDetailSection.ConcreteDetailedSection
        DetailedSectionYY.SetFromConcreteSection(SectionConcreteSectionYY, Math.PI / 2, True, True, True, 0, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        DetailedSectionYY.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, SectionConcreteSectionYY, ConcreteCodes(ConcCodeIndex), PHI_mat, Project3D.GeneralInfo, False, True, Math.PI / 2)
    End Sub

    Public Function GetChecks(ByVal Myl, ByVal Fstr1)
        ' DetailedSection is Nothing until ParametrizationConcreteDetailedSection has run, so
        ' calling this first raises a NullReferenceException; the same holds for GetChecksYY.
        Return DetailedSection.GetChecks(Myl, Fstr1)
    End Function
    Public Function GetChecksYY(ByVal Myl, ByVal Fstr1)
        Return DetailedSectionYY.GetChecks(Myl, Fstr1)
    End Function

    Public Function getConcreteSection()
        Return SectionConcreteSection
    End Function
    Public Function getDetailedSection()
        Return DetailedSection
    End Function
    Public Function getDetailedSectionYY()
        Return DetailedSectionYY
    End Function
    Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
        ' Units are converted inside the concrete section and then copied back, so only the fields
        ' ParametrizationFromConcreteSection reads are converted.
        SectionConcreteSection.ModifyUnits(U, DoRound)
        ParametrizationFromConcreteSection(SectionConcreteSection)
    End Sub

    ''' <summary>
    ''' Summarize the properties of the concrete section
    ''' </summary>
    ''' <param name="Type"></param>
    ''' <returns></returns>
    Function quickSummary(ByVal Type As Integer)
        Dim summary As String
        ' Type selects the text: 0 and 2 give labels, 1 gives the shape name and 3 gives the width
        ' with its unit; any other value returns Nothing.
        If Type = 0 Then
            summary = " Section "
        ElseIf Type = 1 Then
            If hasSteelBeams And PositionedBeams.Count > 0 Then
                Dim txt As String = ""
                For i = 1 To PositionedBeams.Count
                    txt = txt & ", " & PositionedBeams(i - 1).BM.DES
                Next i
                summary = "Composite Octagon Concrete"
            Else
                summary = " Octagon Concrete"
            End If
        ElseIf Type = 2 Then
            summary = "Section Dimensions"
        ElseIf Type = 3 Then
            summary = "D=" & D & GeneralInfo.UnitD
        End If
        Return summary
    End Function

    Public Overrides Function getSectionDescription(Optional ByVal istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0)
        ' A 3×2 table with a label in column 0 and a value in column 1 for shape, dimensions and
        ' reinforcement.
        Dim SectionDescription(2, 1) As String
        SectionDescription(0, 0) = "Shape"
        If hasSteelBeams And PositionedBeams.Count > 0 Then
            Dim txt As String = ""
            For i = 1 To PositionedBeams.Count
                txt = txt & ", " & PositionedBeams(i - 1).BM.DES
            Next i
            SectionDescription(0, 1) = "Composite Octagon Concrete section with" & txt
        Else
            SectionDescription(0, 1) = " Octagon Concrete section"
        End If
        SectionDescription(1, 0) = "Section Dimensions"
        SectionDescription(1, 1) = "D=" & CStr(D) & GeneralInfo.UnitD
        SectionDescription(2, 0) = "Section Reinforcement"
        If Not hasUserDefinedReinforcement Then
            ' For Nlong = 20 the value reads "20 " followed by the longitudinal bar name.
            SectionDescription(2, 1) = CStr(Nlong) & " " & nameLong
        Else
            SectionDescription(2, 1) = "User Defined"
        End If

        Return SectionDescription
    End Function


    Function getMass()
        ' Concrete weight per unit length is area times unit weight; every beam, internal or not,
        ' adds its area times the unit weight of the first Steel entry, and the total is divided
        ' by the water unit weight times ConvG.
        Dim gc As Double = (0.828 * D ^ 2 * Concrete(ConcreteId).g)
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                gc = gc + Steel(0).g * PositionedBeams(i - 1).BM.A
            Next i
        End If
        Return gc / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
    End Function
    'Opensees Specific
    Sub GenerateSection(ByRef sectionId As Integer, ByRef materialId As Integer)
        ' L2 holds ConvDX⁴ and L4 holds ConvDX²: L4 scales the rebar area and L2 scales the
        ' torsion constant J.
        Dim L2 As Double = GeneralInfo.ConvDX ^ 4
        Dim L4 As Double = GeneralInfo.ConvDX ^ 2
        Dim L As Double = GeneralInfo.ConvDX
        Dim scaF As Double
        ' For UnitSystem 1 stresses are divided by ConvDX², otherwise they are scaled by ConvE.
        If GeneralInfo.UnitSystem = 1 Then
            scaF = 1 / GeneralInfo.ConvDX ^ 2 ' Standard to OP if N*cm
        Else
            scaF = GeneralInfo.ConvE ' Same Units 
        End If
        'Produce Steel01 material
        Dim Asrebar As Single = Along
        Dim Nrebar As Single = Nlong
        'section Materials
        'Concrete cover
        Dim cmatid As Integer = materialId
        Dim concretecover As New concPopovic
        concretecover.id = cmatid
        concretecover.inputconcrete(Concrete(ConcreteId).Fc * scaF, 0.002 * 1, Concrete(ConcreteId).E * scaF)
        concretecover.printmaterial(concretecover.id)
        'lonfitudinal rebars, grouped
        Dim lrebarid = cmatid + 1
        Dim lrebar As New concPopovic
        lrebar.id = lrebarid
        lrebar.inputconcrete(Concrete(ConcreteId).Fc * scaF, 0.002 * 1, Concrete(ConcreteId).E * scaF)
        lrebar.printmaterial(lrebar.id)
        Dim lreid = lrebarid + 1
        Dim lre As New steel01
        lre.id = lreid
        lre.inputsteel(RebarSteel(SteelRebarId).Fc * scaF, RebarSteel(SteelRebarId).E * scaF)
        lre.printmaterial(lre.id)
        Dim Ic As New concreteCirc
        ' Inputs for the circular fibre section: the three material ids, width and cover scaled by
        ' L, bar count and bar area scaled by L4.
        Ic.inputConcreteCircular(concretecover.id, lrebar.id, lre.id, D * L, hc * L, Nrebar, Asrebar * L4, Concrete(ConcreteId).E * scaF)
        If hasSteelBeams Then
            'Define steel fibers Materials
            For i = 1 To PositionedBeams.Count
                Dim BM As SteelBeam = PositionedBeams(i - 1).BM
                Dim Stfib As New steel01
                Stfib.id = lreid + i
                Stfib.inputsteel(BM.Fy * scaF, BM.E * scaF)
                Stfib.printmaterial(Stfib.id)
                ' Only I-beam, pipe and HSS beams add fibres; any other type still gets its steel
                ' material printed but adds no geometry.
                If BM.Type = ModMain.SteelSectionType.IBeam_WideFlange_H_AISC Then
                    Ic.InputIbeam(Stfib.id, BM.bf * L, BM.D * L, BM.tw * L, BM.tf * L, BM.E * scaF, BM.J * L2)
                ElseIf BM.Type = ModMain.SteelSectionType.Pipe Then
                    Ic.InputPipe(Stfib.id, BM.D * L, BM.tP * L, BM.E * scaF)
                ElseIf BM.Type = ModMain.SteelSectionType.HSS Then
                    Ic.InputHS(Stfib.id, BM.D * L, BM.D * L, BM.tP * L, BM.E * scaF)
                End If
            Next
        End If
        Dim EI_sec As Double
        ' Section stiffness uses the circular inertia πD⁴/64 with E divided by 1.4; EI_sec starts
        ' at zero, so only this term counts.
        EI_sec = EI_sec + Concrete(ConcreteId).E * scaF / 1.4 * (Math.PI * D ^ 4 / 64)
        Ic.PrintSection(sectionId, EI_sec)
        OpenseesSectionid = sectionId
        ' sectionId and materialId are ByRef and are advanced so the caller's next section and
        ' materials get unused ids.
        sectionId = sectionId + 1
        materialId = materialId + 3 + PositionedBeams.Count
    End Sub
    Public Function DrawSection3D(ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional ByVal color = 0)
        Dim rend As New SectionGraphicsStorage
        rend.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        rend.Wirevertices = SectionWireVertices(xc, yc, zc, thetax, thetay, thetaz, wireOffset)
        rend.Sectionindices = SectionIndices(vertexId)
        rend.Sectioncolors = SectionColors(color)
        rend.Wireindices = WireIndices(vertexId)
        rend.Wirecolors = WireColors()
        ' Side faces join this ring to the ring emitted just before it, so they are only built
        ' when a previous section exists at vertexId − 9.
        If connectWithPrevious Then
            rend.SideIndices = SideIndices(vertexId)
            rend.WireSideIndices = WireSideIndices(vertexId)
        End If
        rend.renderingstyle = 1
        Return rend
    End Function
    Function SectionVertices(ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        Dim n As Integer = 8
        Dim vertex(((n + 1) * 3 - 1)) As Single
        Dim RR As Double = D * GeneralInfo.ConvDX
        For i = 1 To n
            ' Rim vertex i lies at angle i/8·2π on a circle of radius D·ConvDX/2, so i = 8 falls
            ' at angle 0 and the drawn corners span D.
            vertex(3 * (i - 1)) = xc + RR / 2 * Math.Cos(i / n * 2 * Math.PI)
            vertex(3 * (i - 1) + 1) = yc + RR / 2 * Math.Sin(i / n * 2 * Math.PI)
            vertex(3 * (i - 1) + 2) = zc
        Next i
        ' The centre is stored last, at index 8, and serves as the hub of the triangle fan in
        ' SectionIndices.
        vertex(3 * n) = xc
        vertex(3 * n + 1) = yc
        vertex(3 * n + 2) = zc
        ' vertex.Count/3 = 9, so the centre is rotated too; because it is the pivot it stays in
        ' place.
        For i = 1 To vertex.Count / 3
            rotatePoint(vertex(3 * (i - 1)), vertex(3 * (i - 1) + 1), vertex(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next i
        Return vertex
    End Function
    Function SectionIndices(ByVal vertexId)
        Dim n As Integer = 8
        Dim index(n * 3 - 1) As Integer
        ' Fan triangle i is (centre, rim i−1, rim i); with vertexId = 0 the first is (8, 0, 1),
        ' and the closing triangle below is (8, 7, 0).
        For i = 1 To n - 1
            index(3 * (i - 1)) = vertexId + n
            index(3 * (i - 1) + 1) = vertexId + i - 1
            index(3 * (i - 1) + 2) = vertexId + i
        Next i
        index(3 * (n - 1)) = vertexId + n
        index(3 * (n - 1) + 1) = vertexId + n - 1
        index(3 * (n - 1) + 2) = vertexId + 0
        Return index
    End Function
    Function SectionColors(ByVal color)
        Dim n As Integer = 8
        Dim colors(((n + 1) * 3 - 1)) As Single
        ' Color 0 gives nine grey triples, 0.6627 + 0.23·sin(iπ/9), from ≈ 0.89 mid-ring down to
        ' 0.6627 at the centre (i = 9); any other value gives red, 0.7 − 0.15·cos(2πi/9), with
        ' green and blue at zero.
        If color = 0 Then
            For i = 1 To n + 1
                colors(3 * i - 3) = 0.6627450980392157 + Math.Sin(i * Math.PI / (n + 1)) * 0.23
                colors(3 * i - 2) = 0.6627450980392157 + Math.Sin(i * Math.PI / (n + 1)) * 0.23
                colors(3 * i - 1) = 0.6627450980392157 + Math.Sin(i * Math.PI / (n + 1)) * 0.23
            Next i
        Else
            For i = 1 To n + 1
                colors(3 * i - 3) = 0.7 - Math.Cos(i * 2 * Math.PI / (n + 1)) * 0.15
                colors(3 * i - 2) = 0.0
                colors(3 * i - 1) = 0.0
            Next i
        End If
        Return colors
    End Function

    Function SideIndices(ByVal vertexId)
        Dim n As Integer = 8
        Dim index(((n * 6) - 1)) As Integer
        ' The previous ring starts 9 vertices earlier, so each rim edge becomes two triangles
        ' joining vertex i of this ring with vertex i−9.
        Dim I0 As Integer = n + 1
        For i = 1 To n - 1
            ' With vertexId = 9 and i = 1 the triangles are (9, 10, 0) and (0, 1, 10); the block
            ' after the loop closes the edge between rim vertices 7 and 0.
            index(6 * (i - 1)) = vertexId + (i - 1)
            index(6 * (i - 1) + 1) = vertexId + i
            index(6 * (i - 1) + 2) = vertexId + i - 1 - I0
            index(6 * (i - 1) + 3) = vertexId + i - 1 - I0
            index(6 * (i - 1) + 4) = vertexId + i - I0
            index(6 * (i - 1) + 5) = vertexId + i
        Next i
        index(6 * (n - 1)) = vertexId + 0
        index(6 * (n - 1) + 1) = vertexId + n - 1
        index(6 * (n - 1) + 2) = vertexId + 0 - I0
        index(6 * (n - 1) + 3) = vertexId + 0 - I0
        index(6 * (n - 1) + 4) = vertexId + n - 1 - I0
        index(6 * (n - 1) + 5) = vertexId + n - 1
        Return index
    End Function
    Function SectionWireVertices(ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal offset)
        Dim n As Integer = 8
        Dim vertex(((n + 1) * 3 - 1)) As Single
        ' The wire ring is widened by offset/2 in diameter, so each rim point sits offset/4
        ' further out than the solid ring and the outline is not hidden by the faces.
        Dim RR As Double = (D * GeneralInfo.ConvDX + offset / 2)
        For i = 1 To n
            vertex(3 * (i - 1)) = xc + RR / 2 * Math.Cos(i / n * 2 * Math.PI)
            vertex(3 * (i - 1) + 1) = yc + RR / 2 * Math.Sin(i / n * 2 * Math.PI)
            vertex(3 * (i - 1) + 2) = zc
        Next i
        vertex(3 * n) = xc
        vertex(3 * n + 1) = yc
        vertex(3 * n + 2) = zc
        For i = 1 To vertex.Count / 3
            rotatePoint(vertex(3 * (i - 1)), vertex(3 * (i - 1) + 1), vertex(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next i
        Return vertex
    End Function
    Function WireIndices(ByVal vertexId)
        Dim n As Integer = 8
        Dim index(n * 2 - 1) As Integer
        ' Eight rim segments (i−1, i), with the last pair (0, 7) closing the octagon; the centre
        ' vertex is not used.
        For i = 1 To n - 1
            index(2 * (i - 1)) = vertexId + i - 1
            index(2 * (i - 1) + 1) = vertexId + i
        Next i
        index(2 * (n - 1)) = vertexId + 0
        index(2 * (n - 1) + 1) = vertexId + n - 1
        Return index
    End Function
    Function WireColors()
        Dim n As Integer = 8
        Dim colors(((n + 1) * 3 - 1)) As Single
        ' All nine wire vertices are black.
        For i = 1 To n + 1
            colors(3 * i - 3) = 0.0
            colors(3 * i - 2) = 0.0
            colors(3 * i - 1) = 0.0
        Next i
        Return colors
    End Function
    Function WireSideIndices(ByVal vertexId)
        Dim n As Integer = 8
        Dim index(n * 2 - 1) As Integer
        ' Each of the eight rim vertices gets a line to the matching vertex of the previous ring,
        ' nine indices earlier.
        For i = 1 To n
            index(2 * (i - 1)) = vertexId + (i - 1)
            index(2 * (i - 1) + 1) = vertexId + (i - 1) - (n + 1)
        Next i
        Return index
    End Function
    Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        ' Rotation happens about (xc, yc, zc) in radians: the point is moved to the origin, turned
        ' about z, then x, then y, and moved back, and changing that order changes the result for
        ' combined angles.
        x = x - xc
        y = y - yc
        z = z - zc
        Dim newx As Single, newy As Single, newz As Single
        'Rotate On z axis
        If thetaz <> 0 Then
            newx = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            newy = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = newx
            y = newy
        End If
        'Rotate On x axis
        If thetax <> 0 Then
            newy = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            newz = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = newz
            y = newy
        End If
        'Rotate On y axis
        If thetay <> 0 Then
            newz = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            newx = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = newx
            z = newz
        End If
        x = x + xc
        y = y + yc
        z = z + zc
    End Sub
    Sub adjustNumVertexes()
    End Sub
End Class
