''' <summary>
''' User defined lining class
''' </summary>
Public Class UserDefinedLining
    Inherits LiningSection

    ''' <summary>
    ''' Drawn height of the lining, in the same length units as heq multiplied by ConvLD. It is not
    ''' written to XML and not copied by copyme; it is rebuilt by calculateStyp.
    ''' </summary>
    Public styp As Double 'Height of lining to be drawn

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initialize a new Userdefined section, lining
    ''' </summary>
    ''' <param name="name">The name given by the user</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef name As String)
        Me.name = name
        type = SupportingStructureType.UserDefined

        'default sectional properties 
        If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = ModMain.UnitsTypes.Metric Then
            ' The default section properties depend on the project's unit system at the time the
            ' object is built, so a project loaded in the other system starts with a different set
            ' of defaults.
            Eeq = 29000000.0#
            Aeq = 0.3
            Ieq = 0.00225
            heq = 0.3
        Else
            Eeq = 432000.0#
            Aeq = 1.0#
            Ieq = 0.01
            heq = 1.0#
        End If

    End Sub

    ''' <summary>
    ''' Each property is scaled by its own conversion factor. Thickness heq uses U.Dx, while the
    ''' drawing height styp uses U.D.
    ''' </summary>
    Friend Overrides Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean, ByRef infoNew As MODprojectInfo.ProjectInformation)
        Eeq *= U.E
        Aeq *= U.A
        Ieq *= U.I
        heq *= U.Dx
        styp *= U.D
    End Sub
    ''' <summary>
    ''' Write lining into xml
    ''' </summary>
    ''' <param name="v">the xml writer</param>
    ''' <param name="ID">the id of the section</param>
    ''' <remarks></remarks>
    Public Overrides Sub WriteToXML(ByRef v As System.Xml.XmlWriter, ByRef ID As String)
        ' Only Name and the four equivalent properties are written. styp is left out because
        ' ReadFromXML recomputes it from heq.
        v.WriteStartElement("userdefinedLining")
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("Name", name)
        v.WriteElementString("Eeq", Eeq)
        v.WriteElementString("Ieq", Ieq)
        v.WriteElementString("Aeq", Aeq)
        v.WriteElementString("heq", heq)
        v.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Read from a xml subset
    ''' </summary>
    ''' <param name="xl">a xmlsubset</param>
    ''' <remarks></remarks>
    Public Sub ReadFromXML(ByRef xl As System.Xml.XmlNodeList)
        ' Elements with other names are ignored. A missing element leaves its current value,
        ' usually the default set by the constructor. InnerText is implicitly converted to Double,
        ' so text that is not numeric fails here.
        For Each x As Xml.XmlNode In xl
            Select Case x.LocalName
                Case "Name"
                    name = x.InnerText
                Case "Eeq"
                    Eeq = x.InnerText
                Case "Ieq"
                    Ieq = x.InnerText
                Case "Aeq"
                    Aeq = x.InnerText
                Case "heq"
                    heq = x.InnerText

            End Select
        Next
        calculateStyp()
    End Sub

    Public Overrides Function copyme() As Object
        ' The named constructor sets the type and the unit defaults, and the initializer then
        ' overwrites them. styp stays at its field default until calculateStyp runs, which
        ' draw2DSection does before drawing.
        Dim uDefinedLining As New UserDefinedLining(name) With {
            .Eeq = Eeq, .Ieq = Ieq, .heq = heq, .Aeq = Aeq
        }
        Return uDefinedLining
    End Function

    Public Sub calculateStyp()

        ' The drawn height is eight times the displayed thickness. For example, with heq 0.3 and
        ' ConvLD 1, styp is 2.4.
        styp = 8 * heq * MOD_3D_Project.Project3D.GeneralInfo.ConvLD
    End Sub

    Public Overrides Sub draw2DSection(ByRef illustration As System.Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics)
        ' Recomputed first so the drawing and getScale follow the current heq and ConvLD.
        calculateStyp()
        Dim pen As New Pen(Brushes.Black, 0.1)

        sectionGraphics.define(illustration, illustration.BackColor, False, 0)
        sectionGraphics.clearBackGround()
        Dim illustrateScale As Double = getScale(illustration)

        Dim brush As New System.Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.Black, sectionGraphics.backgroundcolor)
        ' Draws a hatched strip 30 pixels wide, converted to model units by the scale, and centred
        ' half a thickness plus half a strip to the left of the green lining rectangle.
        sectionGraphics.drawFillRectangular(pen, brush, 30 / illustrateScale, styp, illustrateScale, illustrateScale, (-heq * MOD_3D_Project.Project3D.GeneralInfo.ConvLD / 2) - 30 / illustrateScale / 2, 0, False)
        sectionGraphics.drawFillRectangular(pen, Brushes.Green, heq * MOD_3D_Project.Project3D.GeneralInfo.ConvLD, styp, illustrateScale, illustrateScale, 0, 0, True)

        Dim strdim As String = Math.Round(heq * MOD_3D_Project.Project3D.GeneralInfo.ConvLD, MOD_3D_Project.Project3D.GeneralInfo.RoundDX) & MOD_3D_Project.Project3D.GeneralInfo.UnitD
        ' The thickness dimension is placed along the edge at -styp/2, 20 pixels out.
        sectionGraphics.drawHorDim(-heq * MOD_3D_Project.Project3D.GeneralInfo.ConvLD / 2, -styp / 2, heq * MOD_3D_Project.Project3D.GeneralInfo.ConvLD / 2, -styp / 2, strdim, -20 / illustrateScale, illustrateScale)

        Dim PenLine As New Pen(Brushes.Black)
        PenLine.DashStyle = Drawing2D.DashStyle.DashDot
        PenLine.Width = 2
        ' Dash-dot lines span 80% of the canvas width, at -styp/2 here and at +styp/2 on the next
        ' line.
        sectionGraphics.drawline(PenLine, -sectionGraphics.width * 0.4 / illustrateScale, sectionGraphics.width * 0.4 / illustrateScale, -styp / 2, -styp / 2, illustrateScale, illustrateScale)
        sectionGraphics.drawline(PenLine, -sectionGraphics.width * 0.4 / illustrateScale, sectionGraphics.width * 0.4 / illustrateScale, styp / 2, styp / 2, illustrateScale, illustrateScale)
        sectionGraphics.RenderInPicture(graphics)
        PenLine.Dispose()
        brush.Dispose()
        pen.Dispose()
    End Sub
    Public Overloads Function getScale(ByRef illustrationobject As System.Windows.Forms.PictureBox)
        ' Takes the smaller of two scales: one where the thickness fills 40% of the width, and one
        ' where styp fills 80% of the height. Because styp is 8 times the thickness t, the height
        ' term is 0.1·H/t. For a 400 by 300 box with t 0.3, the two scales are 533.3 and 100, so
        ' 100 is used.
        Return CSng(Math.Min(0.4 * illustrationobject.Width / (heq * MOD_3D_Project.Project3D.GeneralInfo.ConvLD), 0.8 * illustrationobject.Height / (styp)))
    End Function
End Class
