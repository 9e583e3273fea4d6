' Models a lining made of steel rib beams at spacing Srib with optional timber lagging, and
' reduces it to the per-unit-width equivalent properties (Eeq, Aeq, Ieq, heq, Weq) held by
' LiningSection. Construction picks a default rib and lagging for the project unit system, then
' CalculatePropertieS derives the properties from the project3D steel table. Copying, XML reading
' and unit conversion each end by recomputing these derived values so they follow the stored
' inputs. The XML writer and reader use matching element names, and the drawing routines render
' three ribs plus a lagging strip.
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_Lagging
Imports HelixPile.MOD_Materials
Imports HelixPile.MOD_SteelBeams

Friend Class TimberRibClassLining
    Inherits LiningSection
    ''' <summary>
    ''' Drawn width of the section view; calculateStyp resets it to three rib spacings, so any value
    ''' set directly is replaced.
    ''' </summary>
    Public Styp As Double
    ''' <summary>
    ''' Index into the project steel material array; -1 is treated as 0 and larger values are
    ''' clamped to the last entry before use.
    ''' </summary>
    Public timberribid As Integer
    Public rib As PositionedSteelBeam
    ''' <summary>
    ''' Rib spacing; every per-width property divides by it, so zero spacing gives a division by
    ''' zero.
    ''' </summary>
    Public Srib As Double

    Public LagPosition As Integer = 2


    ''' <summary>
    ''' Selects between UnbracedAuto and UnbracedUser; Lux and Luy are lengths scaled with U.L on
    ''' unit change.
    ''' </summary>
    Public UnbracedLengthType As Integer = 0
    Public Const UnbracedAuto As Integer = 0
    Public Const UnbracedUser As Integer = 1
    Public Lux As Double = 10
    Public Luy As Double = 4


    Public HasLagging As Boolean = True
    Public lag As New MOD_Lagging.TimberLagging("lagging", 10, 0)

    Public Lub As Double = 6
    Friend Sub New(ByVal name As String)

        type = sectionType.RibLining_timberRib
        Me.name = name
        SetInitialProperties()

    End Sub
    Friend Sub New()
        type = sectionType.RibLining_timberRib
        Me.name = name
        SetInitialProperties()
    End Sub
    ''' <summary>
    ''' Needs project3D loaded, because it reads the unit system and timber table and ends in
    ''' CalculatePropertieS, which reads project3D.Steel. Unit systems ordered at or above SI take
    ''' the metric defaults; others take imperial ones (36 spacing, 4 inch lagging).
    ''' </summary>
    Public Sub SetInitialProperties()
        If project3D.GeneralInfo.UnitSystem >= UnitSystemType.SI Then
            HasLagging = True

            ' Fills rib.BM in place from the section database by section name.
            GetSteelBeamFromDataBaseNew("HE 120B", rib.BM, ReadMetricSteelMemberDatabase, project3D.GeneralInfo.UnitSystem, True)
            rib.BM.Type = BeamClassification.HorizontalBeam
            rib.x = 5
            rib.BM.Rotation = 90
            ' Lagging thickness is one sixth of ConvLD rounded to 3 decimals; for example ConvLD =
            ' 1 gives 0.167.
            lag.Thick = Math.Round(project3D.GeneralInfo.ConvLD / 6, 3)
            lag.Name = lag.Thick & project3D.GeneralInfo.UnitL & " lagging"
            Srib = project3D.GeneralInfo.ConvLD
            Lub = 1.8
        Else
            GetSteelBeamFromDataBaseNew("HP8x36", rib.BM, ReadMetricSteelMemberDatabase, project3D.GeneralInfo.UnitSystem, True)
            rib.BM.Type = SteelBeam.BeamClassification.HorizontalBeam
            rib.x = 2
            rib.BM.Rotation = 90
            Srib = 36
            lag.Thick = 4
            lag.Name = "4 inch lagging"
            Lub = 6
        End If

        Styp = Srib
        ' Lagging material properties come from the first timber material.
        lag.SetProperties(project3D.GeneralInfo, project3D.Timber(0))

        calculateStyp()
        CalculatePropertieS()
    End Sub

    ''' <summary>
    ''' For example Srib = 36 gives Styp = 108, so the ribs drawn at -36, 0 and 36 fall inside the
    ''' axis lines at plus or minus 54.
    ''' </summary>
    Public Sub calculateStyp()
        Styp = 3 * Srib

    End Sub
    Public Function calculateSdesign()
        Return Srib
    End Function
    ''' <summary>
    ''' Inputs are copied field by field and the derived properties are then recomputed rather than
    ''' copied.
    ''' </summary>
    Public Overrides Function copyme() As Object
        Dim t As New TimberRibClassLining With {.name = name, .Styp = Styp}
        t.rib = copyPositionedSteelBeam(rib)
        t.Srib = Srib
        t.timberribid = timberribid
        t.HasLagging = HasLagging
        t.lag = lag.Clone
        t.Lux = Lux
        t.Luy = Luy
        t.Lub = Lub
        t.LagPosition = LagPosition
        t.UnbracedLengthType = UnbracedLengthType
        t.CalculatePropertieS()
        Return t
    End Function
    ''' <summary>
    ''' Element names here must match the cases in ReadFromXML; numbers are written through implicit
    ''' conversion to string.
    ''' </summary>
    Public Overrides Sub WriteToXML(ByRef v As XmlWriter, ByRef ID As String)
        v.WriteStartElement("steelRibLining")
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("Name", name)
        v.WriteElementString("Styp", Styp)
        v.WriteElementString("UnbracedLengthType", UnbracedLengthType)
        v.WriteElementString("Lux", Lux)
        v.WriteElementString("Luy", Luy)
        v.WriteElementString("Lub", Lub)
        v.WriteElementString("LagPosition", LagPosition)
        v.WriteElementString("timberribid", timberribid)
        v.WriteElementString("Srib", Srib)
        WritePositionedSteelBeamToXML(rib, v, 0)
        v.WriteElementString("HasLagging", HasLagging)
        If lag IsNot Nothing Then
            lag.WriteToXML(v, "Lagging", "lag")
        End If
        v.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Unknown elements are ignored and missing ones keep their current values; Styp is read but
    ''' then replaced by calculateStyp, and lagging is read into the existing lag object.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xl As XmlNodeList)
        For Each x1 As XmlNode In xl
            Select Case x1.LocalName
                Case "Name" : name = x1.InnerText
                Case "Styp" : Styp = x1.InnerText

                Case "timberribid" : timberribid = x1.InnerText
                Case "Srib" : Srib = x1.InnerText
                Case "UnbracedLengthType" : UnbracedLengthType = x1.InnerText
                Case "Lux" : Lux = x1.InnerText
                Case "Luy" : Luy = x1.InnerText
                Case "Lub" : Lub = x1.InnerText
                Case "LagPosition" : LagPosition = x1.InnerText
                Case "PositionedSteelBeam"
                    Dim SBM As New PositionedSteelBeam
                    ReadPositionedSteelBeamToXML(SBM, x1)
                    rib = SBM
                Case "HasLagging" : HasLagging = x1.InnerText
                Case "Lagging"
                    lag.ReadXML(x1.ChildNodes)
            End Select

        Next
        calculateStyp()
        CalculatePropertieS()
    End Sub
    ''' <summary>
    ''' WriteToXML passes 0 as the id. The x, y, IsInternal and SteelBeamSection elements are the
    ''' ones ReadPositionedSteelBeamToXML recognises.
    ''' </summary>
    Public Sub WritePositionedSteelBeamToXML(ByRef SBM As PositionedSteelBeam, ByRef x As XmlWriter, ByRef id As String)
        x.WriteStartElement("PositionedSteelBeam")
        x.WriteAttributeString("id", id)
        x.WriteElementString("x", SBM.x)
        x.WriteElementString("y", SBM.y)
        x.WriteElementString("IsInternal", SBM.IsInternal)
        MOD_SteelBeams.WriteSteelBeamToXML(SBM.BM, x, "SteelBeam", "SteelBeamSection")
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Fills the supplied beam in place from the child elements of the PositionedSteelBeam node.
    ''' </summary>
    Public Sub ReadPositionedSteelBeamToXML(ByRef SBM As PositionedSteelBeam, ByRef x1 As XmlNode)
        For Each x As XmlNode In x1.ChildNodes
            Select Case x.LocalName
                Case "x" : SBM.x = x.InnerText
                Case "y" : SBM.y = x.InnerText
                Case "IsInternal" : SBM.IsInternal = x.InnerText
                Case "SteelBeamSection" : ReadSteelBeamFromXML(SBM.BM, x)
            End Select

        Next
    End Sub
    ''' <summary>
    ''' Lengths (Lub, Lux, Luy) scale by U.L and section dimensions (Styp, Srib, rib position) by
    ''' U.D. Properties are then recomputed against the new ProjectInformation rather than
    ''' project3D's current settings.
    ''' </summary>
    Friend Overrides Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean, ByRef infoNew As ProjectInformation)

        Styp *= U.D
        Lub *= U.L
        Lux *= U.L
        Luy *= U.L

        ModifyUnits_SteelPositioned(rib, U, DoRound)
        Srib *= U.D

        lag.ModifyUnits(U, DoRound)


        CalculatePropertiesConv(U, infoNew, project3D.Concrete, project3D.Steel)
    End Sub
    ''' <summary>
    ''' With DoRound, the position is rounded to U.rD decimals after scaling.
    ''' </summary>
    Public Sub ModifyUnits_SteelPositioned(ByRef RS As PositionedSteelBeam, ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
        RS.x *= U.D
        RS.y *= U.D
        If DoRound Then
            RS.x = Math.Round(RS.x, U.rD)
            RS.y = Math.Round(RS.y, U.rD)
        End If
        ModifyUnits_SteelBeam(RS.BM, U, DoRound)
    End Sub
    '''<summary> set the equivalentModulus</summary>
    Public Sub SetEeq(ByRef infoNew As ProjectInformation, ByRef Steel() As StructuralMaterial, ByRef U As ModMain.UnitConversion)
        timberribid = Math.Min(Steel.GetUpperBound(0), timberribid)
        Eeq = Steel(timberribid).E
        'if working in conv units
        If infoNew.UnitSystem = UnitSystemType.US Or infoNew.UnitD = infoNew.UnitMM Then
            Eeq *= 1 / infoNew.ConvDX ^ 2
        Else
            Eeq = Steel(timberribid).E * U.E * infoNew.ConvE
        End If


    End Sub
    ''' <summary>
    ''' Same as CalculatePropertieS but driven by the target ProjectInformation; Weq is not set on
    ''' this path.
    ''' </summary>
    Public Sub CalculatePropertiesConv(ByRef U As ModMain.UnitConversion, ByRef infoNew As ProjectInformation, ByRef Concrete() As StructuralMaterial, ByRef Steel() As StructuralMaterial)
        SetEeq(infoNew, Steel, U)
        'conversion factor for length squared
        Aeq = CalculateAConv(infoNew, Steel) * infoNew.ConvDX ^ 2
        'recall these are Conv properties , so that you can use these static values without concern of trasforming to SI
        Ieq = CalculateIConv(infoNew, Steel) * infoNew.ConvDX ^ 4
        heq = CalculateH() * infoNew.ConvDX
    End Sub
    ''' <summary>
    ''' Properties are per unit width. Aeq works out to A times ConvDX over Srib, and Ieq to Ixx
    ''' times ConvDX cubed over Srib. For example, A = 10 and Srib = 36 with ConvDX = 1 gives Aeq of
    ''' about 0.278.
    ''' </summary>
    Public Overrides Sub CalculatePropertieS()

        'conversion factor for length squared
        If timberribid = -1 Then timberribid = 0
        timberribid = Math.Min(project3D.Steel.GetUpperBound(0), timberribid)
        Eeq = project3D.Steel(timberribid).E * project3D.GeneralInfo.ConvEA / project3D.GeneralInfo.ConvDX ^ 2
        Aeq = CalculateA(project3D.Steel) * project3D.GeneralInfo.ConvDX ^ 2
        'recall these are Conv properties , so that you can use these static values without concern of trasforming to SI
        Ieq = CalculateI(project3D.Steel, project3D.Concrete) * project3D.GeneralInfo.ConvDX ^ 4
        heq = CalculateH() * project3D.GeneralInfo.ConvDX

        ' Weight per unit width: rib area per spacing times the unit weight g of the selected
        ' steel.
        Weq = CalculateW(project3D.Steel) * project3D.GeneralInfo.ConvDX ^ 2
    End Sub
    ''' <summary>
    ''' Equivalent thickness is the rib beam depth.
    ''' </summary>
    Function CalculateH()
        Return rib.BM.D
    End Function


    Function CalculateAConv(ByRef infoNew As ProjectInformation, ByRef Steel() As StructuralMaterial)
        If timberribid = -1 Then timberribid = 0
        Return rib.BM.A / (Srib * infoNew.ConvDX)
    End Function
    Function CalculateA(ByRef Steel() As StructuralMaterial)
        If timberribid = -1 Then timberribid = 0
        Return rib.BM.A / (Srib * project3D.GeneralInfo.ConvDX)
    End Function

    ''' <summary>
    ''' A starts at 0, so the += acts as a plain assignment.
    ''' </summary>
    Function CalculateW(ByRef Steel() As StructuralMaterial)
        Dim A As Double
        If timberribid = -1 Then timberribid = 0
        A += rib.BM.A / (Srib * project3D.GeneralInfo.ConvDX) * Steel(timberribid).g
        Return A
    End Function
    ''' <summary>
    ''' Uses the strong-axis Ixx divided by the spacing; the material arrays are not read.
    ''' </summary>
    Function CalculateIConv(ByRef infoNew As ProjectInformation, ByRef Steel() As StructuralMaterial)
        Dim I As Double
        I += rib.BM.Ixx / (Srib * infoNew.ConvDX)
        Return I
    End Function
    Function CalculateI(ByRef Steel() As StructuralMaterial, ByRef Concrete() As StructuralMaterial)
        Dim I As Double
        I += rib.BM.Ixx / (Srib * project3D.GeneralInfo.ConvDX)
        Return I
    End Function
    ''' <summary>get the concrete section definition</summary>
    Friend Overrides Function getconcreteSection() As ConcreteSection
    End Function
    ''' <summary>get the steel beam section if the section contains steel beams</summary>
    Friend Overrides Function getSteelSection() As SteelBeam
    End Function

    ''' <summary>
    ''' Styp is recomputed first because getScale and the axis lines depend on it. The lagging strip
    ''' is about 30 pixels wide (30 / scale in model units) and is placed beside the rib at rib.y
    ''' minus half the depth.
    ''' </summary>
    Public Overrides Sub draw2DSection(ByRef illustration As System.Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics)

        calculateStyp()
        Dim stroke As New Pen(Brushes.Black, 0.1)
        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()
        Dim scale As Double = getScale(illustration)
        Dim hb As New HatchBrush(HatchStyle.DottedDiamond, Color.Black, sectionGraphics.backgroundcolor)

        If HasLagging Then
            sectionGraphics.drawFillRectangular(stroke, hb, 30 / scale, Styp, scale, scale, rib.y - rib.BM.D / 2 - 30 / scale / 2, 0, False)
        End If

        Dim strokeAxis As New Pen(Brushes.Black)
        strokeAxis.DashStyle = DashStyle.DashDot
        strokeAxis.Width = 2


        ' Horizontal dash-dot lines at plus and minus Styp / 2 bound the drawn width and span 80%
        ' of the picture width.
        sectionGraphics.drawline(strokeAxis, -sectionGraphics.width * 0.4 / scale, sectionGraphics.width * 0.4 / scale, -Styp / 2, -Styp / 2, scale, scale)
        sectionGraphics.drawline(strokeAxis, -sectionGraphics.width * 0.4 / scale, sectionGraphics.width * 0.4 / scale, Styp / 2, Styp / 2, scale, scale)

        Dim ribDepth As Double = rib.BM.D
        Dim distT As Double = ribDepth / 2
        Dim distB As Double = ribDepth
        If HasLagging Then
            distT = Math.Max(ribDepth / 2, distB - ribDepth / 2)
        End If

        ' Ribs are drawn at offsets Srib, 0 and -Srib along the section.
        sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, scale, scale, 0, Srib)
        sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, scale, scale, 0, 0)
        sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, scale, scale, 0, -Srib)
        ' The dimension spans from -Srib to 0 and is labelled with Srib and the length unit.
        sectionGraphics.drawVertDim(distT, -Srib, distT, 0, Srib & project3D.GeneralInfo.UnitD, 10 / scale, scale)

        sectionGraphics.RenderInPicture(graphics)
        ' Pens and brush are disposed after rendering.
        stroke.Dispose()
        hb.Dispose()
        strokeAxis.Dispose()
    End Sub
    Public Overrides Sub draw2DSectionRib(ByRef illustration As System.Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics)
        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()

        ' Scales the rib depth to 80% of the smaller picture dimension.
        Dim scale As Double = Math.Min(0.8 * illustration.Width / rib.BM.D, 0.8 * illustration.Height / rib.BM.D)

        sectionGraphics.drawSteelBeam(rib, Brushes.Red, Pens.Black, scale, scale, 0, 0)

        sectionGraphics.RenderInPicture(graphics)
    End Sub
    ''' <summary>
    ''' Takes the smaller of two fits: 40% of the width over the larger of depth and flange width,
    ''' and 80% of the height over Styp. For example, a 400 by 300 picture with D = bf = 8 and Styp
    ''' = 108 gives min(20, 2.22) = 2.22.
    ''' </summary>
    Public Function getScale(ByRef illustrationobject As PictureBox)

        Return CSng(Math.Min(0.4 * illustrationobject.Width / Math.Max(rib.BM.D, rib.BM.bf), 0.8 * illustrationobject.Height / Styp))
    End Function
End Class
