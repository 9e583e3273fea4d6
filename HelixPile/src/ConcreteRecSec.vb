' Models a rectangular concrete section, optionally composite with embedded steel shapes, and
' supplies its stiffness, area, size, mass, drawings, XML form and analysis input. Geometry and
' reinforcement live in public fields, which are set by the constructor, WizardInput, ReadFromXML
' or ParametrizationFromConcreteSection. ParametrizationConcreteSection then copies those fields
' into SectionConcreteSection. ParametrizationConcreteDetailedSection builds the XX and YY
' detailed sections from SectionConcreteSection, and GetChecks and GetChecksYY only answer after
' that has run. The property getters turn steel shapes into concrete-equivalent amounts with the
' ratio of the steel and concrete moduli, and they store results in the shared Ieq and Aeq fields.
Imports System.Xml

'''<summary> 
''' Represent a concrete rectangular section
''' </summary>
Partial Friend Class ConcreteRecSec
    Inherits ParentSection
    ''' <summary>
    ''' 0 marks a plain section and 1 a composite one. The value is copied by cloneMe and
    ''' round-tripped through XML, but no calculation here branches on it.
    ''' </summary>
    Public SectionType As Integer = 1 '0 Section, 1 Composite Section
    ''' <summary>
    ''' W is the width and H is the height. SectionVertices lays H along x and W along y, and
    ''' quickSummary prints W as "B". hcH is the cover passed as C to both the top and bottom
    ''' reinforcement sets. ClearanceType and hcClear are passed straight into
    ''' SectionConcreteSection.
    ''' </summary>
    Public W!, H!, hcH!, hcW!, hcClear!, ClearanceType%
    ''' <summary>
    ''' These are bar counts and diameters per face. Only the top and bottom values reach
    ''' SectionConcreteSection and GenerateSection. The left and right values are used for drawing
    ''' and XML only.
    ''' </summary>
    Public NlongTop!, NlongBottom!, NlongLeft!, NlongRight!, DlongTop!, DlongBottom!, DlongRight!, DlongLeft!
    ''' <summary>
    ''' Atrans is the area of one shear link and Strans is stored alongside it. ReadFromXML may
    ''' overwrite Atrans from the rebar catalog entry named by NameTrans.
    ''' </summary>
    Public Atrans!, Strans!
    Private NameTrans$
    ''' <summary>
    ''' Ieq and Aeq are caches written by getI, getIz, getA and getAbearing. Each field holds the
    ''' result of whichever of those methods ran last.
    ''' </summary>
    Public Nstirrups As Integer, Ieq!, Aeq!
    Public ConcreteId As Integer, SteelRebarId As Integer, ShearSpace!
    Public NameLongTop$, NameLongBottom$

    ' Section representation for Opensees  
    Friend SectionConcreteSection As ConcreteSection
    ''' <summary>
    ''' This is Nothing until ParametrizationConcreteDetailedSection runs. GetChecks and
    ''' getDetailedSection depend on it.
    ''' </summary>
    Friend DetailedSection As ConcreteDetailedSection
    ''' <summary>
    ''' This is a copy of SectionConcreteSection made in ParametrizationConcreteDetailedSection. Its
    ''' detailed section is built at an angle of PI/2, which covers the other bending axis.
    ''' </summary>
    Friend SectionConcreteSectionYY As ConcreteSection
    Friend DetailedSectionYY As ConcreteDetailedSection

    ' Optionally the user can specify rebars manually instead of using the proposed default convention
    Public hasUserDefinedReinforcement As Boolean
    ''' <summary>
    ''' These layers replace the default top and bottom bar convention only while
    ''' hasUserDefinedReinforcement is True. cloneMe, WriteToXML and ParametrizationConcreteSection
    ''' all skip them when the flag is False.
    ''' </summary>
    Public UserRebars As New List(Of ReinforcementLayer)

    ' Additional Steel Beams Embedded in the SectionShape
    Public hasSteelBeams As Boolean
    ''' <summary>
    ''' Every getter loop below reads these beams only when hasSteelBeams is True. A non-empty list
    ''' with the flag False is ignored in the section properties.
    ''' </summary>
    Public PositionedBeams As New List(Of PositionedSteelBeam)

    ' Section graphics:
    Public SectionGraphics As New GraphicsConcreteRec
    Public SideGraphics As New GraphicsConcreteRecSide
    Public PRS As New PrestressParameters
    ''' <summary>
    ''' These counts match the buffers built below. SectionVertices returns 12 floats (four xyz
    ''' vertices), SectionIndices returns 4 entries, SideIndices returns 16, and WireIndices and
    ''' WireSideIndices return 8 each.
    ''' </summary>
    Public numVertex As Integer = 12
    Public numIndices As Integer = 4
    Public numSideNdices As Integer = 16
    Public numWireIndices As Integer = 8
    Public numWireSideIndices As Integer = 8

    ''' <summary>
    ''' The defaults give a 20 by 30 section with four Rebars(3) bars top and bottom and links of
    ''' Rebars(1) at spacing 10. That needs the Rebars catalog to hold at least four entries. The
    ''' final call builds SectionConcreteSection, so a new object is ready for the concrete-section
    ''' methods.
    ''' </summary>
    Public Sub New(ByVal name As Object) 'Implemented
        Me.Name = name
        Me.ConcreteId = 0
        Me.SteelRebarId = 0
        Me.W = 20
        Me.H = 30
        Me.hcH = 1
        Me.hcW = 1
        Me.NlongTop = 4
        Me.NlongBottom = 4
        Me.NlongLeft = 0
        Me.NlongRight = 0
        Me.DlongTop = Rebars(3).D
        Me.DlongBottom = Rebars(3).D
        Me.DlongRight = 0
        Me.DlongLeft = 0
        Me.NameLongTop = Rebars(3).Name
        Me.NameLongBottom = Rebars(3).Name
        Me.NameTrans = Rebars(1).Name
        Me.Atrans = Rebars(1).Ast
        Me.Strans = 10
        Me.Nstirrups = 1
        Me.ShearSpace = 6
        Me.ParametrizationConcreteSection()
    End Sub

    ''' <summary>
    ''' Clamps both material indexes to the last valid entry of their arrays. For example,
    ''' ConcreteId 5 with three concrete entries (upper bound 2) becomes 2. Negative indexes are
    ''' left as they are.
    ''' </summary>
    Public Overrides Function CheckMaterialIndexes()
        Me.SteelRebarId = Math.Min(Me.SteelRebarId, Project3D.RebarSteel.GetUpperBound(0))
        Me.ConcreteId = Math.Min(Me.ConcreteId, Project3D.Concrete.GetUpperBound(0))
    End Function
    Public Overrides Function getE()
        Return Concrete(Me.ConcreteId).E
    End Function
    Public Overrides Function getI(Optional percentage As Single = 1.0, Optional previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False) 'Implemented
        ' The gross moment of inertia about the axis parallel to W is W·H³/12; for 20 by 30 that
        ' is 20·27000/12 = 45000.
        Ieq = Me.W * Me.H ^ 3 / 12
        If Me.hasSteelBeams Then
            Dim Ig As Single
            Dim eConc As Single = Concrete(Me.ConcreteId).E
            Dim eSteel As Single, Ixx As Single, Iyy As Single, thetap As Single
            For i = 1 To Me.PositionedBeams.Count
                eSteel = Me.PositionedBeams(i - 1).BM.E
                Ixx = Me.PositionedBeams(i - 1).BM.Ixx
                Iyy = Me.PositionedBeams(i - 1).BM.Iyy
                ' The beam rotation is stored in degrees and converted to radians. A rotation of
                ' 90 gives thetap = π/2.
                thetap = Me.PositionedBeams(i - 1).BM.Rotation / 360.0 * PI * 2.0
                Ig = Me.PositionedBeams(i - 1).BM.A
                ' The beam's inertia is rotated to the section axes, shifted by A·y²
                ' (parallel-axis term) and scaled by the modular ratio. For example, with Ixx 100,
                ' Iyy 40, rotation 0, A 10, y 5 and a ratio of 8, the addition is 8·(100 + 250) =
                ' 2800. Internal beams are included too, unlike in getA.
                Ieq += eSteel / eConc * ((Ixx + Iyy) / 2 + (Ixx - Iyy) / 2 * Math.Cos(2 * thetap) + Ig * Me.PositionedBeams(i - 1).y ^ 2)
            Next
        End If
        Return Ieq
    End Function

    Public Function getIz(Optional percentage As Single = 1.0, Optional previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False) 'Implemented
        ' The inertia about the other axis is W³·H/12; for 20 by 30 that is 8000·30/12 = 20000.
        ' The result overwrites the same Ieq field that getI uses.
        Ieq = Me.W ^ 3 * Me.H / 12
        If Me.hasSteelBeams Then
            Dim Ig As Single
            Dim eConc As Single = Concrete(Me.ConcreteId).E
            Dim eSteel As Single, Ixx As Single, Iyy As Single, thetap As Single
            For i = 1 To Me.PositionedBeams.Count
                eSteel = Me.PositionedBeams(i - 1).BM.E
                Ixx = Me.PositionedBeams(i - 1).BM.Ixx
                Iyy = Me.PositionedBeams(i - 1).BM.Iyy
                ' Adding π/2 swaps the roles of Ixx and Iyy, so an unrotated beam contributes Iyy
                ' here (cos 2θ = −1). The distance term then uses the beam's x offset instead of
                ' y.
                thetap = PI / 2 + Me.PositionedBeams(i - 1).BM.Rotation / 360.0 * PI * 2.0
                Ig = Me.PositionedBeams(i - 1).BM.A
                Ieq += eSteel / eConc * ((Ixx + Iyy) / 2 + (Ixx - Iyy) / 2 * Math.Cos(2 * thetap) + Ig * Me.PositionedBeams(i - 1).x ^ 2)
            Next
        End If
        Return Ieq
    End Function
    ''' <summary>
    ''' A rectangular concrete section always reports zero for this property.
    ''' </summary>
    Public Overrides Function getOmega(Optional ByRef tampered As Object = False, Optional ByRef previousSectionid As Object = 0, Optional ByRef Li As Object = 0)
        Return 0
    End Function
    Public Overrides Function getA(Optional Isplugged As Boolean = False, Optional percentage As Single = 1.0, Optional previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False) 'Implemented
        ' Only beams not flagged IsInternal are added, each scaled by eSteel/eConc. A 20 by 30
        ' section (600) with one external beam of area 10 and a ratio of 8 gives 680.
        Aeq = Me.W * Me.H
        If Me.hasSteelBeams Then
            Dim eConc As Single = Concrete(Me.ConcreteId).E
            For i = 1 To Me.PositionedBeams.Count
                If Not Me.PositionedBeams(i - 1).IsInternal Then
                    Dim eSteel As Single = Me.PositionedBeams(i - 1).BM.E
                    Aeq += eSteel / eConc * Me.PositionedBeams(i - 1).BM.A
                End If
            Next
        End If
        Return Aeq
    End Function
    Public Overrides Function getAbearing(Optional Isplugged As Boolean = False, Optional percentage As Single = 1.0, Optional previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False)
        ' This is the same sum as getA, but external steel areas are added at full value without
        ' the modular ratio. The 600 plus 10 example gives 610. eConc is not used by the sum.
        Aeq = Me.W * Me.H
        If Me.hasSteelBeams Then
            Dim eConc As Single = Concrete(Me.ConcreteId).E
            For i = 1 To Me.PositionedBeams.Count
                If Not Me.PositionedBeams(i - 1).IsInternal Then
                    Aeq += Me.PositionedBeams(i - 1).BM.A
                End If
            Next
        End If
        Return Aeq
    End Function
    ''' <summary>
    ''' No soil-bearing area is reported for this section.
    ''' </summary>
    Public Overrides Function getAbearingSoil(Optional Isplugged As Boolean = False)
        Return 0
    End Function
    ''' <summary>
    ''' Builds an elastic section whose properties are each scaled by their factor. Both inertias
    ''' use scaleI and mass follows scaleA. Because getIz runs after getI, Ieq ends up holding the
    ''' getIz value.
    ''' </summary>
    Public Overrides Function getElasticSection(id As Object, scaleA As Object, scaleX As Object, scaleE As Object, scaleI As Object, Optional istapered As Object = False, Optional ByRef previoussectionid As Object = 0, Optional ByRef percentage As Object = 1) As Object
        ' for use with non linear spring elements
        Dim st As New ElasticSection
        st.inputElastic(id, scaleA * getA(), scaleE * getE(), scaleI * getI(), scaleI * getIz(), scaleA * getMass(), scaleX * getD(), scaleX * getDside())
        Return st
    End Function
    ''' <summary>
    ''' The volume is reported as the equivalent area from getA, so it carries that method's
    ''' modular-ratio scaling.
    ''' </summary>
    Public Function getVolume(ByRef isPlugged)
        Return getA()
    End Function

    Public Overrides Function getD(Optional percentage As Single = 1.0, Optional previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False)  'Implemented
        ' The width starts at W and grows to the depth of any external beam whose Type is
        ' non-zero. Type 0 is the shape GenerateSection feeds to InputIbeam, and it never widens
        ' the result.
        Dim maxD As Single = Me.W
        If Me.hasSteelBeams Then
            For i = 1 To Me.PositionedBeams.Count
                If (Not Me.PositionedBeams(i - 1).IsInternal) AndAlso (Me.PositionedBeams(i - 1).BM.Type <> 0) Then
                    maxD = Math.Max(maxD, Me.PositionedBeams(i - 1).BM.D)
                End If
            Next
        End If
        Return maxD
    End Function
    Public Overrides Function getDside(Optional percentage As Single = 1.0, Optional previousSectionId As Integer = 0, Optional tampered As Boolean = False)  'Implemented
        ' This mirrors getD but starts from H, so an external beam deeper than H sets the reported
        ' side dimension.
        Dim maxD As Single = Me.H
        If Me.hasSteelBeams Then
            For i = 1 To Me.PositionedBeams.Count
                If (Not Me.PositionedBeams(i - 1).IsInternal) AndAlso (Me.PositionedBeams(i - 1).BM.Type <> 0) Then
                    maxD = Math.Max(maxD, Me.PositionedBeams(i - 1).BM.D)
                End If
            Next
        End If
        Return maxD
    End Function
    Public Overrides Function getPerimeter(Optional percentage As Single = 1.0, Optional previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False)
        ' The result is the larger of the rectangle perimeter and the perimeter of any external
        ' non-Type-0 beam. The two are not added: 20 by 30 gives 100 unless a beam's perimeter
        ' exceeds that.
        Dim maxPer As Single = 2 * Me.W + 2 * Me.H
        If Me.hasSteelBeams Then
            For i = 1 To Me.PositionedBeams.Count
                If (Not Me.PositionedBeams(i - 1).IsInternal) AndAlso (Me.PositionedBeams(i - 1).BM.Type <> 0) Then
                    maxPer = Math.Max(maxPer, steelBeamPerimeter(Me.PositionedBeams(i - 1).BM))
                End If
            Next
        End If
        Return maxPer
    End Function
    Public Overrides Function getExternalMaterial()
        ' Returns 0 as soon as any steel beam is external, and 1 when the exterior is all
        ' concrete. That includes the case where there are no beams or the flag is off.
        If Me.hasSteelBeams Then
            For i = 1 To Me.PositionedBeams.Count
                If Not Me.PositionedBeams(i - 1).IsInternal Then Return 0
            Next
        End If

        Return 1
    End Function
    Public Overridable Shadows Function cloneMe()
        ' The constructor runs first and fills default values, so every field below must be copied
        ' explicitly or the clone keeps a default. The lists start empty, which is why the copy
        ' loops append.
        Dim cloned As New ConcreteRecSec(Me.Name)
        cloned.SectionType = Me.SectionType
        cloned.W = Me.W : cloned.hcW = Me.hcW : cloned.H = Me.H : cloned.hcH = Me.hcH : cloned.hcClear = Me.hcClear : cloned.ClearanceType = Me.ClearanceType
        cloned.NlongTop = Me.NlongTop : cloned.NlongBottom = Me.NlongBottom : cloned.NlongRight = Me.NlongRight : cloned.NlongLeft = Me.NlongLeft
        cloned.DlongTop = Me.DlongTop : cloned.DlongBottom = Me.DlongBottom : cloned.DlongRight = Me.DlongRight : cloned.DlongLeft = Me.DlongLeft
        ' Ieq and Aeq are copied as cached numbers. They match the clone only until one of the
        ' getters runs again.
        cloned.Atrans = Me.Atrans : cloned.Strans = Me.Strans : cloned.Nstirrups = Me.Nstirrups : cloned.Ieq = Me.Ieq : cloned.Aeq = Me.Aeq
        cloned.ConcreteId = Me.ConcreteId : cloned.SteelRebarId = Me.SteelRebarId : cloned.ShearSpace = Me.ShearSpace
        cloned.NameLongTop = Me.NameLongTop : cloned.NameLongBottom = Me.NameLongBottom : cloned.NameTrans = Me.NameTrans
        cloned.hasUserDefinedReinforcement = Me.hasUserDefinedReinforcement
        If hasUserDefinedReinforcement Then
            For i = 1 To Me.UserRebars.Count
                cloned.UserRebars.Add(copyReinforcmentLayer(Me.UserRebars(i - 1)))
            Next
        End If
        cloned.hasSteelBeams = Me.hasSteelBeams
        If (Me.hasSteelBeams) Then
            For i = 1 To Me.PositionedBeams.Count
                cloned.PositionedBeams.Add(copyPositionedSteelBeam(Me.PositionedBeams(i - 1)))
            Next
        End If
        ' The direction is source to target: this object's prestress parameters are copied into
        ' the clone's PRS.
        Me.PRS.Copy(cloned.PRS)
        ' Rebuilds the clone's own SectionConcreteSection from the copied fields, so the clone
        ' does not share that object with this instance.
        cloned.ParametrizationConcreteSection()
        Return cloned
    End Function

    Public Overrides Sub DrawSection(ByRef illustration As PictureBox, ByRef graphics As Graphics, Optional percentage As Single = 1.0, Optional previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False) 'Implemented
        ' The graphics object is re-initialised and given the current fields on every call, so
        ' edits to the section show up on the next draw.
        Me.SectionGraphics.define(illustration, illustration.BackColor, False)
        Me.SectionGraphics.inputDrawdata(W, H, hcW, hcH, DlongTop, DlongBottom, DlongLeft, DlongRight, NlongTop, NlongBottom, NlongLeft, NlongRight, Nstirrups, Me.PositionedBeams, Me.hasSteelBeams, Me.hasUserDefinedReinforcement, Me.UserRebars, Me.PRS)
        Me.SectionGraphics.rendering(graphics)
    End Sub
    Public Overrides Sub DrawSide(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByRef mybuffer As BufferedGraphics, ByVal Lall As Single, ByVal DL As Single, ByVal Li As Single, ByVal scaleX As Single, ByVal scaleY As Single, ByVal pointofAxis As Single, Optional isNonPrismatic As Boolean = False, Optional previousSectionId As Integer = 0)
        Me.SideGraphics.define(illustration, illustration.BackColor, True, mybuffer)
        ' Only the height, converted by ConvDX, describes the section in the side view. The
        ' remaining arguments set length and scale.
        Me.SideGraphics.inputDrawdata(Me.H * GeneralInfo().ConvDX, Lall, DL, pointofAxis, Li, scaleX, scaleY)
        Me.SideGraphics.draw()
    End Sub
    '***XML
    Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
        ' WriteElementString takes strings, so the numbers and Booleans are converted with the
        ' current culture's formatting. ReadFromXML converts them back the same way.
        x.WriteStartElement("NonHelicalSection")
        x.WriteAttributeString("ID", ID)

        x.WriteElementString("SectionType", Me.SectionType)
        x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
        x.WriteElementString("Name", Me.Name)
        x.WriteElementString("W", Me.W)
        x.WriteElementString("hcW", Me.hcW)
        x.WriteElementString("H", Me.H)
        x.WriteElementString("hcH", Me.hcH)
        x.WriteElementString("NlongTop", Me.NlongTop)
        x.WriteElementString("NlongBottom", Me.NlongBottom)
        x.WriteElementString("NlongLeft", Me.NlongLeft)
        x.WriteElementString("NlongRight", Me.NlongRight)
        x.WriteElementString("DlongTop", Me.DlongTop)
        x.WriteElementString("DlongBottom", Me.DlongBottom)
        x.WriteElementString("DlongLeft", Me.DlongLeft)
        x.WriteElementString("DlongRight", Me.DlongRight)
        x.WriteElementString("Nstirrups", Me.Nstirrups)
        x.WriteElementString("Atrans", Me.Atrans)
        x.WriteElementString("Strans", Me.Strans)
        x.WriteElementString("Ieq", Me.Ieq)
        x.WriteElementString("Aeq", Me.Aeq)
        x.WriteElementString("ShearSpace", Me.ShearSpace)
        x.WriteElementString("ConcreteId", Me.ConcreteId)
        x.WriteElementString("SteelRebarId", Me.SteelRebarId)
        x.WriteElementString("ClearanceType", Me.ClearanceType)
        x.WriteElementString("hcClear", Me.hcClear)
        x.WriteElementString("hasUserDefinedReinforcement", Me.hasUserDefinedReinforcement)

        ' Each layer and beam is written as a separate child element. ReadFromXML appends one list
        ' entry per matching element it finds.
        If hasUserDefinedReinforcement Then
            For i = 1 To Me.UserRebars.Count
                WriteReinforcementLayerXML(x, ID, UserRebars(i - 1))
            Next
        End If
        x.WriteElementString("hasSteelBeams", Me.hasSteelBeams)
        If Me.hasSteelBeams Then
            For i = 1 To Me.PositionedBeams.Count
                WritePositionedSteelBeamXML(PositionedBeams(i - 1), x, ID)
            Next
        End If
        PRS.WriteXML(x, "PRS")
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Child elements are matched by name in any order, and unknown ones are skipped. The lists are
    ''' appended to and never cleared, so this method expects a freshly constructed object. Reading
    ''' into a used object would add duplicate layers and beams.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xL As XmlNode)
        For Each x As XmlNode In xL.ChildNodes
            Select Case x.LocalName
                Case "Name"
                    Me.Name = x.InnerText
                Case "H"
                    Me.H = x.InnerText
                Case "hcH"
                    Me.hcH = x.InnerText
                Case "W"
                    Me.W = x.InnerText
                Case "hcW"
                    Me.hcW = x.InnerText
                Case "NlongTop"
                    Me.NlongTop = x.InnerText
                Case "NlongBottom"
                    Me.NlongBottom = x.InnerText
                Case "NlongLeft"
                    Me.NlongLeft = x.InnerText
                Case "NlongRight"
                    Me.NlongRight = x.InnerText
                Case "DlongTop"
                    Me.DlongTop = x.InnerText
                Case "DlongBottom"
                    Me.DlongBottom = x.InnerText
                Case "DlongLeft"
                    Me.DlongLeft = x.InnerText
                Case "DlongRight"
                    Me.DlongRight = x.InnerText
                Case "Nstirrups"
                    Me.Nstirrups = x.InnerText
                Case "Atrans"
                    Me.Atrans = x.InnerText
                Case "Strans"
                    Me.Strans = x.InnerText
                Case "Ieq"
                    Me.Ieq = x.InnerText
                Case "Aeq"
                    Me.Aeq = x.InnerText
                Case "ConcreteId"
                    Me.ConcreteId = x.InnerText
                Case "SteelRebarId"
                    Me.SteelRebarId = x.InnerText
                Case "ShearSpace"
                    Me.ShearSpace = x.InnerText
                Case "SectionType"
                    Me.SectionType = x.InnerText
                Case "ClearanceType"
                    Me.ClearanceType = x.InnerText
                Case "hcClear"
                    Me.hcClear = x.InnerText
                Case "hasSteelBeams"
                    Me.hasSteelBeams = x.InnerText
                Case "PositionedSteelBeam"
                    ' A Nothing placeholder is added first and the reader fills that list slot.
                    ' Each PositionedSteelBeam element therefore produces exactly one entry.
                    Me.PositionedBeams.Add(Nothing)
                    ReadPositionedSteelBeamXML(Me.PositionedBeams(Me.PositionedBeams.Count - 1), x)
                Case "hasUserDefinedReinforcement"
                    Me.hasUserDefinedReinforcement = x.InnerText
                Case "ReinforcementLayer"
                    Me.UserRebars.Add(New ReinforcementLayer)
                    ReadReinforcementLayerXML(x, Me.UserRebars(Me.UserRebars.Count - 1))
                Case "PrestressParameters"
                    Me.PRS.ReadXML(x.ChildNodes)
            End Select
        Next
        ' Atrans is re-synced with the rebar catalog after loading. If the entry named by
        ' NameTrans has a positive area that differs from the saved value, the catalog value wins:
        ' a stored 0.11 with a catalog area of 0.2 becomes 0.2. NameTrans itself is not an XML
        ' element, so the name kept from construction or cloning is the one looked up.
        Dim previousAreat As Double = RebarFrom(Rebars(), Me.NameTrans).Ast
        If previousAreat > 0 And Me.Atrans <> previousAreat Then
            Me.Atrans = previousAreat
        End If
        ' Rebuilds SectionConcreteSection after all fields are loaded, so it never reflects a
        ' half-read state.
        Me.ParametrizationConcreteSection()
    End Sub
    Public Sub ParametrizationConcreteSection() 'Implemented
        ' A new ConcreteSection is created on every call, so anything set on the previous one is
        ' discarded. That includes data set by ParametrizationFromConcreteSection or by SetFcFy.
        Me.SectionConcreteSection = New ConcreteSection(1)
        Me.SectionConcreteSection.Name = Me.Name
        Me.SectionConcreteSection.Type = ConcreteSection.SectionType.Rectangular
        Me.SectionConcreteSection.ConcMatIndex = Me.ConcreteId
        Me.SectionConcreteSection.RebarMatIndex = Me.SteelRebarId
        Me.SectionConcreteSection.H = Me.H
        Me.SectionConcreteSection.Bf = Me.W
        ' A rectangle is described with the flange width and web thickness both equal to W.
        Me.SectionConcreteSection.Tw = Me.W
        ReDim Me.SectionConcreteSection.RStop(0)
        Me.SectionConcreteSection.RStop(0) = New ReinforcementSet()
        Me.SectionConcreteSection.RStop(0).R.D = Me.DlongTop
        Me.SectionConcreteSection.RStop(0).R.Name = Me.NameLongTop
        ' The bar area is derived from the diameter: a diameter of 1 gives 1·π/4 ≈ 0.785. The top
        ' and bottom each become a single reinforcement set.
        Me.SectionConcreteSection.RStop(0).R.Ast = (Me.DlongTop ^ 2) * PI / 4
        Me.SectionConcreteSection.RStop(0).N = Me.NlongTop
        Me.SectionConcreteSection.RStop(0).C = Me.hcH

        ReDim Me.SectionConcreteSection.RSbot(0)
        Me.SectionConcreteSection.RSbot(0) = New ReinforcementSet()
        Me.SectionConcreteSection.RSbot(0).R.D = Me.DlongBottom
        Me.SectionConcreteSection.RSbot(0).R.Name = Me.NameLongBottom
        Me.SectionConcreteSection.RSbot(0).R.Ast = (Me.DlongBottom ^ 2) * PI / 4
        Me.SectionConcreteSection.RSbot(0).N = Me.NlongBottom
        Me.SectionConcreteSection.RSbot(0).C = Me.hcH

        Me.SectionConcreteSection.Sv = Me.ShearSpace
        Me.SectionConcreteSection.RSbot(0).Cclear = Me.hcClear
        Me.SectionConcreteSection.RStop(0).Cclear = Me.hcClear
        Me.SectionConcreteSection.ClearanceType = Me.ClearanceType

        'Adjusted for the option to select shear links
        Me.SectionConcreteSection.Rv.Ast = Me.Atrans
        Me.SectionConcreteSection.Rv.Name = Me.NameTrans
        ' The link diameter is back-calculated from Atrans, so the two always agree. An Atrans of
        ' 0.2 gives √(0.8/π) ≈ 0.505.
        Me.SectionConcreteSection.Rv.D = Math.Sqrt(4 * Me.Atrans / PI)
        Me.SectionConcreteSection.N_stirrup_legs = Me.Nstirrups

        Me.SectionConcreteSection.UseUserRebars = Me.hasUserDefinedReinforcement
        If Me.hasUserDefinedReinforcement Then
            ' Layers are copied only when the target's list already exists. The loop does not
            ' create it.
            If Not (Me.SectionConcreteSection.UserRebars Is Nothing) Then
                For i = 1 To Me.UserRebars.Count
                    Me.SectionConcreteSection.UserRebars.Add(copyReinforcmentLayer(Me.UserRebars(i - 1)))
                Next
            End If
        End If

        Me.SectionConcreteSection.HasSteelBeams = Me.hasSteelBeams
        If Me.hasSteelBeams Then
            For i = 1 To Me.PositionedBeams.Count
                Me.SectionConcreteSection.SteelBMS.Add(copyPositionedSteelBeam(Me.PositionedBeams(i - 1)))
            Next
        End If
        ' This copies this object's prestress parameters into the concrete section.
        Me.PRS.Copy(Me.SectionConcreteSection.PRS)
    End Sub
    ''' <summary>
    ''' This is the reverse of ParametrizationConcreteSection. It reads the first top and bottom
    ''' sets, which therefore must exist. The lists are cleared before copying so repeated calls do
    ''' not duplicate entries.
    ''' </summary>
    Friend Sub ParametrizationFromConcreteSection(ByRef concretesection As ConcreteSection)
        Me.H = concretesection.H
        Me.W = concretesection.Bf
        Me.Name = concretesection.Name
        Me.DlongTop = concretesection.RStop(0).R.D
        Me.NameLongTop = concretesection.RStop(0).R.Name
        ' The top diameter is recomputed from the bar area and replaces the R.D value read just
        ' above. An area of 0.785 gives 1.0.
        Me.DlongTop = Math.Sqrt(4 * concretesection.RStop(0).R.Ast / PI)
        Me.NlongTop = concretesection.RStop(0).N
        Me.hcH = concretesection.RStop(0).C

        '**REINF
        Me.DlongBottom = concretesection.RSbot(0).R.D
        Me.NameLongBottom = concretesection.RSbot(0).R.Name
        Me.DlongBottom = Math.Sqrt(4 * concretesection.RSbot(0).R.Ast / PI)
        Me.NlongBottom = concretesection.RSbot(0).N
        Me.hcW = concretesection.RSbot(0).C

        Me.Atrans = concretesection.Rv.Ast
        Me.NameTrans = concretesection.Rv.Name
        Me.Nstirrups = concretesection.N_stirrup_legs
        Me.ConcreteId = concretesection.ConcMatIndex
        Me.SteelRebarId = concretesection.RebarMatIndex
        Me.ShearSpace = concretesection.Sv
        Me.hcClear = concretesection.RStop(0).Cclear
        Me.ClearanceType = concretesection.ClearanceType
        ' The incoming section is copied into SectionConcreteSection, so later changes to the
        ' caller's object do not reach this instance.
        concretesection.Copy(Me.SectionConcreteSection)

        Me.UserRebars.Clear()
        Me.hasUserDefinedReinforcement = concretesection.UseUserRebars
        If Me.hasUserDefinedReinforcement Then
            If Not (concretesection.UserRebars Is Nothing) Then
                For i = 1 To concretesection.UserRebars.Count
                    Me.UserRebars.Add(copyReinforcmentLayer(concretesection.UserRebars(i - 1)))
                Next
            End If
        End If

        Me.PositionedBeams.Clear()
        Me.hasSteelBeams = concretesection.HasSteelBeams
        If Me.hasSteelBeams Then
            If Not (concretesection.SteelBMS Is Nothing) Then
                For i = 1 To concretesection.SteelBMS.Count
                    Me.PositionedBeams.Add(copyPositionedSteelBeam(concretesection.SteelBMS(i - 1)))
                Next
            End If
        End If
        concretesection.PRS.Copy(Me.PRS)
    End Sub
    ''' <summary>
    ''' Fills a square section of side H with identical top and bottom bars, two stirrup legs, links
    ''' of Rebars(0) and no steel beams. SectionConcreteSection is not rebuilt here, so it only
    ''' reflects these values after ParametrizationConcreteSection runs.
    ''' </summary>
    Friend Sub WizardInput(ByVal H As Object, ByVal hc As Object, ByVal Dlong As Object, ByVal Nlong As Object, ByVal namelong As Object, ByVal concreteId As Object, ByVal steelrebarId As Object)
        Me.W = H
        Me.H = H
        Me.hcH = hc
        Me.hcW = hc
        Me.DlongTop = Dlong
        Me.DlongBottom = Dlong
        Me.NlongTop = Nlong
        Me.NlongBottom = Nlong
        Me.NameLongTop = namelong
        Me.NameLongBottom = namelong
        Me.Atrans = Rebars(0).Ast
        Me.NameTrans = Rebars(0).Name
        Me.ConcreteId = concreteId
        Me.SteelRebarId = steelrebarId
        ' A single bar is stored as one user-defined layer at X1 = 0, Y1 = 0 with an area of
        ' π·Dlong²/4. This takes the place of the top and bottom convention; any other count uses
        ' the default layout.
        If Nlong = 1 Then
            Me.hasUserDefinedReinforcement = True
            Me.UserRebars.Clear()
            Dim cr As New ReinforcementLayer
            cr.X1 = 0
            cr.Y1 = 0
            cr.nBars = 1
            cr.R.D = Dlong
            cr.R.Name = namelong
            cr.R.Ast = PI * Dlong ^ 2 / 4
            Me.UserRebars.Add(cr)
        Else
            Me.hasUserDefinedReinforcement = False
        End If
        Me.Nstirrups = 2
        Me.hasSteelBeams = False
    End Sub
    ''' <summary>
    ''' SectionConcreteSection must already exist, because its material strengths are set and it is
    ''' passed to the detailed section. ConcCodeIndex selects the ConcreteCodes entry used for both
    ''' axes, and PHIMAT is computed once and shared by both envelopes.
    ''' </summary>
    Public Sub ParametrizationConcreteDetailedSection(ByVal ConcCodeIndex)
        Me.DetailedSection = New ConcreteDetailedSection
        Dim PHIMAT As Double
        PHIMAT = GFRP_DesignCode.Return_PHI_MAT(True, True)
        Me.SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        Me.SectionConcreteSection.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))
        Me.DetailedSection.SetFromConcreteSection(Me.SectionConcreteSection, 0.0, True, True, True, 0, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        Me.DetailedSection.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, Me.SectionConcreteSection, ConcreteCodes(ConcCodeIndex), PHIMAT, Project3D.GeneralInfo)

        '****FOR YY AXIS***20191108
        Me.SectionConcreteSectionYY = New ConcreteSection(1)
        ' The YY section is copied from the XX one and then gets its strengths set separately. Its
        ' detailed section is built and enveloped at an angle of PI/2, while the XX one uses 0.
        Me.SectionConcreteSection.Copy(Me.SectionConcreteSectionYY)

        Me.SectionConcreteSectionYY.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        Me.SectionConcreteSectionYY.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))
        Me.DetailedSectionYY = New ConcreteDetailedSection
        Me.DetailedSectionYY.SetFromConcreteSection(Me.SectionConcreteSectionYY, PI / 2, True, True, True, 0, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        Me.DetailedSectionYY.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, Me.SectionConcreteSectionYY, ConcreteCodes(ConcCodeIndex), PHIMAT, Project3D.GeneralInfo, False, True, PI / 2)
        '****FOR YY AXIS***20191108

    End Sub

    ''' <summary>
    ''' Delegates to the XX detailed section. Calling it before
    ''' ParametrizationConcreteDetailedSection raises a NullReferenceException, because
    ''' DetailedSection is still Nothing.
    ''' </summary>
    Public Function GetChecks(Myl, Fstr1)
        Return Me.DetailedSection.GetChecks(Myl, Fstr1)
    End Function

    Public Function GetChecksYY(Myl, Fstr1)
        Return Me.DetailedSectionYY.GetChecks(Myl, Fstr1)
    End Function
    Public Function getConcreteSection()
        ' Material strengths are refreshed from the project arrays on each call, so the returned
        ' section reflects the current ConcreteId and SteelRebarId.
        Me.SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        Return Me.SectionConcreteSection
    End Function
    Public Function getDetailedSection()
        Return Me.DetailedSection
    End Function
    Public Function getDetailedSectionYY()
        Return Me.DetailedSectionYY
    End Function
    ''' <summary>
    ''' Units are converted on SectionConcreteSection and the fields are then read back from it, so
    ''' every geometric field follows the converted values.
    ''' </summary>
    Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
        Me.SectionConcreteSection.ModifyUnits(U, DoRound)
        ParametrizationFromConcreteSection(Me.SectionConcreteSection)
    End Sub
    ''' <summary>
    ''' Type 0 to 3 selects the label or value text. Type 3 returns, for example, "B=20cm, H=30cm,
    ''' p= 1.23%" when the reinforcement percentage is positive. Any other Type returns Nothing.
    ''' </summary>
    Public Function quickSummary(ByVal Type As Integer)
        Dim strtowrite As String
        If Type = 0 Then
            strtowrite = " Section "
        ElseIf Type = 1 Then
            If Me.hasSteelBeams And Me.PositionedBeams.Count > 0 Then
                Dim mystring As String
                mystring = ""
                For i = 1 To Me.PositionedBeams.Count
                    mystring = mystring & ", " & Me.PositionedBeams(i - 1).BM.DES
                Next
                strtowrite = "Composite Rectangular Concrete"
            Else
                strtowrite = " Rectangular Concrete"
            End If
        ElseIf Type = 2 Then
            strtowrite = "Section Dimensions"
        ElseIf Type = 3 Then
            strtowrite = "B=" & Me.W & GeneralInfo().UnitD & ", H=" & Me.H & GeneralInfo().UnitD
            If Not (Me.SectionConcreteSection Is Nothing) Then
                Dim percentage As Double
                percentage = Me.SectionConcreteSection.ReturnReinforcementPercent()
                If percentage > 0 Then
                    strtowrite = strtowrite & ", p= " & Math.Round(percentage, 2) & "%"
                End If
            End If
        End If
        Return strtowrite
    End Function
    Public Overrides Function getSectionDescription(Optional ByVal istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0) As Object
        ' Builds a three-row, two-column table of label and value pairs. Row 0 holds the shape
        ' with any beam designations, row 1 the dimensions and row 2 the reinforcement.
        Dim description(2, 1) As String
        description(0, 0) = "Section Shape"
        If Me.hasSteelBeams And Me.PositionedBeams.Count > 0 Then
            Dim mystring As String
            mystring = ""
            For i = 1 To Me.PositionedBeams.Count
                mystring = mystring & ", " & Me.PositionedBeams(i - 1).BM.DES
            Next
            description(0, 1) = "Composite Rectangu Concrete " & " with" & mystring
        Else
            description(0, 1) = " Rectangular Concrete"
        End If
        description(1, 0) = "Section Dimensions"
        description(1, 1) = "B=" & Me.W & GeneralInfo().UnitD & ", H=" & Me.H & GeneralInfo().UnitD
        description(2, 0) = "Section Reinforcement"
        If Not Me.hasUserDefinedReinforcement Then
            description(2, 1) = "Top: " & Me.NlongTop & " " & Me.NameLongTop & ",Bot: " & Me.NlongBottom & " " & Me.NameLongBottom
        Else
            description(2, 1) = "User Defined"
        End If

        If Not (Me.SectionConcreteSection Is Nothing) Then
            Dim percentage As Double
            percentage = Me.SectionConcreteSection.ReturnReinforcementPercent()
            If percentage > 0 Then
                ' The percentage is appended only when SectionConcreteSection exists and reports a
                ' value above zero.
                description(2, 1) = description(2, 1) & ", " & GREEK_R & "= " & Math.Round(percentage, 2) & "%"
            End If
        End If

        Return description
    End Function
    '###special aditional functions for graphics
    Public Function DrawSection3D(ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional color = 0)
        ' vertexId is the position of x1,y1,z1 in the VertexTable
        Dim beam3Dgraphics As New SectionGraphicsStorage
        ' The wire outline uses the same four rotated corners as the filled face.
        beam3Dgraphics.Sectionvertices = Me.SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        beam3Dgraphics.Wirevertices = Me.SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        beam3Dgraphics.Sectionindices = Me.SectionIndices(vertexId)
        beam3Dgraphics.Sectioncolors = Me.SectionColors(color)
        beam3Dgraphics.Wireindices = Me.WireIndices(vertexId)
        beam3Dgraphics.Wirecolors = Me.WireColors()
        ' Side faces link this section's four vertices to the four stored just before them. They
        ' should only be requested when a previous section sits at vertexId − 4 in the vertex
        ' table.
        If (connectWithPrevious) Then
            beam3Dgraphics.SideIndices = Me.SideIndices(vertexId)
            beam3Dgraphics.WireSideIndices = Me.WireSideIndices(vertexId)
        End If
        beam3Dgraphics.renderingstyle = 0
        Return beam3Dgraphics
    End Function
    Public Function SectionVertices(ByVal xc, ByVal yc, ByVal zc, Optional ByVal thetax = 0, Optional ByVal thetay = 0, Optional ByVal thetaz = 0)
        Dim B As Double = Me.W * Project3D.GeneralInfo.ConvDX
        Dim Hs As Double = Me.H * Project3D.GeneralInfo.ConvDX
        ' The four corners run (−,−), (+,−), (+,+), (−,+) around (xc, yc), which is anticlockwise.
        ' H lies along x and W along y, both converted by ConvDX, and all corners sit at height
        ' zc.
        Dim vert() As Single = {
            xc - Hs / 2, yc - B / 2, zc,
            xc + Hs / 2, yc - B / 2, zc,
            xc + Hs / 2, yc + B / 2, zc,
            xc - Hs / 2, yc + B / 2, zc
        }
        ' vert.Count / 3 is 4, and each xyz triple is rotated in place about the section centre.
        For p = 1 To vert.Count / 3 'pointbegins
            rotatePoint(vert(3 * (p - 1)), vert(3 * (p - 1) + 1), vert(3 * (p - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next
        Return vert
    End Function
    Public Function SectionIndices(ByVal vertexId)
        Return {vertexId + 0, vertexId + 1, vertexId + 2, vertexId + 3}
    End Function
    Public Function SectionColors(ByVal color)
        Dim sectColors((4 * 3) - 1) As Single 'with the RGB values for the vertices of the rectangle
        'DEFINED FROM BOTTOM LEFT ANTICLOCKWISE first bottom left etc...
        If color = 0 Then
            For i = 1 To 4
                ' A grey shade whose brightness varies per corner by sin(i·π/4)·0.23: corner 1
                ' gets +0.163 and corner 2 gets +0.23, which shades the face.
                sectColors((3 * i) - 3) = 0.6627450980392157 + Math.Sin(i * PI / 4) * 0.23
                sectColors((3 * i) - 2) = 0.6627450980392157 + Math.Sin(i * PI / 4) * 0.23
                sectColors((3 * i) - 1) = 0.6627450980392157 + Math.Sin(i * PI / 4) * 0.23
            Next
        Else
            For i = 1 To 4
                ' The non-default color is red only, with slight per-corner variation from the
                ' cosine term.
                sectColors((3 * i) - 3) = 0.7 - Math.Cos(i * 2 * PI / 33) * 0.05
                sectColors((3 * i) - 2) = 0
                sectColors((3 * i) - 1) = 0
            Next
        End If
        Return sectColors
    End Function

    Public Function SideIndices(ByVal vertexId)
        Dim point As Integer = 4
        ' Four quads, one per rectangle edge, each joining an edge of this section with the
        ' matching edge of the previous one. With vertexId 8, the first quad is 8, 9, 5, 4.
        Return {vertexId, vertexId + 1, vertexId + 1 - point,
                        vertexId - point, vertexId + 1, vertexId + 2,
                        vertexId + 2 - point, vertexId + 1 - point, vertexId + 2,
                        vertexId + 3, vertexId + 3 - point, vertexId + 2 - point,
                        vertexId + 3, vertexId, vertexId - point, vertexId + 3 - point}
    End Function
    Public Function WireIndices(ByVal vertexId)
        ' Four line segments trace the rectangle outline, closing from the last corner back to the
        ' first.
        Return {vertexId + 0, vertexId + 1,
                vertexId + 1, vertexId + 2,
                vertexId + 2, vertexId + 3,
                vertexId + 3, vertexId + 0}
    End Function
    ''' <summary>
    ''' All four vertices are black.
    ''' </summary>
    Public Function WireColors()
        Dim sectioncolors((4 * 3) - 1) As Single  'with the RGB values for the vertices of the rectangle
        For i = 1 To 4
            sectioncolors((3 * i) - 3) = 0
            sectioncolors((3 * i) - 2) = 0
            sectioncolors((3 * i) - 1) = 0
        Next
        Return sectioncolors
    End Function

    Public Function WireSideIndices(ByVal vertexId)
        Dim point As Integer = 4
        ' Four segments join each corner to its counterpart in the previous section. With vertexId
        ' 8 these are 8–4, 9–5, 10–6 and 11–7.
        Return {vertexId, vertexId - point, vertexId + 1,
                    vertexId + 1 - point, vertexId + 2, vertexId + 2 - point,
                    vertexId + 3, vertexId + 3 - point}
    End Function
    Public Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz) 'X:in direction of longitude,his counterclockwise, z is the height
        ' The point is moved to the origin, rotated about z, then x, then y, and moved back.
        ' Changing this order changes the result, because rotations do not commute. A zero angle
        ' skips its step.
        x -= xc : y -= yc : z -= zc : Dim x1!, y1!, z1!
        If thetaz <> 0 Then
            x1 = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            y1 = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = x1 : y = y1
        End If
        If thetax <> 0 Then
            y1 = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            z1 = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = z1 : y = y1
        End If
        If thetay <> 0 Then
            z1 = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            x1 = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = x1 : z = z1
        End If
        x += xc : y += yc : z += zc
    End Sub
    '### END AMENDEMENT

    Public Function getMass()
        ' The mass is the concrete unit weight times W·H, plus Steel(0).g times each beam's area.
        ' Internal beams are included, and every beam uses the first steel entry rather than its
        ' own material.
        Dim mass = Me.W * Me.H * Concrete(Me.ConcreteId).g
        If Me.hasSteelBeams Then
            For c = 1 To PositionedBeams.Count
                mass += Steel(0).g * Me.PositionedBeams(c - 1).BM.A
            Next
        End If
        ' Dividing by the water unit weight of the first design section times ConvG scales the
        ' result.
        Return mass / (Project3D.DesignSections(0).Water().g * Project3D.DesignSections(0).ProjectInfo.ConvG)
    End Function
    Public Sub GenerateSection(ByRef sectionId As Integer, ByRef materialId As Integer)
        Dim convL2 As Double = GeneralInfo().ConvDX ^ 2
        Dim convL4 As Double = GeneralInfo().ConvDX ^ 4
        Dim convL As Double = GeneralInfo().ConvDX
        Dim convForce As Double
        ' Unit system 1 converts stresses with 1/ConvDX². Other systems use ConvE. convTime takes
        ' the same factor.
        If GeneralInfo().UnitSystem = 1 Then
            convForce = 1 / GeneralInfo().ConvDX ^ 2
        Else
            convForce = GeneralInfo().ConvE
        End If
        Dim convTime As Double = convForce
        Dim shieldThicknessCoverRatio As Single = Me.hcH
        Dim NL As Single = Me.NlongTop
        Dim Nw As Single = Me.NlongBottom
        Dim Al As Single = Me.DlongTop ^ 2 * PI / 4
        Dim Aw As Single = Me.DlongBottom ^ 2 * PI / 4
        ' Material ids are consecutive from materialId: +0 and +1 are two concPopovic materials
        ' with the same inputs, and +2 is the rebar steel. Each is passed to printmaterial as soon
        ' as it is defined.
        Dim rebarMaterialIO As New concPopovic
        rebarMaterialIO.id = materialId
        rebarMaterialIO.inputconcrete(Concrete(Me.ConcreteId).Fc * convTime, 0.002, Concrete(Me.ConcreteId).E * convForce)
        rebarMaterialIO.printmaterial(rebarMaterialIO.id)
        Dim concreteMaterialUO_ As New concPopovic
        concreteMaterialUO_.id = materialId + 1
        concreteMaterialUO_.inputconcrete(Concrete(Me.ConcreteId).Fc * convTime, 0.002, Concrete(Me.ConcreteId).E * convForce)
        concreteMaterialUO_.printmaterial(concreteMaterialUO_.id)
        Dim steelReinforcementMaterialIO As New steel01
        steelReinforcementMaterialIO.id = materialId + 2
        steelReinforcementMaterialIO.inputsteel(RebarSteel(SteelRebarId).Fc * convTime, RebarSteel(SteelRebarId).E * convForce)
        steelReinforcementMaterialIO.printmaterial(steelReinforcementMaterialIO.id)
        'print the confined region as grouped with confined UO Confined
        Dim ConcreteShell As New ConcreteRec
        ' Only the top bar count and top bar area are passed for the reinforcement. All lengths,
        ' areas and moduli are converted first.
        ConcreteShell.inputConcreteRectangular(rebarMaterialIO.id, concreteMaterialUO_.id, steelReinforcementMaterialIO.id, Me.W * convL, Me.H * convL, shieldThicknessCoverRatio * convL, NL, 0, Al * convL2, Concrete(Me.ConcreteId).E * convForce)

        If Me.hasSteelBeams Then
            For c = 1 To PositionedBeams.Count
                Dim Beam As SteelBeam
                Beam = PositionedBeams(c - 1).BM
                Dim Steelmaterial As New steel01
                ' Each beam takes the next material id after the rebar, so with materialId 10 and
                ' two beams the ids are 13 and 14.
                Steelmaterial.id = materialId + 2 + c
                Steelmaterial.inputsteel(Beam.Fy * convTime, Beam.E * convForce)
                Steelmaterial.printmaterial(Steelmaterial.id)
                ' The shape is added by type: 0 is the I-shape path using bf, tw, tf and J, and 1
                ' is the pipe path. Type 2 passes D as both sides of the hollow shape. Other types
                ' still consume a material id but add no shape.
                Select Case Beam.Type
                    Case 0
                        ConcreteShell.InputIbeam(Steelmaterial.id, Beam.bf * convL, Beam.D * convL, Beam.tw * convL, Beam.tf * convL, Beam.E * convForce, Beam.J * convL4)
                    Case 1
                        ConcreteShell.InputPipe(Steelmaterial.id, Beam.D * convL, Beam.tP * convL, Beam.E * convForce)
                    Case 2
                        ConcreteShell.InputHS(Steelmaterial.id, Beam.D * convL, Beam.D * convL, Beam.tP * convL, Beam.E * convForce)
                End Select
            Next
        End If
        Dim Bs As Single = Math.Max(Me.H, Me.W) * convL
        Dim Hs As Single = Math.Min(Me.H, Me.W) * convL
        ' The torsion constant uses the longer side Bs and the shorter side Hs, times E/1.4. For
        ' 30 by 20 with convL 1: 240000·(1/3 − 0.21·0.667·(1 − 0.1975/12)) ≈ 240000·0.1956 ≈
        ' 46900, then times E/1.4.
        Dim ApproxJ As Double = Concrete(Me.ConcreteId).E * convForce / 1.4 * (Bs * Hs ^ 3 * (1 / 3 - 0.21 * Hs / Bs * (1 - Hs ^ 4 / 12 / Bs ^ 4)))

        ConcreteShell.PrintSection(sectionId, ApproxJ)
        ' The section id is kept so later steps can refer to this section.
        Me.OpenseesSectionid = sectionId
        ' Both counters are advanced past what was used, so the next section starts on free ids.
        ' With materialId 10 and two beams, the next free id is 15.
        sectionId += 1
        materialId += 3 + PositionedBeams.Count
    End Sub
    Public Sub adjustNumVertexes() 'Implemented
    End Sub
End Class
