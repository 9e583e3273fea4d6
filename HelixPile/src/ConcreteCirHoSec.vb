' Models a hollow circular concrete section, optionally with embedded steel beams, user-defined
' rebar layers and prestress data. The public fields are the editable state.
' ParametrizationConcreteSection mirrors them into a concreteSection and is run by the
' constructor, cloneMe and ReadFromXML; ParametrizationFromConcreteSection copies values back,
' which ModifyUnits uses after converting units. The geometry queries (area, inertia, diameter,
' perimeter, mass) compute transformed composite properties from the fields, with steel beams
' scaled by the ratio of their modulus to the concrete modulus. Drawing, a 64-vertex 3D ring mesh,
' XML persistence and the analysis-section writer GenerateSection all read the same fields.
Imports System.Math
Imports System.Xml
Imports HelixPile.MOD_ConcreteSections

Friend Class ConcreteCirHoSec
    Inherits ParentSection

    ''' <summary>
    ''' Written to XML as SectionType but not read back by ReadFromXML, so a loaded section keeps
    ''' this default.
    ''' </summary>
    Public SectionType As Integer = 8
    Public D As Single
    ''' <summary>
    ''' Inner diameter. The constructor leaves it at 0, so every area and inertia formula reduces to
    ''' a solid disk until a value is set or loaded.
    ''' </summary>
    Public D0 As Single
    ''' <summary>
    ''' Passed as the cover C of the longitudinal rebar set; hcClear and ClearanceType go to the
    ''' matching clear-cover fields of the concreteSection.
    ''' </summary>
    Public hc As Single
    Public hcClear As Single
    Public ClearanceType As Integer
    ''' <summary>
    ''' Nlong is the bar count and Along the area of one bar. Bar diameters elsewhere are derived as
    ''' sqrt(4*Along/PI), so Along = 4.91 gives about 2.5.
    ''' </summary>
    Public Nlong As Single
    Public Along As Single
    Public Nbundle As Single
    Public Atrans As Single
    Public Strans As Single
    ''' <summary>
    ''' Ieq caches the last result of getI, and Aeq the last result of getA or getAbearing, since
    ''' both overwrite it. WriteToXML stores whichever values they last held.
    ''' </summary>
    Public Ieq As Single
    Public Aeq As Single
    Public ConcreteId As Integer
    Public SteelRebarId As Integer
    Public nameLong As String
    Public nameTrans As String

    ''' <summary>
    ''' Working copy built from the fields by ParametrizationConcreteSection. The YY pair and both
    ''' detailed sections are produced only by ParametrizationConcreteDetailedSection and stay
    ''' Nothing until it runs.
    ''' </summary>
    Friend SectionConcreteSection As concreteSection
    Friend DetailedSection As ConcreteDetailedSection
    Friend SectionConcreteSectionYY As concreteSection
    Friend DetailedSectionYY As ConcreteDetailedSection


    Public hasUserDefinedReinforcement As Boolean
    ''' <summary>
    ''' These lists are copied into clones, into the concreteSection and into XML only when the
    ''' matching has... flag is True.
    ''' </summary>
    Public UserRebars As New List(Of ReinforcementLayer)
    Public hasSteelBeams As Boolean
    Public PositionedBeams As New List(Of PositionedSteelBeam) ' steel beams
    Public SectionGraphics As New GraphicsConcreteCircularHollow
    Public SideGraphics As New GraphicsConcreteCircularHollowSide

    Public PRS As New PrestressParameters


    ''' <summary>
    ''' Sets defaults from the Rebars table (entry 3 for longitudinal bars, entry 1 for transverse
    ''' bars) and then builds SectionConcreteSection, so the object is usable at once. D0 stays 0.
    ''' </summary>
    Sub New(sectionName)
        Name = sectionName
        ConcreteId = 0
        nameLong = Rebars(3).Name
        nameTrans = Rebars(1).Name
        SteelRebarId = 0
        D = 50
        hc = 5
        Nlong = 20
        Along = Rebars(3).Ast
        Nbundle = 1
        Atrans = Rebars(1).Ast
        Strans = 10
        ParametrizationConcreteSection()

    End Sub
    Public Overrides Function CheckMaterialIndexes()
        ' Clamps the stored material indexes down to the last entry of each project table; for
        ' example, ConcreteId 5 with an upper bound of 3 becomes 3.
        SteelRebarId = Math.Min(SteelRebarId, Project3D.RebarSteel.GetUpperBound(0))
        ConcreteId = Math.Min(ConcreteId, Project3D.Concrete.GetUpperBound(0))
    End Function
    Public Overrides Function getE()
        Return Project3D.Concrete(ConcreteId).E ' Modulus of elasticity
    End Function
    Public Overrides Function getI(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False)
        ' Gross ring inertia. D = 50 and D0 = 30 give PI*(6250000 - 810000)/64 ≈ 267,035.
        Ieq = PI * D ^ 4 / 64 - PI * D0 ^ 4 / 64   ' Second moment of area
        ' Every beam, internal or not, adds its inertia about the section axis: its two inertias
        ' rotated by the Mohr transform, plus A*y^2 for its offset, all scaled by Es/E.
        If hasSteelBeams Then
            Dim Iy, Ix, A, E, theta As Single
            E = Concrete(ConcreteId).E
            For i = 1 To PositionedBeams.Count
                Dim Es As Single = PositionedBeams(i - 1).BM.E
                ' Strong axis
                Iy = PositionedBeams(i - 1).BM.Ixx
                Ix = PositionedBeams(i - 1).BM.Iyy
                ' Converts degrees to radians. At 0° the cosine term leaves Iy (the Ixx value); at
                ' 90°, cos(PI) = -1 leaves Ix (the Iyy value); 45° gives their mean.
                theta = PositionedBeams(i - 1).BM.Rotation / 360 * PI * 2 ' rotation in rad
                ' Area
                A = PositionedBeams(i - 1).BM.A
                Ieq += Es / E * ((Iy + Ix) / 2 + (Iy - Ix) / 2 * Math.Cos(2 * theta) + A * PositionedBeams(i - 1).y ^ 2)
            Next
        End If
        Return Ieq
    End Function
    Public Overrides Function getA(Optional ByVal Isplugged As Boolean = False,
                                   Optional ByVal percentage As Single = 1,
                                   Optional ByVal previousSectionId As Integer = 0,
                                   Optional isNonPrismatic As Boolean = False)
        ' Ring area; D = 50 and D0 = 30 give PI/4*(2500 - 900) ≈ 1256.6. Beams flagged IsInternal
        ' are skipped, and the others each add Es/E times their area.
        Aeq = PI * D ^ 2 / 4 - PI * D0 ^ 2 / 4      ' Area
        If hasSteelBeams Then
            Dim E As Single = Concrete(ConcreteId).E
            For i = 1 To PositionedBeams.Count
                If PositionedBeams(i - 1).IsInternal = True Then Continue For
                Dim Es As Single = PositionedBeams(i - 1).BM.E
                Aeq += Es / E * PositionedBeams(i - 1).BM.A
            Next
        End If
        Return Aeq
    End Function
    Public Overrides Function getAbearing(Optional ByVal Isplugged As Boolean = False,
                                   Optional ByVal percentage As Single = 1,
                                   Optional ByVal previousSectionId As Integer = 0,
                                   Optional isNonPrismatic As Boolean = False)
        ' Ring area for end bearing. When plugged the whole disk counts, giving 1963.5 instead of
        ' 1256.6 for D = 50, D0 = 30. This also overwrites the cached Aeq.
        Aeq = PI * D ^ 2 / 4 - PI * D0 ^ 2 / 4      ' Area
        If Isplugged Then
            Aeq = PI * D ^ 2 / 4
        End If
        Return Aeq
    End Function
    Public Overrides Function getAbearingSoil(Optional ByVal Isplugged As Boolean = False)
        ' Only a plugged section bears on the soil inside the void: the inner disk, 706.9 for D0 =
        ' 30. Together with the ring area this adds up to the full disk.
        If Isplugged Then
            Return PI * D0 ^ 2 / 4
        Else
            Return 0
        End If
    End Function
    Public Overrides Function getElasticSection(id, scaleA, scaleX, scaleE, scaleI, Optional istapered = False,
                                                Optional ByRef previoussectionid = 0, Optional ByRef percentage = 1)
        ' The section is treated as axisymmetric: the same inertia goes into both axes, and the
        ' outer dimension from getD into both dimensions. The calls to getA and getI also refresh
        ' Aeq and Ieq.
        Dim ElasticSec As New ElasticSection
        ElasticSec.inputElastic(id, scaleA * getA(),
                                scaleE * getE(),
                                scaleI * getI(),
                                scaleI * getI(), scaleA * getMass(), scaleX * getD(), scaleX * getD())

        Return ElasticSec
    End Function
    Public Overrides Function getExternalMaterial()
        ' Returns 0 as soon as any beam lies outside the concrete (IsInternal False), and 1 when
        ' all beams are internal or there are none.
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                If PositionedBeams(i - 1).IsInternal = False Then Return 0
            Next
            Return 1
        Else : Return 1
        End If
    End Function
    Public Overrides Function getD(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False)
        ' The outer dimension is the larger of D and the depth of any external beam whose Type is
        ' not 0; for example, D = 50 with an external beam of D = 60 returns 60. Type 0 beams
        ' never widen it.
        Dim D_Out As Single = D
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                If PositionedBeams(i - 1).IsInternal = False AndAlso PositionedBeams(i - 1).BM.Type <> 0 Then D_Out = Max(D_Out, PositionedBeams(i - 1).BM.D)
            Next
        End If
        Return D_Out
    End Function
    Function getVolume(ByRef isPlugged) ' m3
        Return getA()
    End Function
    Public Overrides Function getDside(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional tampered As Boolean = False)
        ' Same rule as getD, applied to the side dimension.
        Dim D_Out As Single = D
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                If PositionedBeams(i - 1).IsInternal = False AndAlso PositionedBeams(i - 1).BM.Type <> 0 Then D_Out = Max(D_Out, PositionedBeams(i - 1).BM.D)
            Next
        End If
        Return D_Out
    End Function
    Public Overrides Function getPerimeter(Optional ByVal percentage As Single = 1, Optional ByVal previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False)
        ' Circumference PI*D, replaced by the perimeter of any external beam with Type not 0 whose
        ' perimeter is larger.
        Dim Perimeter As Single = PI * D
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                If PositionedBeams(i - 1).IsInternal = False AndAlso PositionedBeams(i - 1).BM.Type <> 0 Then Perimeter = Max(Perimeter, steelBeamPerimeter(PositionedBeams(i - 1).BM))
            Next
        End If
        Return Perimeter
    End Function
    Public Overrides Function cloneMe()
        ' The constructor runs ParametrizationConcreteSection with default values, so every field
        ' is then overwritten and the concrete section is rebuilt at the end.
        Dim ny As New ConcreteCirHoSec(Name)

        ny.SectionType = SectionType
        ny.D = D
        ny.D0 = D0
        ny.hc = hc
        ny.hcClear = hcClear
        ny.ClearanceType = ClearanceType
        ny.Nlong = Nlong
        ny.Along = Along
        ny.Nbundle = Nbundle
        ny.Atrans = Atrans
        ny.Strans = Strans
        ny.nameLong = nameLong
        ny.nameTrans = nameTrans
        ny.ConcreteId = ConcreteId
        ny.SteelRebarId = SteelRebarId

        ny.hasUserDefinedReinforcement = hasUserDefinedReinforcement
        If hasUserDefinedReinforcement Then
            For i = 1 To UserRebars.Count
                ny.UserRebars.Add(copyReinforcmentLayer(UserRebars(i - 1)))
            Next
        End If
        ny.hasSteelBeams = hasSteelBeams
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                ny.PositionedBeams.Add(copyPositionedSteelBeam(PositionedBeams(i - 1)))
            Next
        End If
        PRS.Copy(ny.PRS)
        ' Must come after all fields are set, so the clone's concreteSection reflects them instead
        ' of the constructor defaults. Ieq and Aeq are not copied; they are recomputed by getI and
        ' getA.
        ny.ParametrizationConcreteSection()
        Return ny

    End Function
    Public Overrides Function getOmega(Optional ByRef tampered = False, Optional ByRef previousSectionid = 0, Optional ByRef Li = 0)
        getOmega = 0
    End Function
    Public Overrides Sub DrawSection(ByRef illustration As PictureBox, ByRef graphics As Graphics, Optional percentage As Single = 1,
                                     Optional previousSectionId As Integer = 0, Optional isNonPrismatic As Boolean = False)

        SectionGraphics.define(illustration, illustration.BackColor)
        ' The drawn bar diameter is derived from the single-bar area Along.
        SectionGraphics.inputDrawdata(D, D0, hc, Nbundle, Nlong, Math.Sqrt(Along * 4 / PI), Nbundle,
                                      PositionedBeams, hasSteelBeams,
                                      hasUserDefinedReinforcement, UserRebars, PRS)

        SectionGraphics.rendering(graphics)


    End Sub
    Public Overrides Sub DrawSide(ByRef illustration As PictureBox, ByRef graphics As Graphics,
                                  ByRef mybuffer As BufferedGraphics, Lall As Single, DL As Single, Li As Single,
                                  scaleX As Single, scaleY As Single, pointofAxis As Single,
                                  Optional isNonPrismatic As Boolean = False, Optional previousSectionId As Integer = 0)

        SideGraphics.define(illustration, illustration.BackColor, True, mybuffer)
        ' The diameter is scaled by ConvDX into drawing units before drawing.
        SideGraphics.inputDrawdata(D * GeneralInfo.ConvDX, Lall, DL, pointofAxis, Li, scaleX, scaleY)
        SideGraphics.draw()


    End Sub

    Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)

        ' Element names here must match the Case labels in ReadFromXML, which matches by name, so
        ' element order does not matter when reading. SectionType and UnitSystem are written but
        ' not read back.
        x.WriteStartElement("NonHelicalSection")
        x.WriteAttributeString("ID", ID)
        x.WriteElementString("SectionType", SectionType)
        x.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
        x.WriteElementString("Name", Name)
        x.WriteElementString("D", D)
        x.WriteElementString("D0", D0)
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
        x.WriteElementString("ClearanceType", ClearanceType)
        x.WriteElementString("hcClear", hcClear)
        x.WriteElementString("hasUserDefinedReinforcement", hasUserDefinedReinforcement)
        ' Layers and beams are written only when their flag is set; otherwise only the flag is
        ' stored.
        If hasUserDefinedReinforcement Then
            For i = 1 To UserRebars.Count
                WriteReinforcementLayerXML(x, ID, UserRebars(i - 1))
            Next
        End If

        x.WriteElementString("hasSteelBeams", hasSteelBeams)
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                WritePositionedSteelBeamXML(PositionedBeams(i - 1), x, ID)
            Next
        End If

        PRS.WriteXML(x, "PRS")


        x.WriteEndElement()
    End Sub
    Public Sub ReadFromXML(ByRef xL As XmlNode)
        ' Text values are assigned with implicit conversion to each field's type, and unknown
        ' elements are ignored. Beams and layers are appended to the existing lists, so load into
        ' a freshly constructed instance, whose lists start empty.
        For Each o As XmlNode In xL.ChildNodes
            Select Case o.LocalName
                Case "Name" : Name = o.InnerText
                Case "D" : D = o.InnerText
                Case "D0" : D0 = o.InnerText
                Case "hc" : hc = o.InnerText
                Case "Nlong" : Nlong = o.InnerText
                Case "Along" : Along = o.InnerText
                Case "Nbundle" : Nbundle = o.InnerText
                Case "Atrans" : Atrans = o.InnerText
                Case "Strans" : Strans = o.InnerText
                Case "Ieq" : Ieq = o.InnerText
                Case "Aeq" : Aeq = o.InnerText
                Case "ConcreteId" : ConcreteId = o.InnerText
                Case "SteelRebarId" : SteelRebarId = o.InnerText
                Case "nameLong" : nameLong = o.InnerText
                Case "nameTrans" : nameTrans = o.InnerText
                Case "ClearanceType" : ClearanceType = o.InnerText
                Case "hcClear" : hcClear = o.InnerText
                Case "hasSteelBeams" : hasSteelBeams = o.InnerText
                Case "PositionedSteelBeam"
                    PositionedBeams.Add(New PositionedSteelBeam)
                    ReadPositionedSteelBeamXML(PositionedBeams(PositionedBeams.Count - 1), o)
                Case "hasUserDefinedReinforcement" : hasUserDefinedReinforcement = o.InnerText
                Case "ReinforcementLayer"
                    UserRebars.Add(New ReinforcementLayer)
                    ReadReinforcementLayerXML(o, UserRebars(UserRebars.Count - 1))
                Case "PrestressParameters"
                    PRS.ReadXML(o.ChildNodes)

            End Select
        Next
        ' Rebuilds the concreteSection from the loaded values. Without this step
        ' SectionConcreteSection would still describe the constructor defaults.
        ParametrizationConcreteSection()
    End Sub

    ''' <summary>
    ''' Copies the fields into a new concreteSection. The same longitudinal set is used for the top
    ''' and bottom bars, and the transverse bar gets a diameter derived from Atrans. User layers and
    ''' steel beams are copied only when their flags are set.
    ''' </summary>
    Sub ParametrizationConcreteSection()

        SectionConcreteSection = New concreteSection(1)
        SectionConcreteSection.Name = Name


        SectionConcreteSection.Type = 7

        SectionConcreteSection.ConcMatIndex = ConcreteId
        SectionConcreteSection.RebarMatIndex = SteelRebarId
        SectionConcreteSection.H = D
        SectionConcreteSection.Dinside = D0

        SectionConcreteSection.RStop(0).C = hc

        ' RStop is replaced by a one-element array before its entry is filled, so only the
        ' assignments after this point reach the new set.
        SectionConcreteSection.RStop = New ReinforcementSet() {New ReinforcementSet()}
        SectionConcreteSection.RStop(0).R.D = Math.Sqrt(Along * 4 / PI)
        SectionConcreteSection.RStop(0).R.Name = nameLong
        SectionConcreteSection.RStop(0).R.Ast = Along
        SectionConcreteSection.RStop(0).N = Nlong
        SectionConcreteSection.RStop(0).C = hc
        SectionConcreteSection.RStop(0).Cclear = hcClear
        SectionConcreteSection.ClearanceType = ClearanceType
        'bottom rebars are the same
        SectionConcreteSection.RSbot(0).R.D = Math.Sqrt(Along * 4 / PI)
        SectionConcreteSection.RSbot(0).R.Name = nameLong
        SectionConcreteSection.RSbot(0).R.Ast = Along
        SectionConcreteSection.RSbot(0).N = Nlong
        SectionConcreteSection.RSbot(0).C = hc
        'Rebars info - Transversal
        SectionConcreteSection.Rv.Ast = Atrans
        SectionConcreteSection.Rv.Name = nameTrans
        ' Transverse bar diameter from its area; Atrans = 0.79 gives sqrt(3.16/PI) ≈ 1.0.
        SectionConcreteSection.Rv.D = Math.Sqrt(Atrans * 4 / PI)
        ' rebars
        SectionConcreteSection.UseUserRebars = hasUserDefinedReinforcement
        If hasUserDefinedReinforcement Then
            ' The target list is cleared before copying, so repeated calls do not duplicate
            ' layers.
            SectionConcreteSection.UserRebars.Clear()
            For i = 1 To UserRebars.Count
                SectionConcreteSection.UserRebars.Add(copyReinforcmentLayer(UserRebars(i - 1)))
            Next
        End If
        SectionConcreteSection.HasSteelBeams = hasSteelBeams
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                SectionConcreteSection.SteelBMS.Add(copyPositionedSteelBeam(PositionedBeams(i - 1)))
            Next
        End If

        PRS.Copy(SectionConcreteSection.PRS)

    End Sub
    ''' <summary>
    ''' Reverse of ParametrizationConcreteSection. It reads dimensions, the first top rebar set, the
    ''' transverse bar, material indexes and the extra lists back into the fields. Nbundle and
    ''' Strans are not read here and keep their values.
    ''' </summary>
    Friend Sub ParametrizationFromConcreteSection(ByRef concretesection As concreteSection)
        Name = concretesection.Name
        D = concretesection.H

        D0 = concretesection.Dinside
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
        ' Both lists are cleared first, so the result mirrors the source even when its flags are
        ' False. A Nothing source list leaves the list empty.
        UserRebars.Clear()
        hasUserDefinedReinforcement = concretesection.UseUserRebars
        If hasUserDefinedReinforcement Then
            If concretesection.UserRebars IsNot Nothing Then
                For i = 1 To concretesection.UserRebars.Count
                    UserRebars.Add(copyReinforcmentLayer(concretesection.UserRebars(i - 1)))
                Next
            End If

        End If
        PositionedBeams.Clear()
        hasSteelBeams = concretesection.HasSteelBeams
        If hasSteelBeams Then
            If concretesection.SteelBMS IsNot Nothing Then
                For i = 1 To concretesection.SteelBMS.Count
                    PositionedBeams.Add(copyPositionedSteelBeam(concretesection.SteelBMS(i - 1)))
                Next
            End If
        End If

        concretesection.PRS.Copy(PRS)

    End Sub
    ''' <summary>
    ''' Needs SectionConcreteSection to exist. It builds two detailed sections with envelopes for
    ''' the chosen code, one at angle 0 and one at 90 degrees (PI/2) on a separate concreteSection.
    ''' GetChecks and GetChecksYY work only after this has run.
    ''' </summary>
    Sub ParametrizationConcreteDetailedSection(ConcCodeIndex)
        DetailedSection = New ConcreteDetailedSection

        SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        SectionConcreteSection.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))
        DetailedSection.SetFromConcreteSection(SectionConcreteSection, 0, True, True, True, False, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        ' The same material factor is used for both directions.
        Dim PhiMat As Double = GFRP_DesignCode.Return_PHI_MAT(True, True)
        DetailedSection.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, SectionConcreteSection, ConcreteCodes(ConcCodeIndex), PhiMat, Project3D.GeneralInfo)
        '----------------------------------------------------------------
        'Detailed YY
        SectionConcreteSectionYY = New concreteSection(1)
        ' The YY analysis works on its own concreteSection object, filled from the main one, with
        ' material strengths set again for it.
        SectionConcreteSection.Copy(SectionConcreteSectionYY)
        SectionConcreteSectionYY.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        SectionConcreteSectionYY.Pass_Fcd_Fyd(ConcreteCodes(ConcCodeIndex))
        DetailedSectionYY = New ConcreteDetailedSection
        DetailedSectionYY.SetFromConcreteSection(SectionConcreteSectionYY, 90 * PI / 180, True, True, True, False, True, 2, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
        DetailedSectionYY.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, SectionConcreteSectionYY, ConcreteCodes(ConcCodeIndex), PhiMat, Project3D.GeneralInfo, , True, PI / 2)
        '----------------------------------------------------------------


    End Sub
    Function GetChecks(Myl, Fstr1)
        Return DetailedSection.GetChecks(Myl, Fstr1)
    End Function
    Function GetChecksYY(Myl, Fstr1)
        Return DetailedSectionYY.GetChecks(Myl, Fstr1)
    End Function
    Function getConcreteSection()
        ' Material strengths are refreshed from the project tables on every call before the shared
        ' object is returned.
        SectionConcreteSection.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
        Return SectionConcreteSection
    End Function
    Function getDetailedSection()
        ' returns a pointer to detailed Section
        Return DetailedSection
    End Function
    Function getDetailedSectionYY()
        ' returns a pointer to detailed Section
        Return DetailedSectionYY
    End Function
    Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
        ' Converts the embedded concreteSection first and then pulls the converted values back
        ' into the fields. Only fields read by ParametrizationFromConcreteSection change here.
        SectionConcreteSection.ModifyUnits(U, DoRound)
        ParametrizationFromConcreteSection(SectionConcreteSection)

    End Sub
    ''' <summary>
    ''' Type selects one piece of text: 0 and 2 return labels; 1 returns the shape name, marked
    ''' composite when beams exist; 3 returns outer and inner diameters plus the reinforcement
    ''' percentage when it is above 0. Any other value returns Nothing.
    ''' </summary>
    Function quickSummary(Type As Integer)
        Dim s As String
        If Type = 0 Then
            s = " Section "
        ElseIf Type = 1 Then
            If hasSteelBeams And PositionedBeams.Count > 0 Then
                Dim text As String = ""
                For i = 1 To PositionedBeams.Count
                    text = text & ", " + PositionedBeams(i - 1).BM.DES
                Next
                s = "Composite Hollow Circular Concrete"
            Else
                s = "Hollow Circular Concrete"
            End If
        ElseIf Type = 2 Then
            s = "Section Dimensions"
        ElseIf Type = 3 Then
            s = "Dout=" + CStr(D) + GeneralInfo.UnitD + ", Din=" + CStr(D0) + GeneralInfo.UnitD
            If SectionConcreteSection IsNot Nothing Then
                Dim Per As Double = SectionConcreteSection.ReturnReinforcementPercent
                If Per > 0 Then
                    s = s & ", " + GREEK_R + "= " & Math.Round(Per, 2) & "%"
                End If
            End If
        End If
        Return s
    End Function
    Public Overrides Function getSectionDescription(Optional istampered As Boolean = False, Optional ByRef D2 As Single = 0, Optional ByRef Tp2 As Single = 0) As Object
        ' A 3-by-2 array of label/value rows: shape, dimensions and reinforcement. The
        ' reinforcement row shows the bar count and name, or User Def., with the percentage from
        ' the concreteSection appended when positive.
        Dim DES(2, 1) As String
        DES(0, 0) = "Shape"
        If hasSteelBeams And PositionedBeams.Count > 0 Then
            Dim text As String = ""
            For i = 1 To PositionedBeams.Count
                text = text & ", " + PositionedBeams(i - 1).BM.DES
            Next
            DES(0, 1) = "Composite Hollow Circular Concrete section with" + text
        Else
            DES(0, 1) = "Hollow Circular Concrete section"
        End If
        DES(1, 0) = "Section Dimensions"
        DES(1, 1) = "Dout=" + CStr(D) + GeneralInfo.UnitD + ", Din=" + CStr(D0) + GeneralInfo.UnitD
        DES(2, 0) = "Section Reinforcement"
        If Not hasUserDefinedReinforcement Then
            DES(2, 1) = CStr(Nlong) + " " + nameLong
        Else
            DES(2, 1) = "User Def."
        End If
        If SectionConcreteSection IsNot Nothing Then
            Dim Per As Double = SectionConcreteSection.ReturnReinforcementPercent
            If Per > 0 Then
                DES(2, 1) = DES(2, 1) + ", " + GREEK_R & " = " & Math.Round(Per, 2) & "%"
            End If
        End If
        Return DES
    End Function

    Public Function DrawSection3D(ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, thetax, thetay, thetaz, wireOffset, Optional color = 0)
        ' Bundles the ring mesh for one section centred at (xc, yc, zc). Side indices join this
        ' ring to the 64 vertices stored just before vertexId, so they are built only when
        ' connectWithPrevious is set and the previous section occupies those slots.
        Dim DrawSec As New SectionGraphicsStorage
        DrawSec.Sectionvertices = SectionVertices(xc, yc, zc, thetax, thetay, thetaz)
        DrawSec.Wirevertices = SectionWireVertices(xc, yc, zc, thetax, thetay, thetaz, wireOffset)
        DrawSec.Sectionindices = SectionIndices(vertexId)
        DrawSec.Sectioncolors = SectionColors(color)
        DrawSec.Wireindices = WireIndices(vertexId)
        DrawSec.Wirecolors = WireColors()
        If connectWithPrevious Then
            DrawSec.SideIndices = SideIndices(vertexId)
            DrawSec.WireSideIndices = WireSideIndices(vertexId)
        End If

        DrawSec.renderingstyle = 0
        Return DrawSec
    End Function

    ''' <summary>
    ''' section is parametrized around its center. this function simply translates and rotates back
    ''' </summary>
    Public Function SectionVertices(ByVal xc, ByVal yc, ByVal zc, thetax, thetay, thetaz)
        ' 64 vertices of 3 floats each: the outer ring fills vertices 0-31 (floats 0-95) and the
        ' inner ring 32-63 (floats 96-191). Angles run i/32*2PI for i = 1..32, so the last vertex
        ' sits at 2PI, the same point as angle 0, and no point repeats.
        Dim myVertices(3 * 64 - 1) As Single, i As Integer
        Dim diam = D * GeneralInfo.ConvDX
        Dim diam0 = D0 * GeneralInfo.ConvDX

        For i = 1 To 32
            myVertices(3 * (i - 1)) = xc + diam / 2 * Math.Cos(i / 32 * 2 * PI)
            myVertices(3 * (i - 1) + 1) = yc + diam / 2 * Math.Sin(i / 32 * 2 * PI)
            myVertices(3 * (i - 1) + 2) = zc
        Next
        For i = 1 To 32
            myVertices(3 * (i - 1) + 96) = xc + diam0 / 2 * Math.Cos(i / 32 * 2 * PI)
            myVertices(3 * (i - 1) + 1 + 96) = yc + diam0 / 2 * Math.Sin(i / 32 * 2 * PI)
            myVertices(3 * (i - 1) + 2 + 96) = zc
        Next
        ' Each of the 64 vertices (myVertices.Count/3) is rotated about the section centre.
        For i = 1 To myVertices.Count / 3
            rotatePoint(myVertices(3 * (i - 1)), myVertices(3 * (i - 1) + 1), myVertices(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next

        Return myVertices
    End Function
    Public Function SectionIndices(ByVal vertexId)
        ' One quad per segment between the rings: outer i, outer i+1, inner i+1, inner i. The last
        ' quad (i = 31) wraps back to vertices 0 and 32; with vertexId = 100 it is 131, 100, 132,
        ' 163.
        Dim myIndices(32 * 4 - 1) As Integer, i As Integer
        For i = 0 To 30
            myIndices(4 * i) = vertexId + i
            myIndices(4 * i + 1) = vertexId + i + 1
            myIndices(4 * i + 2) = vertexId + 32 + i + 1
            myIndices(4 * i + 3) = vertexId + 32 + i
        Next
        i = 31
        myIndices(4 * i) = vertexId + i
        myIndices(4 * i + 1) = vertexId
        myIndices(4 * i + 2) = vertexId + 32
        myIndices(4 * i + 3) = vertexId + 32 + i
        Return myIndices
    End Function
    Public Function SectionColors(ByVal color)
        ' One RGB triple per vertex with equal channels, so the ring is shaded grey; both rings
        ' get identical values.
        Dim myColors(3 * 64 - 1) As Single, i As Integer
        If color = 0 Then
            For i = 1 To 32
                ' sin(i*PI/33) is positive for i = 1..32, so the shade rises from just above the
                ' base value near i = 1 to about base + 0.23 around i = 16, then falls again.
                myColors(3 * i - 3) = 0.66274509803921566 + Math.Sin(i * PI / (32 + 1)) * 0.23
                myColors(3 * i - 2) = 0.66274509803921566 + Math.Sin(i * PI / (32 + 1)) * 0.23
                myColors(3 * i - 1) = 0.66274509803921566 + Math.Sin(i * PI / (32 + 1)) * 0.23
            Next
            For i = 1 To 32
                myColors(3 * i - 3 + 96) = 0.66274509803921566 + Math.Sin(i * PI / (32 + 1)) * 0.23
                myColors(3 * i - 2 + 96) = 0.66274509803921566 + Math.Sin(i * PI / (32 + 1)) * 0.23
                myColors(3 * i - 1 + 96) = 0.66274509803921566 + Math.Sin(i * PI / (32 + 1)) * 0.23
            Next
        Else
            For i = 1 To 32
                ' Cosine variant: lighter near i = 16, where cos ≈ -1 gives about 0.85, and darker
                ' near the ends, at about 0.55.
                myColors(3 * i - 3) = 0.7 - Math.Cos(i * 2 * PI / (32 + 1)) * 0.15
                myColors(3 * i - 2) = 0.7 - Math.Cos(i * 2 * PI / (32 + 1)) * 0.15
                myColors(3 * i - 1) = 0.7 - Math.Cos(i * 2 * PI / (32 + 1)) * 0.15
            Next
            For i = 1 To 32
                myColors(3 * i - 3 + 96) = 0.7 - Math.Cos(i * 2 * PI / (32 + 1)) * 0.15
                myColors(3 * i - 2 + 96) = 0.7 - Math.Cos(i * 2 * PI / (32 + 1)) * 0.15
                myColors(3 * i - 1 + 96) = 0.7 - Math.Cos(i * 2 * PI / (32 + 1)) * 0.15
            Next
        End If

        Return myColors
    End Function
    Public Function SideIndices(ByVal vertexId)
        ' Two quads per segment, outer then inner, each pairing a vertex with the vertex 64 slots
        ' earlier (NumSection), which lies in the previous section's block. That makes 8 indices
        ' per segment and 256 in all.
        Dim i As Integer, NumSection As Integer = 64, myIndices(2 * 4 * 32 - 1) As Integer
        For i = 0 To 30
            myIndices(8 * i) = vertexId + i
            myIndices(8 * i + 1) = vertexId + i + 1
            myIndices(8 * i + 2) = vertexId + i + 1 - NumSection
            myIndices(8 * i + 3) = vertexId + i - NumSection

            myIndices(8 * i + 4) = vertexId + 32 + i
            myIndices(8 * i + 5) = vertexId + 32 + i + 1
            myIndices(8 * i + 6) = vertexId + 32 + i + 1 - NumSection
            myIndices(8 * i + 7) = vertexId + 32 + i - NumSection
        Next
        i = 31
        ' The last segment closes both rings back to vertices 0 and 32 of both sections.
        myIndices(8 * i) = vertexId + i
        myIndices(8 * i + 1) = vertexId
        myIndices(8 * i + 2) = vertexId - NumSection
        myIndices(8 * i + 3) = vertexId + i - NumSection

        myIndices(8 * i + 4) = vertexId + 32 + i
        myIndices(8 * i + 5) = vertexId + 32
        myIndices(8 * i + 6) = vertexId + 32 - NumSection
        myIndices(8 * i + 7) = vertexId + 32 + i - NumSection

        Return myIndices
    End Function
    Public Function SectionWireVertices(ByVal xc, ByVal yc, ByVal zc, thetax, thetay, thetaz, offset)
        ' Same vertex layout and rotation as SectionVertices.
        Dim myVertices(3 * 64 - 1) As Single, i As Integer
        Dim diam = D * GeneralInfo.ConvDX
        Dim diam0 = D0 * GeneralInfo.ConvDX

        For i = 1 To 32
            myVertices(3 * (i - 1)) = xc + diam / 2 * Math.Cos(i / 32 * 2 * PI)
            myVertices(3 * (i - 1) + 1) = yc + diam / 2 * Math.Sin(i / 32 * 2 * PI)
            myVertices(3 * (i - 1) + 2) = zc
        Next
        For i = 1 To 32
            myVertices(3 * (i - 1) + 96) = xc + diam0 / 2 * Math.Cos(i / 32 * 2 * PI)
            myVertices(3 * (i - 1) + 1 + 96) = yc + diam0 / 2 * Math.Sin(i / 32 * 2 * PI)
            myVertices(3 * (i - 1) + 2 + 96) = zc
        Next
        For i = 1 To myVertices.Count / 3
            rotatePoint(myVertices(3 * (i - 1)), myVertices(3 * (i - 1) + 1), myVertices(3 * (i - 1) + 2), xc, yc, zc, thetax, thetay, thetaz)
        Next

        Return myVertices
    End Function
    Public Function WireIndices(ByVal vertexId)
        ' Two line segments per step, outer i to i+1 and inner i to i+1; the last pair closes 31
        ' to 0 and 63 to 32.
        Dim myIndices(32 * 4 - 1) As Integer, i As Integer
        For i = 0 To 30
            myIndices(4 * i) = vertexId + i
            myIndices(4 * i + 1) = vertexId + i + 1
            myIndices(4 * i + 2) = vertexId + 32 + i
            myIndices(4 * i + 3) = vertexId + 32 + i + 1
        Next
        i = 31
        myIndices(4 * i) = vertexId + i
        myIndices(4 * i + 1) = vertexId
        myIndices(4 * i + 2) = vertexId + 32 + i
        myIndices(4 * i + 3) = vertexId + 32
        Return myIndices
    End Function

    Public Function WireColors()
        ' 192 zero values, one RGB triple per vertex.
        Dim myColors(3 * 64 - 1) As Single

        Return myColors
    End Function
    Public Function WireSideIndices(ByVal vertexId)

        ' 32 line segments around the outer ring of this section: 0-1 through 30-31, then the
        ' final pair 0 and 31 closes the ring.
        Dim i As Integer, myIndices(2 * 32 - 1) As Integer
        For i = 1 To 31
            myIndices(2 * (i - 1)) = vertexId + i - 1
            myIndices(2 * (i - 1) + 1) = vertexId + i
        Next
        myIndices(62) = vertexId + 0
        myIndices(63) = vertexId + 31
        Return myIndices
    End Function

    ''' <summary>
    ''' Moves the point so the centre is the origin, rotates about z, then x, then y, and moves it
    ''' back; each rotation is skipped when its angle is 0. The order matters, because the same
    ''' angles applied in another order give a different point. For example, thetaz = PI/2 sends (1,
    ''' 0), relative to the centre, to (0, 1).
    ''' </summary>
    Public Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, ByVal thetax, ByVal thetay, ByVal thetaz)
        ' Translate to origin
        Dim xt, yt, zt As Single
        x = x - xc
        y = y - yc
        z = z - zc

        If thetaz <> 0 Then
            ' Shift to the origin, rotate the point and,
            ' Translate and return
            xt = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            yt = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)

            x = xt
            y = yt
        End If
        ' if Not thetax = 0, rotation Is performed about the origin (0, 0) only
        If thetax <> 0 Then
            yt = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            zt = y * Math.Sin(thetax) + z * Math.Cos(thetax)

            z = zt
            y = yt
        End If

        If thetay <> 0 Then
            zt = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            xt = z * Math.Sin(thetay) + x * Math.Cos(thetay)

            x = xt
            z = zt
        End If

        ' Translate back
        x = x + xc
        y = y + yc
        z = z + zc

    End Sub
    Sub adjustNumVertexes()
    End Sub
    ''' <summary>
    ''' Buffer sizes matching the arrays above: 192 floats for 64 vertices * 3, 128 section indices
    ''' and 128 wire indices (32 * 4), 256 side indices (32 * 8), and 64 wire side indices.
    ''' </summary>
    Public numVertex As Integer = 192
    Public numIndices As Integer = 128
    Public numSideNdices As Integer = 256
    Public numWireIndices As Integer = 128
    Public numWireSideIndices As Integer = 64

    Public Function getMass()
        Dim output As Double
        ' Ring area times the concrete's g, plus Steel(0).g times each beam's area with internal
        ' beams included. The total is divided by the water g of the first design section times
        ' ConvG.
        output = (D ^ 2 - D0 ^ 2) * PI / 4 * Concrete(ConcreteId).g
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                output += Steel(0).g * PositionedBeams(i - 1).BM.A
            Next
        End If
        Return output / (Project3D.DesignSections(0).Water.g * Project3D.DesignSections(0).ProjectInfo.ConvG)
    End Function
    Public Sub GenerateSection(ByRef sectionId As Integer, ByRef materialId As Integer)
        ' Writes the materials and one section for the structural analysis and advances both
        ' counters. Material ids are materialId and +1 for the two concrete entries, +2 for rebar
        ' steel and +2+i for beam i. materialId then moves by 3 + beam count, so 10 with two beams
        ' uses 10..14 and returns 15.
        Dim convE As Double
        Dim convI As Double = GeneralInfo.ConvDX ^ 4
        Dim convA As Double = GeneralInfo.ConvDX ^ 2
        Dim convL As Double = GeneralInfo.ConvDX
        ' Unit system 1 derives the modulus factor from ConvDX, and other systems use ConvE. The
        ' same factor also scales strengths, as convS.
        If GeneralInfo.UnitSystem = 1 Then
            convE = 1 / GeneralInfo.ConvDX ^ 2
        Else
            convE = GeneralInfo.ConvE
        End If
        Dim convS As Double = convE
        Dim areaLong As Single = Along
        Dim numLong As Single = Nlong
        Dim dInner As Single = D0

        Dim coreConcrete As New concPopovic
        coreConcrete.id = materialId
        coreConcrete.inputconcrete(Concrete(ConcreteId).Fc * convS, 0.002, Concrete(ConcreteId).E * convE)
        coreConcrete.printmaterial(coreConcrete.id)
        Dim coverConcrete As New concPopovic
        coverConcrete.id = materialId + 1
        coverConcrete.inputconcrete(Concrete(ConcreteId).Fc * convS, 0.002, Concrete(ConcreteId).E * convE)
        coverConcrete.printmaterial(coverConcrete.id)
        Dim rebarMaterial As New steel01
        rebarMaterial.id = materialId + 2
        rebarMaterial.inputsteel(RebarSteel(SteelRebarId).Fc * convS, RebarSteel(SteelRebarId).E * convE)
        rebarMaterial.printmaterial(rebarMaterial.id)
        Dim hollowSection As New ConcreteCirHollow
        hollowSection.inputConcreteCircularHollow(coreConcrete.id, coverConcrete.id, rebarMaterial.id, dInner * convL, D * convL, hc * convL, numLong, areaLong * convA, Concrete(ConcreteId).E * convE)
        Dim EIeff As Double
        If hasSteelBeams Then
            For i = 1 To PositionedBeams.Count
                Dim beam As SteelBeam = PositionedBeams(i - 1).BM
                Dim beamSteel As New steel01
                beamSteel.id = materialId + 2 + i
                beamSteel.inputsteel(beam.Fy * convS, beam.E * convE)
                beamSteel.printmaterial(beamSteel.id)
                ' Beam Type selects the shape passed to the section: 0 is an I-beam, 1 a pipe, and
                ' 2 an HS shape with D used for both sides. Other types still get a material id
                ' but add no shape.
                If beam.Type = 0 Then
                    hollowSection.InputIbeam(beamSteel.id, beam.bf * convL, beam.D * convL, beam.tw * convL, beam.tf * convL, beam.E * convE, beam.J * convI)
                ElseIf beam.Type = 1 Then
                    hollowSection.InputPipe(beamSteel.id, beam.D * convL, beam.tP * convL, beam.E * convE)
                ElseIf beam.Type = 2 Then
                    hollowSection.InputHS(beamSteel.id, beam.D * convL, beam.D * convL, beam.tP * convL, beam.E * convE)
                End If
            Next
        End If
        ' Effective stiffness from the concrete modulus divided by 1.4 and the hollow ring's gross
        ' inertia; the steel beams do not enter it.
        EIeff = Concrete(ConcreteId).E * convE / 1.4 * (PI * D ^ 4 / 64 - PI * dInner ^ 4 / 64)
        hollowSection.PrintSection(sectionId, EIeff)
        ' Records the id used for this section before the counter is advanced.
        OpenseesSectionid = sectionId
        sectionId = sectionId + 1
        materialId = materialId + 3 + PositionedBeams.Count
    End Sub
End Class
