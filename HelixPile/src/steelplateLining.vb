''' <summary>
''' Models a lining made of a flat steel plate of thickness tp, taken over a strip of height Styp
''' that calculateStyp sets from the project's ConvLD. The constructors, copyme, ModifyUnits and
''' ReadFromXML all end in CalculatePropertieS. That method turns tp and the steel grade at index
''' steelId into the Eeq, Aeq, Ieq, heq and Weq values. getSteelSection builds a rectangular
''' SteelBeam of tp by ConvLD for steel checks. draw2DSection renders the plate, its thickness
''' dimension and the strip edges, sized by getScale.
''' </summary>
Class steelplateLining
    Inherits LiningSection
    Public steelId As Integer
    Public tp As Double
    Public Styp As Double

    Friend Sub New(name As String) 'constructor
        type = LiningSection.LiningType.steelplate
        Me.name = name
        ' A Metric project gets a default thickness of 2; any other unit system gets 1.
        If Project3D.GeneralInfo.UnitSystem = enumUnitsystem.Metric Then
            Me.tp = 2
        Else
            Me.tp = 1
        End If
        calculateStyp()
        CalculatePropertieS()
    End Sub
    Friend Sub New()
        type = LiningSection.LiningType.steelplate
        Name = name
        ' Only a US project gets 1 here; every other unit system gets 2 and the cm name.
        If Project3D.GeneralInfo.UnitSystem = enumUnitsystem.US Then
            name = "steel plate tp=1'"
            Me.tp = 1
        Else
            name = "steel plate tp=2cm'"
            Me.tp = 2
        End If
        calculateStyp()
        CalculatePropertieS()
    End Sub
    Public Sub calculateStyp()
        Styp = Project3D.GeneralInfo.ConvLD
    End Sub

    Public Overrides Function copyme() As Object
        Dim St4 As New steelplateLining
        St4.name = Me.name
        St4.steelId = Me.steelId
        St4.tp = Me.tp
        St4.Styp = Me.Styp
        ' Recalculating rebuilds the equivalent properties on the copy from the copied tp and
        ' steelId.
        St4.CalculatePropertieS()
        Return St4
    End Function

    Friend Overrides Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean, ByRef infoNew As ProjectInformation)
        ' tp and Styp are both lengths, so both scale by U.D before the properties are rebuilt.
        Me.tp *= U.D
        Me.Styp *= U.D
        CalculatePropertieS()
    End Sub


    Public Overrides Sub WriteToXML(ByRef v As Xml.XmlWriter, ByRef ID As String)
        v.WriteStartElement("steelplateLining")
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("Name", name)
        v.WriteElementString("steelId", steelId)
        v.WriteElementString("tp", tp)
        v.WriteElementString("Styp", Styp)
        v.WriteEndElement()
    End Sub

    Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
        For Each x As Xml.XmlNode In xl
            Select Case x.LocalName
                Case Is = "Name" : name = x.InnerText
                Case Is = "steelId" : steelId = x.InnerText
                Case Is = "tp" : tp = x.InnerText
                Case Is = "Styp" : Styp = x.InnerText
            End Select
        Next
        ' Styp is recomputed from ConvLD here, so the Styp value read from the file is replaced.
        calculateStyp()
        CalculatePropertieS()
    End Sub


    Public Overrides Sub CalculatePropertieS()
        ' In SI or millimetre projects, E is divided by ConvDX squared; otherwise it is multiplied
        ' by ConvE.
        If Project3D.GeneralInfo.UnitSystem = enumUnitsystem.SI Or Project3D.GeneralInfo.UnitD = Project3D.GeneralInfo.UnitMM Then
            Eeq = Project3D.Steel(steelId).E / Project3D.GeneralInfo.ConvDX ^ 2
        Else
            Eeq = Project3D.Steel(steelId).E * Project3D.GeneralInfo.ConvE 'E / Param conv E * 14.503 [lb/in2] /1728 
        End If
        Aeq = CalculateA() * Project3D.GeneralInfo.ConvDX
        Ieq = CalculateI() * Project3D.GeneralInfo.ConvDX ^ 3
        heq = CalculateH() * Project3D.GeneralInfo.ConvDX
        Weq = CalculateW() * Project3D.GeneralInfo.ConvDX
    End Sub

    Public Function CalculateH()
        Return tp
    End Function
    Public Function CalculateA()
        Return tp
    End Function
    Public Function CalculateW()
        Return tp * Project3D.Steel(steelId).g
    End Function
    Public Function CalculateI()
        Return tp ^ 3 / 12
    End Function

    Friend Overrides Function getSteelSection() As SteelBeam
        Dim steelsection As New SteelBeam
        steelsection.Type = steelbeamTypes.steelplate
        steelsection.D = tp 'plate thickness
        ' The section is a tp by ConvLD rectangle. For tp=2 and bf=100, A=200, J=100·8/3≈266.7 and
        ' rX=√(Ixx/200).
        steelsection.bf = Project3D.GeneralInfo.ConvLD
        steelsection.A = steelsection.D * steelsection.bf
        steelsection.Sxx = RectSxx(steelsection.bf, steelsection.D)
        steelsection.Syy = RectSxx(steelsection.D, steelsection.bf)
        steelsection.E = Project3D.Steel(steelId).E
        ' The yield stress comes from the first entry of the steel's Ft list.
        steelsection.Fy = Project3D.Steel(steelId).Ft(0)
        steelsection.Ixx = RectIxx(steelsection.bf, steelsection.D)
        steelsection.Iyy = RectIxx(steelsection.D, steelsection.bf)
        steelsection.J = steelsection.bf * steelsection.D ^ 3 / 3
        steelsection.rX = Math.Sqrt(steelsection.Ixx / steelsection.A)
        steelsection.rY = Math.Sqrt(steelsection.Iyy / steelsection.A)
        steelsection.Zxx = RectZxx(steelsection.bf, steelsection.D)
        steelsection.Zyy = RectZxx(steelsection.D, steelsection.bf)
        Return steelsection
    End Function


    Public Overrides Sub draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics)

        calculateStyp()
        Dim penW As Single = 0.1
        Dim pen As New Pen(Brushes.Black, penW)

        'START
        sectionGraphics.define(illustration, illustration.BackColor)
        sectionGraphics.clearBackGround()
        Dim scale As Double = getScale(illustration)
        Dim myBrush3 As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DottedDiamond, Drawing.Color.Black, sectionGraphics.backgroundcolor)
        ' Draws a hatched strip 30 pixels wide against the left face of the plate, with its centre
        ' offset by half the plate plus half the strip.
        sectionGraphics.drawFillRectangular(pen, myBrush3, 30 / scale, Styp, scale, scale, -tp / 2 - 30 / scale / 2, 0, False)
        sectionGraphics.drawFillRectangular(pen, Brushes.DarkGray, tp, Styp, scale, scale, 0, 0, True)

        Dim TEXT0 As String = Math.Round(tp, Project3D.GeneralInfo.RoundDX).ToString & Project3D.GeneralInfo.UnitD
        ' The thickness dimension sits on the top edge, at y=-Styp/2, offset 20 pixels.
        sectionGraphics.drawHorDim(-tp / 2, -Styp / 2, tp / 2, -Styp / 2, TEXT0, -20 / scale, scale)
        Dim penF As New Pen(Brushes.Black)
        penF.DashStyle = Drawing2D.DashStyle.DashDot
        penF.Width = 2


        ' Dash-dot lines mark the strip edges at ±Styp/2 and span 80% of the drawing width.
        sectionGraphics.drawline(penF, -sectionGraphics.width * 0.4 / scale, sectionGraphics.width * 0.4 / scale, -Styp / 2, -Styp / 2, scale, scale)
        sectionGraphics.drawline(penF, -sectionGraphics.width * 0.4 / scale, sectionGraphics.width * 0.4 / scale, Styp / 2, Styp / 2, scale, scale)


        sectionGraphics.RenderInPicture(graphics)
        pen.Dispose()
        penF.Dispose()
        myBrush3.Dispose()

    End Sub
    Public Function getScale(ByRef illustrationobject As PictureBox)
        ' The smaller scale wins so the plate fits both ways. A 400×300 box with tp=2 and Styp=100
        ' gives min(80, 2.4)=2.4.
        Return CSng(Math.Min(0.4 * illustrationobject.Width / tp, 0.8 * illustrationobject.Height / Styp))
    End Function


End Class
