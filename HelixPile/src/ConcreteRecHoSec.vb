' Models a solid rectangular concrete pile section with top and bottom longitudinal bars,
' stirrups, optional user-defined bar layers, optional embedded steel beams and prestress data.
' The public fields hold the editable state, and ParametrizationConcreteSection mirrors them into
' SectionConcreteSection, which the design checks, unit conversion and reinforcement-ratio text
' read. ParametrizationFromConcreteSection copies values back the other way. The stiffness and
' area getters compute transformed properties by scaling each steel beam by its modulus over the
' concrete modulus, and they cache the latest result in Ieq or Aeq.
' ParametrizationConcreteDetailedSection must run before the check getters, and the 3D helpers
' emit vertex, index and color arrays whose lengths match the num fields.
Imports System.Xml

Friend Class ConcreteRecHoSec
    Inherits ParentSection
    ''' <summary>
    ''' WriteToXML saves this value, but ReadFromXML has no case for it, so a loaded section keeps
    ''' this initial value of 1.
    ''' </summary>
    Public SectionType As Integer = 1
    Public W, H As Single
    ''' <summary>
    ''' hcH becomes the cover C of both the top and the bottom reinforcement sets in
    ''' ParametrizationConcreteSection, and hcClear becomes their Cclear.
    ''' </summary>
    Public hcH, hcW, hcClear As Single
    Public ClearanceType As Integer
    Public tH, tW As Single
    ''' <summary>
    ''' Bar counts are stored as Single and passed unchanged to the N of each reinforcement set.
    ''' </summary>
    Public NlongTop, NlongBottom As Single
    Public NameLongTop, NameLongBottom As String
    ''' <summary>
    ''' ParametrizationConcreteSection builds only top and bottom sets, so the left and right counts
    ''' and diameters reach only drawing and XML.
    ''' </summary>
    Public NlongLeft, NlongRight As Single
    Public DlongTop, DlongBottom, DlongRight, DlongLeft As Single
    Public Atrans, Strans As Single
    Private NameTrans As String
    Public Nstirrups As Integer
    ''' <summary>
    ''' getI and getIz both overwrite this field, so it holds whichever of them ran last.
    ''' </summary>
    Public Ieq As Single   'Ieq=integral(Ex*z^2dA)/Eref
    ''' <summary>
    ''' getA and getAbearing both overwrite this field with different formulas, so it holds the last
    ''' one called.
    ''' </summary>
    Public Aeq As Single   'Aeq=integral(E/Eref*dA)
    Public ConcreteId As Integer
    Public SteelRebarId As Integer
    ''' <summary>
    ''' Rebuilt from the fields by ParametrizationConcreteSection, and read by the detailed checks,
    ''' by ModifyUnits and by the reinforcement-ratio text.
    ''' </summary>
    Friend SectionConcreteSection As MOD_ConcreteSections.ConcreteSection
    Friend DetailedSection As MOD_ConcreteDetailSection.ConcreteDetailedSection
    ''' <summary>
    ''' The YY pair is built only in ParametrizationConcreteDetailedSection, from a copy of
    ''' SectionConcreteSection analysed at an angle of π/2.
    ''' </summary>
    Friend SectionConcreteSectionYY As MOD_ConcreteSections.ConcreteSection
    Friend DetailedSectionYY As MOD_ConcreteDetailSection.ConcreteDetailedSection
    Public hasUserDefinedReinforcement As Boolean
    ''' <summary>
    ''' cloneMe and both parametrization methods copy these lists item by item, so two sections
    ''' never share a layer or a beam object.
    ''' </summary>
    Public UserRebars As New List(Of MOD_ConcreteSections.ReinforcementLayer)
    Public hasSteelBeams As Boolean
    Public PositionedBeams As New List(Of MOD_ConcreteSections.PositionedSteelBeam)
    'Graphics
    Public SectionGraphics As New GraphicsConcreteRec
    Public SideGraphics As New GraphicsConcreteRecSide
    Public PRS As New MOD_ConcreteSections.PrestressParameters

    ''' <summary>
    ''' 12 is four corners times three coordinates, which is the length of the array SectionVertices
    ''' returns.
    ''' </summary>
    Public numVertex As Integer = 12
    ''' <summary>
    ''' A single quad uses four indices, matching SectionIndices.
    ''' </summary>
    Public numIndices As Integer = 4


    ''' <summary>
    ''' 16 is four side quads times four indices each, matching SideIndices.
    ''' </summary>
    Public numSideNdices As Integer = 16
    ''' <summary>
    ''' 8 is four rectangle edges times two endpoints, matching WireIndices.
    ''' </summary>
    Public numWireIndices As Integer = 8
    ''' <summary>
    ''' 8 is four corner-to-previous-corner lines times two endpoints, matching WireSideIndices.
    ''' </summary>
    Public numWireSideIndices As Integer = 8

    ''' <summary>
    ''' The defaults are a 20 by 30 section with four bars top and bottom from Rebars entry 3,
    ''' stirrups from entry 1 at spacing 10, and material index 0. The constructor ends by building
    ''' SectionConcreteSection, so that object exists right after construction.
    ''' </summary>
    Public Sub New(ByVal name As Object)
        Me.Name = name
        ConcreteId = 0
        SteelRebarId = 0
        W = 20
        H = 30
        hcH = 1
        hcW = 1
        tH = 10
        tW = 10
        NlongTop = 4
        NlongBottom = 4
        NlongLeft = 0
        NlongRight = 0
        DlongTop = Rebars(3).D
        DlongBottom = Rebars(3).D
        DlongRight = 0
        DlongLeft = 0
        NameLongTop = Rebars(3).Name
        NameLongBottom = Rebars(3).Name
        NameTrans = Rebars(1).Name
        Atrans = Rebars(1).Ast
        Strans = 10
        Nstirrups = 1
        ParametrizationConcreteSection()
    End Sub
    Public Overrides Function CheckMaterialIndexes()
        ' Only the upper bound is enforced: an id past the end of a material table is cut to that
        ' table's last index, while a negative id is left as it is.
        SteelRebarId = Math.Min(SteelRebarId, Project3D.RebarSteel.GetUpperBound(0))
        ConcreteId = Math.Min(ConcreteId, Project3D.Concrete.GetUpperBound(0))
    End Function
    Public Overrides Function getE()
        ' This concrete modulus is also the reference modulus that divides the beam moduli in the
        ' transformed area and inertia.
        getE = Concrete(ConcreteId).E
    End Function
    Public Overrides Function getI(Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' The gross concrete inertia uses H as the depth. For the defaults it is 20 × 30³ / 12 =
        ' 45000.
        Ieq = W * H ^ 3 / 12
        If hasSteelBeams Then
            Dim Es As Single
            Dim Ebf, As1, Iyy, Ixx, teta As Single
            Es = Concrete(ConcreteId).E
            ' Every beam, internal or external, is added. Its own inertia is rotated to the
            ' section axis by (Ixx+Iyy)/2 + (Ixx−Iyy)/2·cos2θ, the parallel-axis term A·y² is
            ' added, and the sum is scaled by beam E over concrete E.
            For i As Integer = 1 To PositionedBeams.Count
                Ebf = PositionedBeams(i - 1).BM.E
                Ixx = PositionedBeams(i - 1).BM.Ixx
                Iyy = PositionedBeams(i - 1).BM.Iyy
                ' Degrees are converted to radians here. For example, 90° gives θ = π/2, cos 2θ =
                ' −1, and the rotated term reduces to Iyy.
                teta = PositionedBeams(i - 1).BM.Rotation / 360 * PI * 2   'in rad
                As1 = PositionedBeams(i - 1).BM.A
                Ieq = Ieq + Ebf / Es * ((Ixx + Iyy) / 2 + (Ixx - Iyy) / 2 * Math.Cos(2 * teta) + As1 * PositionedBeams(i - 1).y ^ 2)
            Next
        End If
        getI = Ieq
    End Function
    Public Function getIz(Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' The weak-axis inertia swaps the roles of the two dimensions. For the defaults it is 20³
        ' × 30 / 12 = 20000.
        Ieq = W ^ 3 * H / 12
        If hasSteelBeams Then
            Dim Es As Single
            Dim Ebf, As1, Iyy, Ixx, teta As Single
            Es = Concrete(ConcreteId).E
            For i As Integer = 1 To PositionedBeams.Count
                Ebf = PositionedBeams(i - 1).BM.E
                Ixx = PositionedBeams(i - 1).BM.Ixx
                Iyy = PositionedBeams(i - 1).BM.Iyy
                ' The extra π/2 flips the sign of cos 2θ, so an unrotated beam contributes Iyy
                ' here instead of Ixx, and the offset term uses the beam's x position rather than
                ' y.
                teta = PI / 2 + PositionedBeams(i - 1).BM.Rotation / 360 * PI * 2   'in rad
                As1 = PositionedBeams(i - 1).BM.A
                Ieq = Ieq + Ebf / Es * ((Ixx + Iyy) / 2 + (Ixx - Iyy) / 2 * Math.Cos(2 * teta) + As1 * PositionedBeams(i - 1).x ^ 2)
            Next
        End If
        getIz = Ieq
    End Function
    Public Overrides Function getOmega(Optional ByRef tampered As Object = False, Optional ByRef previousSectionid As Object = 0, Optional ByRef Li As Object = 0)
        getOmega = 0
    End Function
    Public Overrides Function getA(Optional ByVal Isplugged As Boolean = False, Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' The gross area is 600 for the defaults.
        Aeq = W * H
        If hasSteelBeams Then
            Dim Es, eb As Single
            Es = Concrete(ConcreteId).E
            For i As Integer = 1 To PositionedBeams.Count
                ' Only beams not flagged internal are added, each weighted by its E over the
                ' concrete E. A beam stiffer by a factor of 10 adds ten times its own area.
                If PositionedBeams(i - 1).IsInternal = False Then
                    eb = PositionedBeams(i - 1).BM.E
                    Aeq = Aeq + eb / Es * PositionedBeams(i - 1).BM.A
                End If
            Next
        End If
        getA = Aeq
    End Function
    Public Function getMass()
        Dim gc As Double
        ' The concrete weight term is the gross area times the concrete g. Each beam, internal or
        ' external, then adds its area times Steel(0).g.
        gc = W * H * Concrete(ConcreteId).g
        If hasSteelBeams Then
            For i As Integer = 1 To PositionedBeams.Count
                gc = gc + Steel(0).g * PositionedBeams(i - 1).BM.A
            Next
        End If
        ' The total is divided by the product of the first design section's water g and its ConvG
        ' factor.
        getMass = gc / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
    End Function
    Public Overrides Function getAbearing(Optional ByVal Isplugged As Boolean = False, Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' Same selection as getA, but the external steel areas are added unscaled, with no modular
        ' ratio.
        Aeq = W * H
        If hasSteelBeams Then
            Dim Es As Single
            Es = Concrete(ConcreteId).E
            For i As Integer = 1 To PositionedBeams.Count
                If PositionedBeams(i - 1).IsInternal = False Then
                    Aeq = Aeq + PositionedBeams(i - 1).BM.A
                End If
            Next
        End If
        getAbearing = Aeq
    End Function
    Public Overrides Function getAbearingSoil(Optional ByVal Isplugged As Boolean = False)
        getAbearingSoil = 0
    End Function
    Public Overrides Function getElasticSection(id As Object, scaleA As Object, scaleX As Object, scaleE As Object, scaleI As Object, Optional ByVal istapered As Object = False, Optional ByRef previoussectionid As Object = 0, Optional ByRef percentage As Object = 1)
        Dim elsection As New ElasticSection
        ' VB evaluates arguments left to right, so getIz runs after getI and Ieq ends up holding
        ' the Iz value. The scaleA factor is applied to both the area and the mass.
        elsection.inputElastic(id, scaleA * getA(), scaleE * getE(), scaleI * getI(), scaleI * getIz(), scaleA * getMass(), scaleX * getD(), scaleX * getDside())
        getElasticSection = elsection
    End Function

    Public Function getVolume(ByRef isPlugged) As Object
        ' The isPlugged argument is ignored, and the transformed area from getA is returned.
        getVolume = getA(False)
    End Function
    Public Overrides Function getD(Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' The result is the larger of W and the depth D of any external beam with non-zero Type.
        ' Beam depths replace the width only when larger and are never added to it.
        Dim m As Single = W
        If hasSteelBeams Then
            For i As Integer = 1 To PositionedBeams.Count
                If PositionedBeams(i - 1).IsInternal = False AndAlso PositionedBeams(i - 1).BM.Type <> 0 Then m = Math.Max(m, PositionedBeams(i - 1).BM.D)
            Next
        End If
        getD = m
    End Function
    Public Overrides Function getDside(Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal tampered As Boolean = False)
        ' Same rule as getD, but it starts from H.
        Dim m As Single = H
        If hasSteelBeams Then
            For i As Integer = 1 To PositionedBeams.Count
                If PositionedBeams(i - 1).IsInternal = False AndAlso PositionedBeams(i - 1).BM.Type <> 0 Then m = Math.Max(m, PositionedBeams(i - 1).BM.D)
            Next
        End If
        getDside = m
    End Function
    Public Overrides Function getPerimeter(Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' For the defaults the perimeter is 2×20 + 2×30 = 100. A qualifying beam's perimeter
        ' replaces this value only when it is larger.
        Dim m As Single = 2 * W + 2 * H
        If hasSteelBeams Then
            For i As Integer = 1 To PositionedBeams.Count
                If PositionedBeams(i - 1).IsInternal = False AndAlso PositionedBeams(i - 1).BM.Type <> 0 Then m = Math.Max(m, steelBeamPerimeter(PositionedBeams(i - 1).BM))
            Next
        End If
        getPerimeter = m
    End Function

    Public Overrides Function getExternalMaterial()
        If hasSteelBeams Then
            For i As Integer = 1 To PositionedBeams.Count
                ' Returns 0 as soon as any external beam is found. It returns 1 otherwise,
                ' including when hasSteelBeams is set but the list is empty.
                If PositionedBeams(i - 1).IsInternal = False Then getExternalMaterial = 0 : Exit Function
            Next
            getExternalMaterial = 1
        Else
            getExternalMaterial = 1
        End If
    End Function
    Public Overridable Shadows Function cloneMe()
        ' The constructor first builds SectionConcreteSection with defaults. The call after the
        ' copies rebuilds it from the copied values, so the clone's design model matches its
        ' fields.
        Dim Me2 As New ConcreteRecHoSec(Name)
        Me2.SectionType = SectionType
        Me2.W = W
        Me2.hcW = hcW
        Me2.H = H
        Me2.hcH = hcH
        Me2.hcClear = hcClear
        Me2.ClearanceType = ClearanceType
        Me2.NlongTop = NlongTop
        Me2.NlongBottom = NlongBottom
        Me2.NlongRight = NlongRight
        Me2.NlongLeft = NlongLeft
        Me2.DlongTop = DlongTop
        Me2.DlongBottom = DlongBottom
        Me2.DlongRight = DlongRight
        Me2.DlongLeft = DlongLeft
        Me2.Atrans = Atrans
        Me2.Strans = Strans
        Me2.Nstirrups = Nstirrups
        Me2.Ieq = Ieq
        Me2.Aeq = Aeq
        Me2.ConcreteId = ConcreteId
        Me2.SteelRebarId = SteelRebarId
        Me2.NameLongTop = NameLongTop
        Me2.NameLongBottom = NameLongBottom
        Me2.NameTrans = NameTrans
        Me2.hasUserDefinedReinforcement = hasUserDefinedReinforcement
        If hasUserDefinedReinforcement Then
            For i As Integer = 1 To UserRebars.Count
                Me2.UserRebars.Add(copyReinforcmentLayer(UserRebars(i - 1)))
            Next
        End If
        Me2.hasSteelBeams = hasSteelBeams
        If hasSteelBeams Then
            For i As Integer = 1 To PositionedBeams.Count
                Me2.PositionedBeams.Add(copyPositionedSteelBeam(PositionedBeams(i - 1)))
            Next
        End If
        ' PRS.Copy fills the clone's own PRS object from this one.
        PRS.Copy(Me2.PRS)
        Me2.ParametrizationConcreteSection()
        cloneMe = Me2
    End Function
    Public Overrides Sub DrawSection(ByRef illustration As PictureBox, ByRef graphics As Graphics, Optional ByVal percentage As Single = 1.0, Optional ByVal previousSectionId As Integer = 0, Optional ByVal isNonPrismatic As Boolean = False)
        ' The order is required: the target is defined, then the data is loaded, then rendering
        ' runs.
        SectionGraphics.define(illustration, illustration.BackColor, False)
        SectionGraphics.inputDrawdata(W, H, hcW, hcH, DlongTop, DlongBottom, DlongLeft, DlongRight, NlongTop, NlongBottom, NlongLeft, NlongRight, Nstirrups, PositionedBeams, hasSteelBeams, hasUserDefinedReinforcement, UserRebars, PRS)
        SectionGraphics.rendering(graphics)
    End Sub
    Public Overrides Sub DrawSide(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByRef mybuffer As BufferedGraphics, ByVal Lall As Single, ByVal DL As Single, ByVal Li As Single, ByVal scaleX As Single, ByVal scaleY As Single, ByVal pointofAxis As Single, Optional isNonPrismatic As Boolean = False, Optional previousSectionId As Integer = 0)
        SideGraphics.define(illustration, illustration.BackColor, True, mybuffer)
        ' Only the height, scaled by ConvDX, describes the section in the side view.
        SideGraphics.inputDrawdata(H * GeneralInfo().ConvDX, Lall, DL, pointofAxis, Li, scaleX, scaleY)
        SideGraphics.draw()
    End Sub
    Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
        ' The element names written here must match the Case labels in ReadFromXML for a saved
        ' section to load back. Layers and beams are nested inside this element.
        x.WriteStartElement("NonHelicalSection")
        x.WriteAttributeString("ID", ID)
        x.WriteElementString("SectionType", SectionType)
        x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
        x.WriteElementString("Name", Name)
        x.WriteElementString("W", W)
        x.WriteElementString("hcW", hcW)
        x.WriteElementString("H", H)
        x.WriteElementString("hcH", hcH)
        x.WriteElementString("ClearanceType", ClearanceType)
        x.WriteElementString("hcClear", hcClear)
        x.WriteElementString("NlongTop", NlongTop)
        x.WriteElementString("NlongBottom", NlongBottom)
        x.WriteElementString("NlongLeft", NlongLeft)
        x.WriteElementString("NlongRight", NlongRight)
        x.WriteElementString("DlongTop", DlongTop)
        x.WriteElementString("DlongBottom", DlongBottom)
        x.WriteElementString("DlongLeft", DlongLeft)
        x.WriteElementString("DlongRight", DlongRight)
        x.WriteElementString("Nstirrups", Nstirrups)
        x.WriteElementString("Atrans", Atrans)
        x.WriteElementString("Strans", Strans)
        x.WriteElementString("Ieq", Ieq)
        x.WriteElementString("Aeq", Aeq)
        x.WriteElementString("ConcreteId", ConcreteId)
        x.WriteElementString("SteelRebarId", SteelRebarId)
        x.WriteElementString("hasUserDefinedReinforcement", hasUserDefinedReinforcement)
        If hasUserDefinedReinforcement Then
            For i As Integer = 1 To UserRebars.Count
                WriteReinforcementLayerXML(x, ID, UserRebars(i - 1))
            Next
        End If
        x.WriteElementString("hasSteelBeams", hasSteelBeams)
        If hasSteelBeams Then
            For i As Integer = 1 To PositionedBeams.Count
                WritePositionedSteelBeamXML(PositionedBeams(i - 1), x, ID)
            Next
        End If
        PRS.WriteXML(x, "PRS")
        x.WriteEndElement()
    End Sub

    Public Sub ReadFromXML(ByRef xL As XmlNode)
        Dim xn As XmlNode
        ' Elements with unrecognised names are skipped. Text is converted implicitly to each
        ' field's type, so text that does not parse as that type throws.
        For Each xn In xL.ChildNodes
            Select Case xn.LocalName
                Case "Name" : Name = xn.InnerText
                Case "H" : H = xn.InnerText
                Case "hcH" : hcH = xn.InnerText
                Case "W" : W = xn.InnerText
                Case "hcW" : hcW = xn.InnerText
                Case "ClearanceType" : ClearanceType = xn.InnerText
                Case "hcClear" : hcClear = xn.InnerText
                Case "NlongTop" : NlongTop = xn.InnerText
                Case "NlongBottom" : NlongBottom = xn.InnerText
                Case "NlongLeft" : NlongLeft = xn.InnerText
                Case "NlongRight" : NlongRight = xn.InnerText
                Case "DlongTop" : DlongTop = xn.InnerText
                Case "DlongBottom" : DlongBottom = xn.InnerText
                Case "DlongLeft" : DlongLeft = xn.InnerText
                Case "DlongRight" : DlongRight = xn.InnerText
                Case "Nstirrups" : Nstirrups = xn.InnerText
                Case "Atrans" : Atrans = xn.InnerText
                Case "Strans" : Strans = xn.InnerText
                Case "Ieq" : Ieq = xn.InnerText
                Case "Aeq" : Aeq = xn.InnerText
                Case "ConcreteId" : ConcreteId = xn.InnerText
                Case "SteelRebarId" : SteelRebarId = xn.InnerText
                Case "hasSteelBeams" : hasSteelBeams = xn.InnerText
                Case "PositionedSteelBeam"
                    ' Beams and layers are appended without clearing the lists first, so reading
                    ' is meant for a freshly constructed instance.
                    PositionedBeams.Add(New MOD_ConcreteSections.PositionedSteelBeam)
                    ReadPositionedSteelBeamXML(PositionedBeams(PositionedBeams.Count - 1), xn)
                Case "hasUserDefinedReinforcement" : hasUserDefinedReinforcement = xn.InnerText
                Case "ReinforcementLayer"
                    UserRebars.Add(New MOD_ConcreteSections.ReinforcementLayer)
                    ReadReinforcementLayerXML(xn, UserRebars(UserRebars.Count - 1))
                Case "PrestressParameters" : PRS.ReadXML(xn.ChildNodes)
            End Select
        Next
        ' The design model is rebuilt at the end so that it reflects the loaded values rather than
        ' the constructor defaults.
        ParametrizationConcreteSection()
    End Sub
    Public Sub ParametrizationConcreteSection()
        ' Each call creates a fresh object. DetailedSection, built from the previous one, stays
        ' stale until ParametrizationConcreteDetailedSection runs again.
        SectionConcreteSection = New MOD_ConcreteSections.ConcreteSection(1)
        SectionConcreteSection.Name = Name
        SectionConcreteSection.Type = 0   'open section
        SectionConcreteSection.ConcMatIndex = ConcreteId
        SectionConcreteSection.RebarMatIndex = SteelRebarId
        SectionConcreteSection.H = H
        SectionConcreteSection.Bf = W
        ' Setting flange and web widths both to W describes a solid rectangle.
        SectionConcreteSection.Tw = W
        ReDim SectionConcreteSection.RStop(0)
        SectionConcreteSection.RStop(0) = New MOD_ConcreteSections.ReinforcementSet
        SectionConcreteSection.RStop(0).R.D = DlongTop
        SectionConcreteSection.RStop(0).R.Name = NameLongTop
        ' The bar area comes from the diameter: D = 2 gives Ast = π ≈ 3.14.
        SectionConcreteSection.RStop(0).R.Ast = DlongTop ^ 2 * Math.PI / 4
        SectionConcreteSection.RStop(0).N = NlongTop
        SectionConcreteSection.RStop(0).C = hcH

        ReDim SectionConcreteSection.RSbot(0)
        SectionConcreteSection.RSbot(0) = New MOD_ConcreteSections.ReinforcementSet
        SectionConcreteSection.RSbot(0).R.D = DlongBottom
        SectionConcreteSection.RSbot(0).R.Name = NameLongBottom
        SectionConcreteSection.RSbot(0).R.Ast = DlongBottom ^ 2 * Math.PI / 4
        SectionConcreteSection.RSbot(0).N = NlongBottom
        SectionConcreteSection.RSbot(0).C = hcH
        SectionConcreteSection.RSbot(0).Cclear = hcClear
        SectionConcreteSection.RStop(0).Cclear = hcClear
        SectionConcreteSection.ClearanceType = ClearanceType
        SectionConcreteSection.Rv.Ast = Atrans
        SectionConcreteSection.Rv.Name = NameTrans
        ' The stirrup diameter is recovered from its area: Atrans = π gives D = 2.
        SectionConcreteSection.Rv.D = Math.Sqrt((4 * Atrans / PI))
        SectionConcreteSection.N_stirrup_legs = Nstirrups
        SectionConcreteSection.UseUserRebars = hasUserDefinedReinforcement
        If hasUserDefinedReinforcement Then
            ' The list is cleared before the copy so that user layers are not duplicated.
            SectionConcreteSection.UserRebars.Clear()
            For i As Integer = 1 To UserRebars.Count
                SectionConcreteSection.UserRebars.Add(copyReinforcmentLayer(UserRebars(i - 1)))
            Next
        End If
        SectionConcreteSection.HasSteelBeams = hasSteelBeams
        If hasSteelBeams Then
            For i As Integer = 1 To PositionedBeams.Count
                SectionConcreteSection.SteelBMS.Add(copyPositionedSteelBeam(PositionedBeams(i - 1)))
            Next
        End If
        PRS.Copy(SectionConcreteSection.PRS)
    End Sub
    Friend Sub ParametrizationFromConcreteSection(ByRef concretesection As MOD_ConcreteSections.ConcreteSection)
        H = concretesection.H
        W = concretesection.Bf
        Name = concretesection.Name
        DlongTop = concretesection.RStop(0).R.D
        NameLongTop = concretesection.RStop(0).R.Name
        ' The stored diameter ends up as the equivalent diameter of the set's Ast. For example,
        ' Ast = π gives DlongTop = 2.
        DlongTop = Math.Sqrt(4 * concretesection.RStop(0).R.Ast / Math.PI)
        NlongTop = concretesection.RStop(0).N
        hcH = concretesection.RStop(0).C
        DlongBottom = concretesection.RSbot(0).R.D
        NameLongBottom = concretesection.RSbot(0).R.Name
        DlongBottom = Math.Sqrt(4 * concretesection.RSbot(0).R.Ast / Math.PI)
        NlongBottom = concretesection.RSbot(0).N
        ' hcW takes the bottom set's cover. ParametrizationConcreteSection fills that cover from
        ' hcH.
        hcW = concretesection.RSbot(0).C
        hcClear = concretesection.RStop(0).Cclear
        ClearanceType = concretesection.ClearanceType
        Atrans = concretesection.Rv.Ast
        NameTrans = concretesection.Rv.Name
        Nstirrups = concretesection.N_stirrup_legs
        ConcreteId = concretesection.ConcMatIndex
        SteelRebarId = concretesection.RebarMatIndex
        ' Both lists are cleared before copying. A Nothing source list leaves the corresponding
        ' list empty.
        UserRebars.Clear()
        hasUserDefinedReinforcement = concretesection.UseUserRebars
        If hasUserDefinedReinforcement Then
            If Not concretesection.UserRebars Is Nothing Then
                For i As Integer = 1 To concretesection.UserRebars.Count
                    UserRebars.Add(copyReinforcmentLayer(concretesection.UserRebars(i - 1)))
                Next
            End If
        End If
        PositionedBeams.Clear()
        hasSteelBeams = concretesection.HasSteelBeams
        If hasSteelBeams Then
            If Not concretesection.SteelBMS Is Nothing Then
                For i As Integer = 1 To concretesection.SteelBMS.Count
                    PositionedBeams.Add(copyPositionedSteelBeam(concretesection.SteelBMS(i - 1)))
                Next
            End If
        End If
    End Sub

    Friend Sub WizardInput(ByVal H, ByVal hc, ByVal Dlong, ByVal Nlong, ByVal namelong, ByVal concreteId, ByVal steelrebarId)

        ' The wizard always produces a square section, with W equal to H.
        W = H
        Me.H = H
        hcH = hc
        hcW = hc
        DlongTop = Dlong
        DlongBottom = Dlong
        NlongTop = Nlong
        NlongBottom = Nlong
        NameLongTop = namelong
        NameLongBottom = namelong
        ' The stirrup size comes from Rebars entry 0, unlike the constructor, which uses entry 1.
        Atrans = Rebars(0).Ast
        NameTrans = Rebars(0).Name
        Me.ConcreteId = concreteId
        Me.SteelRebarId = steelrebarId
        ' A count of 1 is turned into a single user-defined layer holding one bar at X1 = Y1 = 0
        ' with area πD²/4. Any other count uses the standard top and bottom layout.
        If Nlong = 1 Then
            hasUserDefinedReinforcement = True
            UserRebars.Clear()
            UserRebars.Add(New MOD_ConcreteSections.ReinforcementLayer())
            UserRebars(0).X1 = 0
            UserRebars(0).Y1 = 0
            UserRebars(0).nBars = 1
            UserRebars(0).R.D = Dlong
            UserRebars(0).R.Name = namelong
            UserRebars(0).R.Ast = PI * Dlong ^ 2 / 4
        Else
            hasUserDefinedReinforcement = False
        End If
        ' SectionConcreteSection is not rebuilt here, so ParametrizationConcreteSection must run
        ' afterwards for the design model to see these values.
        Nstirrups = 2
        hasSteelBeams = False
    End Sub
    Public Sub ParametrizationConcreteDetailedSection(ByVal ConcCodeIndex)
        DetailedSection = New MOD_ConcreteDetailSection.ConcreteDetailedSection
        ' The same material factor is used for both the 0 and the π/2 envelopes.
        Dim PHI_MAT As Double = GFRP_DesignCode.Return_PHI_MAT(True, True)
        ' Material strengths must be set and design values passed before the detailed section is
        ' built from this object.
        SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        SectionConcreteSection.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))
        DetailedSection.SetFromConcreteSection(SectionConcreteSection, 0, True, True, True, 0, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        DetailedSection.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, SectionConcreteSection, ConcreteCodes(ConcCodeIndex), PHI_MAT, Project3D.GeneralInfo, False, False, 0)

        SectionConcreteSectionYY = New MOD_ConcreteSections.ConcreteSection(1)
        ' The YY analysis starts from a copy of the main section and gets its own material setup,
        ' so the two detailed sections do not share one object.
        SectionConcreteSection.Copy(SectionConcreteSectionYY)
        SectionConcreteSectionYY.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        SectionConcreteSectionYY.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))

        DetailedSectionYY = New MOD_ConcreteDetailSection.ConcreteDetailedSection()
        ' The angle π/2 is passed both here and to GenerateEnvelope below, together with a True
        ' flag that the angle-0 envelope does not get.
        DetailedSectionYY.SetFromConcreteSection(SectionConcreteSectionYY, PI / 2, True, True, True, 0, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        DetailedSectionYY.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, SectionConcreteSectionYY, ConcreteCodes(ConcCodeIndex), PHI_MAT, Project3D.GeneralInfo, False, True, PI / 2)

    End Sub
    ''' <summary>
    ''' ParametrizationConcreteDetailedSection must have run, or DetailedSection is Nothing.
    ''' </summary>
    Public Function GetChecks(ByVal Myl, ByVal Fstr1)
        ' Delegates to the envelope built at angle 0.
        Return DetailedSection.GetChecks(Myl, Fstr1)
    End Function
    Public Function GetChecksYY(ByVal Myl, ByVal Fstr1)
        ' Reads the π/2 envelope, which also exists only after
        ' ParametrizationConcreteDetailedSection has run.
        Return DetailedSectionYY.GetChecks(Myl, Fstr1)
    End Function
    Public Function getConcreteSection()
        ' Strengths are refreshed from the project material tables on each call, so material edits
        ' made since the last parametrization are picked up.
        SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        getConcreteSection = SectionConcreteSection
    End Function
    Public Function getDetailedSection()
        getDetailedSection = DetailedSection
    End Function

    Public Function getDetailedSectionYY()
        getDetailedSectionYY = DetailedSectionYY
    End Function
    Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
        ' Units are converted inside the design model and the fields are then pulled back from it,
        ' so only values that this model carries are converted.
        SectionConcreteSection.ModifyUnits(U, DoRound)
        ParametrizationFromConcreteSection(SectionConcreteSection)
    End Sub
    Public Function quickSummary(ByVal Type As Integer)
        ' Type values 0 to 3 select which text is returned. Any other value leaves the result
        ' unset, so Nothing is returned.
        If Type = 0 Then
            quickSummary = " Section "
        ElseIf Type = 1 Then
            If hasSteelBeams And PositionedBeams.Count > 0 Then
                Dim X As String = ""
                For i As Integer = 1 To PositionedBeams.Count
                    X = X & ", " & PositionedBeams(i - 1).BM.DES
                Next
                quickSummary = "Composite Rectangular Concrete"
            Else
                quickSummary = " Rectangular Concrete"
            End If
        ElseIf Type = 2 Then
            quickSummary = "Section Dimensions"
        ElseIf Type = 3 Then
            quickSummary = "B=" & W & GeneralInfo().UnitD & ", H=" & H & GeneralInfo().UnitD
        End If
    End Function
    Public Overrides Function getSectionDescription(Optional ByVal istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0) As Object
        ' The result is a 3 by 2 table: column 0 holds the label and column 1 holds the value.
        Dim Section(2, 1) As String
        Section(0, 0) = "Section Shape"
        If hasSteelBeams And PositionedBeams.Count > 0 Then
            Dim X As String = ""
            For i As Integer = 1 To PositionedBeams.Count
                X = X & ", " & PositionedBeams(i - 1).BM.DES
            Next
            Section(0, 1) = "Composite Rectangu Concrete  with" & X
        Else
            Section(0, 1) = " Rectangular Concrete"
        End If
        Section(1, 0) = "Section Dimensions"
        Section(1, 1) = "B=" & W & GeneralInfo().UnitD & ", H=" & H & GeneralInfo().UnitD
        Section(2, 0) = "Section Reinforcement"
        If Not hasUserDefinedReinforcement Then
            Section(2, 1) = "Top: " & NlongTop & " " & NameLongTop & ",Bot: " & NlongBottom & " " & NameLongBottom
        Else
            Section(2, 1) = "User Defined"
        End If
        If Not SectionConcreteSection Is Nothing Then
            ' The reinforcement ratio is appended only when it is positive, rounded to two
            ' decimals; for example, 1.234 is shown as 1.23%.
            Dim RR As Double = SectionConcreteSection.ReturnReinforcementPercent
            If RR > 0 Then
                Section(2, 1) = Section(2, 1) & ", " & GREEK_R & "= " & Math.Round(RR, 2) & "%"
            End If
        End If
        Return Section
    End Function
    Public Function DrawSection3D(ByVal xc As Object, ByVal yc As Object, ByVal zc As Object, ByVal vertexId As Object, ByVal connectWithPrevious As Object, ByVal thetax As Object, ByVal thetay As Object, ByVal thetaz As Object, ByVal wireOffset As Object, Optional ByVal color As Object = 0)
        Dim inf As New SectionGraphicsStorage
        ' Faces and wireframe share identical vertex positions, computed by two separate calls.
        inf.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        inf.Wirevertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        inf.Sectionindices = SectionIndices(vertexId)
        inf.Sectioncolors = SectionColors(color)
        inf.Wireindices = WireIndices(vertexId)
        inf.Wirecolors = WireColors()
        ' Side indices point into the previous ring of vertices, at vertexId − 4, so they are
        ' built only when a previous section exists.
        If connectWithPrevious Then
            inf.SideIndices = SideIndices(vertexId)
            inf.WireSideIndices = WireSideIndices(vertexId)
        End If
        inf.renderingstyle = 0
        Return inf
    End Function
    Public Function SectionVertices(ByVal xc, ByVal yc, ByVal zc, Optional ByVal thetax = 0, Optional ByVal thetay = 0, Optional ByVal thetaz = 0)
        ' The x half-width comes from H and the y half-height from W. With the defaults, ConvDX =
        ' 1 and the centre at the origin, the corners are (−15,−10), (15,−10), (15,10) and
        ' (−15,10).
        Dim Hs As Double = W * GeneralInfo().ConvDX
        Dim Ws As Double = H * GeneralInfo().ConvDX
        Dim v() As Single = {xc - Ws / 2, yc - Hs / 2, zc, xc + Ws / 2, yc - Hs / 2, zc, xc + Ws / 2, yc + Hs / 2, zc, xc - Ws / 2, yc + Hs / 2, zc}
        ' Each of the four corners is rotated in place about the section centre.
        For i As Double = 1 To v.Count / 3
            rotatePoint(v(3 * (i - 1)), v(3 * (i - 1) + 1), v(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next
        SectionVertices = v
    End Function
    Public Function SectionIndices(ByVal vertexId)
        Dim myArray() As Integer = {vertexId + 0, vertexId + 1, vertexId + 2, vertexId + 3}
        SectionIndices = myArray
    End Function

    Public Function SectionColors(ByVal color As Object)
        Dim cc(11) As Single
        ' For color 0 all three channels are equal greys. For i = 1 to 4 they are about 0.825,
        ' 0.893, 0.825 and 0.663. Any other color fills only the red channel, at about 0.65.
        If color = 0 Then
            For i As Integer = 1 To 4
                cc(3 * i - 3) = 0.6627450980392157 + Math.Sin(i * PI / 4) * 0.23
                cc(3 * i - 2) = 0.6627450980392157 + Math.Sin(i * PI / 4) * 0.23
                cc(3 * i - 1) = 0.6627450980392157 + Math.Sin(i * PI / 4) * 0.23
            Next
        Else
            For i As Integer = 1 To 4
                cc(3 * i - 3) = 0.7 - Math.Cos(i * 2 * PI / 33) * 0.05
                cc(3 * i - 2) = 0
                cc(3 * i - 1) = 0
            Next
        End If
        SectionColors = cc
    End Function
    Public Function SideIndices(ByVal vertexId)
        Dim n As Integer = 4
        ' Builds four quads, each joining one rectangle edge to the same edge of the previous
        ' ring. For vertexId = 4 the first quad is 4, 5, 1, 0.
        Dim myArraySide() As Integer = {vertexId, vertexId + 1, vertexId + 1 - n, vertexId - n, vertexId + 1, vertexId + 2, vertexId + 2 - n, vertexId + 1 - n, vertexId + 2, vertexId + 3, vertexId + 3 - n, vertexId + 2 - n, vertexId + 3, vertexId, vertexId - n, vertexId + 3 - n}
        SideIndices = myArraySide
    End Function
    Public Function WireIndices(ByVal vertexId)
        ' Consecutive index pairs trace the outline, and the last pair, 3 to 0, closes the loop.
        Dim myArrayWire() As Integer = {vertexId + 0, vertexId + 1, vertexId + 1, vertexId + 2, vertexId + 2, vertexId + 3, vertexId + 3, vertexId + 0}
        WireIndices = myArrayWire
    End Function
    Public Function WireColors()
        Dim cc(11) As Single
        For i As Integer = 1 To 4
            ' All channels are zero, so every wire vertex is black.
            cc(3 * i - 3) = 0
            cc(3 * i - 2) = 0
            cc(3 * i - 1) = 0
        Next
        WireColors = cc
    End Function
    Public Function WireSideIndices(ByVal vertexId)
        Dim n As Integer = 4
        ' Each corner is paired with its counterpart in the previous ring. For vertexId = 4 the
        ' pairs are (4,0), (5,1), (6,2) and (7,3).
        Dim myArraySide() As Integer = {vertexId, vertexId - n, vertexId + 1, vertexId + 1 - n, vertexId + 2, vertexId + 2 - n, vertexId + 3, vertexId + 3 - n}
        WireSideIndices = myArraySide
    End Function
    Public Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        ' The point is moved so the pivot is at the origin; otherwise the rotations would turn
        ' about the global origin.
        x = x - xc
        y = y - yc
        z = z - zc
        ' The rotations are applied in the order z, then x, then y. Rotations do not commute, so
        ' changing this order moves the points. A zero angle skips its step.
        If Not thetaz = 0 Then
            Dim X1 As Single = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            Dim Y1 As Single = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = X1 : y = Y1
        End If

        If Not thetax = 0 Then
            Dim Y2, Z2 As Single
            Y2 = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            Z2 = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = Z2 : y = Y2
        End If

        If Not thetay = 0 Then
            Dim Z3, X3 As Single
            ' This is the standard rotation about the y axis, applied last to the results of the z
            ' and x steps.
            Z3 = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            X3 = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = X3 : z = Z3
        End If
        x = x + xc
        y = y + yc
        z = z + zc
    End Sub
    Public Sub adjustNumVertexes()

    End Sub
End Class
