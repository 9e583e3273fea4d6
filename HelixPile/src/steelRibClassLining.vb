''' <summary>
''' Models a lining made of steel ribs set Srib apart, with optional timber lagging, and turns one
''' rib into equivalent per-unit-width properties (Eeq, Aeq, Ieq, heq, Weq) for the inherited
''' LiningSection fields. Both constructors call SetInitialProperties, which loads a default beam
''' for the unit system and then runs calculateStyp and CalculatePropertieS. WriteToXML and
''' ReadFromXML round-trip the same fields, and ReadFromXML recomputes Styp and the properties after
''' reading. ModifyUnits scales lengths and then recomputes through CalculatePropertiesConv against
''' the new project info. Each material lookup goes through steelribid, an index into a steel array
''' that is clamped before most uses.
''' </summary>
Friend Class steelRibClassLining
    Inherits LiningSection
    ''' <summary>
    ''' Height of the drawn section, set by calculateStyp to three rib spacings; for example Srib 36
    ''' gives Styp 108.
    ''' </summary>
    Public Styp As Double
    ''' <summary>
    ''' Index into Project3D.Steel; several methods turn -1 into 0 and clamp it to the array's upper
    ''' bound.
    ''' </summary>
    Public steelribid As Integer 'id of columnsteel
    Public rib As MOD_ConcreteSections.PositionedSteelBeam
    ''' <summary>
    ''' Divisor for area, inertia and weight, so the equivalent properties are per unit width of
    ''' lining rather than per rib.
    ''' </summary>
    Public Srib As Double 'equivalent length of one member
    'unbraced length
    Public LagPosition As Integer = 2 '0 none 1 inside 2 outside
    ''' <summary>
    ''' Holds UnbracedAuto or UnbracedUser; here it is only copied and serialized.
    ''' </summary>
    Public UnbracedLengthType As Integer = 0
    Public Const UnbracedAuto As Integer = 0, UnbracedUser As Integer = 1
    Public Lux As Double = 10 'unbraced length  of  lagging on major axis facing concrete
    Public Luy As Double = 4 'unbraced length  of  lagging on minor axis facing concrete
    Public HasLagging As Boolean = True
    ''' <summary>
    ''' Name and thickness are replaced by SetInitialProperties, and copyme clones this object
    ''' instead of sharing it.
    ''' </summary>
    Public lag As New MOD_Lagging.TimberLagging("lagging", 10, 0)
    Public Lub As Double = 6 'unbraced length  of  rib elements
    '*distance between successive ribs
    Friend Sub New(ByVal name As String)
        Me.type = 5
        Me.name = name

        SetInitialProperties()

    End Sub
    Friend Sub New()
        Me.type = 5
        Me.name = name

        SetInitialProperties()

    End Sub
    Sub SetInitialProperties()
        ' Unit systems 2 and up get a metric HE 120B rib with lagging one sixth of ConvLD thick
        ' and spacing ConvLD; the others get an HP8x36 at 36 spacing with 4 inch lagging.
        If Project3D.GeneralInfo.UnitSystem >= 2 Then
            HasLagging = True
            GetSteelBeamFromDataBaseNew("HE 120B", rib.BM, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True)
            rib.BM.Type = 0
            rib.x = 5
            rib.BM.Rotation = 90
            lag.Thick = Math.Round(Project3D.GeneralInfo.ConvLD / 6, 3)
            lag.Name = lag.Thick & Project3D.GeneralInfo.UnitL & " lagging"
            Srib = Project3D.GeneralInfo.ConvLD
            Lub = 1.8
        Else
            GetSteelBeamFromDataBaseNew("HP8x36", rib.BM, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True)
            rib.BM.Type = 0
            rib.x = 2
            rib.BM.Rotation = 90
            Srib = 36
            lag.Thick = 4
            lag.Name = "4 inch lagging"
            Lub = 6
        End If


        ' calculateStyp replaces this value straight away, and CalculatePropertieS must run after
        ' the beam is loaded because it reads rib.BM and Srib.
        Styp = Srib
        lag.SetProperties(Project3D.GeneralInfo, Project3D.Timber(0))
        calculateStyp()
        CalculatePropertieS()
    End Sub
    Sub calculateStyp()
        ' Three spacings let draw2DSection show three ribs at -Srib, 0 and +Srib between dash
        ' lines at ±Styp/2, which is ±1.5 Srib.
        Styp = 3 * Srib
    End Sub
    Function calculateSdesign()
        Return Srib
    End Function
    ''' <summary>
    ''' Recomputes properties on the copy rather than copying Eeq, Aeq and the others, so they
    ''' reflect the current Project3D materials.
    ''' </summary>
    Overrides Function copyme() As Object
        Dim i As New steelRibClassLining With {.name = name, .Styp = Styp}

        i.rib = copyPositionedSteelBeam(rib)

        i.Srib = Srib
        i.steelribid = steelribid

        i.HasLagging = HasLagging
        i.lag = lag.Clone()
        i.Lux = Lux
        i.Luy = Luy
        i.Lub = Lub
        i.LagPosition = LagPosition
        i.UnbracedLengthType = UnbracedLengthType
        i.CalculatePropertieS()
        Return i
    End Function


    ''' <summary>
    ''' Element names here are the ones ReadFromXML matches, and the Lagging element is written only
    ''' when lag is not Nothing.
    ''' </summary>
    Overrides Sub WriteToXML(ByRef v As Xml.XmlWriter, ByRef ID As String)
        v.WriteStartElement("steelRibLining")
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("Name", name)
        v.WriteElementString("Styp", Styp)
        v.WriteElementString("UnbracedLengthType", UnbracedLengthType)
        v.WriteElementString("Lux", Lux)
        v.WriteElementString("Luy", Luy)
        v.WriteElementString("Lub", Lub)
        v.WriteElementString("LagPosition", LagPosition)
        v.WriteElementString("steelribid", steelribid)
        v.WriteElementString("Srib", Srib)
        WritePositionedSteelBeamToXML(rib, v, CStr(0))

        v.WriteElementString("HasLagging", HasLagging)
        If lag IsNot Nothing Then lag.WriteToXML(v, "Lagging", "lag")
        v.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Takes the child nodes of a steelRibLining element, converts InnerText implicitly to each
    ''' field's type and ignores unknown names. The Styp read here is replaced by 3 * Srib when
    ''' calculateStyp runs at the end.
    ''' </summary>
    Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
        For Each xn As Xml.XmlNode In xl
            Select Case xn.LocalName
                Case "Name"
                    Me.name = xn.InnerText
                Case "Styp"
                    Me.Styp = xn.InnerText
                Case "steelribid"
                    Me.steelribid = xn.InnerText
                Case "Srib"
                    Me.Srib = xn.InnerText
                Case "UnbracedLengthType"
                    Me.UnbracedLengthType = xn.InnerText
                Case "Lux"
                    Me.Lux = xn.InnerText
                Case "Luy"
                    Me.Luy = xn.InnerText
                Case "Lub"
                    Me.Lub = xn.InnerText
                Case "LagPosition"
                    Me.LagPosition = xn.InnerText
                Case "PositionedSteelBeam"

                    ' Builds a new beam and replaces rib as a whole, rather than updating the old
                    ' one field by field.
                    Dim PP As New MOD_ConcreteSections.PositionedSteelBeam
                    ReadPositionedSteelBeamToXML(PP, xn)
                    rib = PP

                Case "HasLagging"
                    Me.HasLagging = xn.InnerText
                Case "Lagging"
                    ' Lagging data is read into the existing lag object, so values not present in
                    ' the XML keep their current settings.
                    Me.lag.ReadXML(xn.ChildNodes)
            End Select
        Next
        calculateStyp()
        CalculatePropertieS()
    End Sub

    Sub WritePositionedSteelBeamToXML(ByRef SBM As PositionedSteelBeam, ByRef x As Xml.XmlWriter, ByRef id As String)

        x.WriteStartElement("PositionedSteelBeam")
        x.WriteAttributeString("id", id)


        x.WriteElementString("x", SBM.x)
        x.WriteElementString("y", SBM.y)
        x.WriteElementString("IsInternal", SBM.IsInternal)
        WriteSteelBeamToXML(SBM.BM, x, "SteelBeam", "SteelBeamSection")

        x.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Matches the children written by WritePositionedSteelBeamToXML: x, y, IsInternal and a
    ''' SteelBeamSection node.
    ''' </summary>
    Sub ReadPositionedSteelBeamToXML(ByRef SBM As PositionedSteelBeam, ByRef x1 As Xml.XmlNode)
        For Each x As Xml.XmlNode In x1.ChildNodes
            Select Case x.LocalName

                Case "x"
                    SBM.x = x.InnerText
                Case "y"
                    SBM.y = x.InnerText
                Case "IsInternal"
                    SBM.IsInternal = CBool(x.InnerText)
                Case "SteelBeamSection"
                    ReadSteelBeamFromXML(SBM.BM, x)

            End Select
        Next
    End Sub
    ''' <summary>
    ''' Positions, Styp and Srib scale with U.D, while unbraced lengths scale with U.L. Properties
    ''' are then rebuilt from infoNew instead of Project3D.GeneralInfo.
    ''' </summary>
    Friend Overrides Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean, ByRef infoNew As MODprojectInfo.ProjectInformation)

        Styp *= U.D
        Lub *= U.L
        Lux *= U.L
        Luy *= U.L
        ModifyUnits_SteelPositioned(rib, U, DoRound)
        Srib *= U.D
        lag.ModifyUnits(U, DoRound)

        CalculatePropertiesConv(U, infoNew, Project3D.Concrete, Project3D.Steel)
    End Sub
    Sub ModifyUnits_SteelPositioned(ByRef RS As PositionedSteelBeam, ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
        RS.x *= U.D
        RS.y *= U.D
        ' Only the positions are rounded, to U.rD digits; the beam itself is handled by
        ' ModifyUnits_SteelBeam.
        If DoRound Then
            RS.x = Math.Round(RS.x, U.rD)
            RS.y = Math.Round(RS.y, U.rD)
        End If
        ModifyUnits_SteelBeam(RS.BM, U, DoRound)
    End Sub

    Sub SetEeq(ByRef infoNew As MODprojectInfo.ProjectInformation, ByRef Steel() As MOD_Materials.StructuralMaterial, ByRef U As ModMain.UnitConversion)
        ' Clamps the index, so steelribid 3 with two materials (upper bound 1) becomes 1.
        Dim i As Integer = Math.Min(Steel.GetUpperBound(0), steelribid)
        steelribid = i
        Me.Eeq = Steel(i).E
        ' For unit system 1 or millimetre depths, E is only divided by ConvDX²; every other case
        ' scales it by U.E and ConvE.
        If infoNew.UnitSystem = 1 Or infoNew.UnitD = infoNew.UnitMM Then
            Eeq *= 1 / infoNew.ConvDX ^ 2
            Exit Sub
        End If
        Me.Eeq = Steel(steelribid).E * U.E * infoNew.ConvE
    End Sub
    Public Sub CalculatePropertiesConv(ByRef U As UnitConversion, ByRef infoNew As ProjectInformation, ByRef Concrete() As MOD_Materials.StructuralMaterial, ByRef Steel() As MOD_Materials.StructuralMaterial)
        SetEeq(infoNew, Steel, U)
        ' Weq is not recomputed in this path, unlike in CalculatePropertieS.
        Aeq = CalculateAConv(infoNew, Steel) * infoNew.ConvDX ^ 2
        Ieq = CalculateIConv(infoNew, Steel) * infoNew.ConvDX ^ 4
        heq = CalculateH() * infoNew.ConvDX
    End Sub
    Overrides Sub CalculatePropertieS()
        If steelribid = -1 Then steelribid = 0
        Dim i As Integer = Math.Min(Project3D.Steel.GetUpperBound(0), steelribid)
        steelribid = i
        ' Aeq works out to A·ConvDX/Srib and Ieq to Ixx·ConvDX³/Srib; for example A 34.1, Srib 100
        ' and ConvDX 1 give Aeq 0.341.
        Me.Eeq = Project3D.Steel(i).E * Project3D.GeneralInfo.ConvEA / Project3D.GeneralInfo.ConvDX ^ 2
        Me.Aeq = CalculateA(Project3D.Steel) * Project3D.GeneralInfo.ConvDX ^ 2
        Me.Ieq = CalculateI(Project3D.Steel, Project3D.Concrete) * Project3D.GeneralInfo.ConvDX ^ 4
        Me.heq = CalculateH() * Project3D.GeneralInfo.ConvDX
        Me.Weq = CalculateW(Project3D.Steel) * Project3D.GeneralInfo.ConvDX ^ 2
    End Sub

    Function CalculateH()
        ' The equivalent height is the rib's full depth D, before the ConvDX factor.
        Return rib.BM.D
    End Function
    Public Function CalculateAConv(ByRef infoNew As MODprojectInfo.ProjectInformation, ByRef Steel() As MOD_Materials.StructuralMaterial)
        If steelribid = -1 Then steelribid = 0
        Return rib.BM.A / (Srib * infoNew.ConvDX)
    End Function
    Function CalculateA(ByRef Steel() As MOD_Materials.StructuralMaterial)
        If steelribid = -1 Then steelribid = 0
        Return rib.BM.A / (Srib * Project3D.GeneralInfo.ConvDX)
    End Function
    Function CalculateW(ByRef Steel() As MOD_Materials.StructuralMaterial)
        Dim sum As Double
        If steelribid = -1 Then steelribid = 0

        ' Weight per unit width is rib area over spacing times the steel unit weight g.
        sum += rib.BM.A / (Srib * Project3D.GeneralInfo.ConvDX) * Steel(steelribid).g
        Return sum
    End Function
    Public Function CalculateIConv(ByRef infoNew As ProjectInformation, ByRef Steel() As MOD_Materials.StructuralMaterial)
        Dim sum As Double
        sum += rib.BM.Ixx / (Srib * infoNew.ConvDX)
        Return sum
    End Function
    Function CalculateI(ByRef Steel() As MOD_Materials.StructuralMaterial, ByRef Concrete() As MOD_Materials.StructuralMaterial)
        Dim sum As Double

        sum += rib.BM.Ixx / (Srib * Project3D.GeneralInfo.ConvDX)
        Return sum
    End Function


    Friend Overrides Function getconcreteSection() As ConcreteSection
        ' Returns a single copy of the rib centred at the origin, flagged as a beam and not a
        ' column.
        Dim c As New ConcreteSection(0) With {.IsBeam = True, .IsColumn = False}

        Dim r1 As PositionedSteelBeam

        r1 = copyPositionedSteelBeam(rib)

        r1.x = 0
        r1.y = 0
        r1.BM.E = Project3D.Steel(steelribid).E
        r1.BM.Fy = Project3D.Steel(steelribid).Ft(0)
        ' Takes back the 90° rotation that SetInitialProperties gives the rib.
        r1.BM.Rotation -= 90
        c.SteelBMS.Add(r1)

        c.HasSteelBeams = True
        Return c


    End Function



    Friend Overrides Function getSteelSection() As SteelBeam
        ' Unlike getconcreteSection, this writes E and Fy into rib.BM itself and returns that
        ' beam.
        steelribid = Math.Min(steelribid, Project3D.Steel.GetUpperBound(0))
        rib.BM.E = Project3D.Steel(steelribid).E
        rib.BM.Fy = Project3D.Steel(steelribid).Ft(0)

        Return rib.BM

    End Function
    Public Overrides Sub draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics)

        ' Runs first so Styp matches the current Srib before getScale and the dash lines use it.
        calculateStyp()
        Dim tp As New Pen(Brushes.Black, 0.1)
        sectionGraphics.define(illustration, illustration.BackColor, False, 0)

        sectionGraphics.clearBackGround()


        Dim sc As Double = getScale(illustration)
        Dim Hatchfill As New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedDiamond, _
                                                                Color.Black, _
                                                                sectionGraphics.backgroundcolor)
        ' The hatched lagging strip, drawn only with lagging, is 30 pixels wide in model units
        ' (30 / sc) and Styp high, set beside the rib's depth.
        If HasLagging Then
            sectionGraphics.drawFillRectangular(tp, Hatchfill, 30 / (sc), Styp, sc, sc, _
                                                rib.y - rib.BM.D / 2 - 30 / sc / 2, _
                                                0, False)
        End If



        Dim cp As New Pen(Brushes.Black)
        cp.DashStyle = Drawing2D.DashStyle.DashDot
        cp.Width = 2
        ' Both dash lines span 80% of the drawing width, centred on zero.
        sectionGraphics.drawline(cp, _
                                 -sectionGraphics.width * 0.4 / (sc), sectionGraphics.width * 0.4 / (sc), _
                                 -Styp / 2, -Styp / 2, sc, sc)

        sectionGraphics.drawline(cp, _
                                 -sectionGraphics.width * 0.4 / (sc), sectionGraphics.width * 0.4 / (sc), _
                                 +Styp / 2, +Styp / 2, sc, sc)

        Dim Hlrib As Double, Hlrib1 As Double, Hlrib2 As Double


        Hlrib = rib.BM.D
        Hlrib1 = Hlrib / 2
        Hlrib2 = Hlrib
        If HasLagging Then
            ' Both branches give D/2: Hlrib2 equals Hlrib, so D - D/2 is also D/2.
            Hlrib1 = Math.Max(Hlrib / 2, Hlrib2 - Hlrib / 2)
        End If

        ' Ribs are drawn at +Srib, 0 and -Srib, and the dimension marks the spacing from -Srib to
        ' 0.
        sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, sc, sc, 0, Srib)

        sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, sc, sc, 0, 0)
        sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, sc, sc, 0, -Srib)
        sectionGraphics.drawVertDim(Hlrib1, -Srib, Hlrib1, 0, CStr(Srib) & Project3D.GeneralInfo.UnitD, 10 / sc, sc)
        sectionGraphics.RenderInPicture(graphics)
        tp.Dispose()
        cp.Dispose()
        Hatchfill.Dispose()

    End Sub
    Public Overrides Sub draw2DSectionRib(ByRef illustration As PictureBox, ByRef graphics As Graphics)

        Dim tp As New Pen(Brushes.Black, 0.1)
        sectionGraphics.define(illustration, illustration.BackColor, False, 0)

        sectionGraphics.clearBackGround()

        ' The rib-only view scales the depth to 80% of the picture's smaller side.
        Dim sc As Double = Math.Min(0.8 * illustration.Width / rib.BM.D, 0.8 * illustration.Height / rib.BM.D)

        sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, sc, sc, 0, 0)
        sectionGraphics.RenderInPicture(graphics)
        tp.Dispose()

    End Sub


    Function getScale(ByRef illustrationobject As PictureBox) As Object
        ' Fits the larger of depth and flange width into 40% of the width, and Styp into 80% of
        ' the height. For example, width 400 with D 120 gives 1.333, and height 300 with Styp 108
        ' gives 2.22, so 1.333 is used.
        Return CSng(Math.Min(0.4 * illustrationobject.Width / Math.Max(rib.BM.D, rib.BM.bf), 0.8 * illustrationobject.Height / Styp))
    End Function
End Class
