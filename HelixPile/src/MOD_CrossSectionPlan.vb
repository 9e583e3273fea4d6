' Builds, persists and draws soil cross sections laid along a polyline. CrossSectionPlan holds the
' polyline and display settings. GenerateSectionItems projects borings, SPT and CPT records onto
' the polyline as CrossSectionItem entries at a chainage, and SetTopBottomElevations and
' SetInitialGraphSetting size the view. AutomaticDrawBoringFenceDiagrams turns the layers of the
' placed borings into FenceDiagramObject boxes, pairs same-soil boxes in neighbouring columns and
' emits DrawFenceObject polygons, using the two module-level intersection helpers at forks.
' DrawSection paints the polygons and columns, GenerateBoringAtX samples the polygons back into a
' boring, and the XML methods round-trip settings, items and polygons.
Imports System.Xml

Module MOD_CrossSectionPlan
    ''' <summary>
    ''' Returns the y of the straight line through pointf1 and pointf2 at x = intermidiatex, as
    ''' slope times the x offset from pointf1 plus pointf1.Y. For (0,0), (10,20) and x 5 the slope
    ''' is 2 and the result is 10. When both points have the same X this is a floating division by
    ''' zero, so the result is infinite or NaN rather than an exception. The declaration has no As
    ''' clause, so the Double comes back typed as Object.
    ''' </summary>
    Public Function Findpointfromline(ByRef pointf1 As PointF, ByRef pointf2 As PointF, ByRef intermidiatex As Double)

        Findpointfromline = (pointf1.Y - pointf2.Y) / (pointf1.X - pointf2.X) * (intermidiatex - pointf1.X) + pointf1.Y
    End Function
    ''' <summary>
    ''' Builds the seven-vertex polygon that joins two boxes of one column to a single box in the
    ''' next column on their right. The upper left box's right edge comes first. Next comes the apex
    ''' where the line from that box's bottom-right to the right box's bottom-left crosses the line
    ''' from the right box's top-left to the lower box's top-right. The lower box's right edge and
    ''' the right box's left edge follow, so the outline is walked without crossing itself. Callers
    ''' read the apex back as element 2.
    ''' </summary>
    Function FindConnectingRightPoint(ByRef listoffencediagrams1 As FenceDiagramObject, ByRef listoffencediagrams2 As FenceDiagramObject, ByRef listoffencediagramsc As FenceDiagramObject) As PointF()
        Dim result As PointF() = {listoffencediagrams1.PoinTopRight, listoffencediagrams1.PoinBottomRight, New PointF(), New PointF(), New PointF(), New PointF(), New PointF()} ' Be sure that redim preserve will not erase data.
        ' The coordinates pass through Integer, so Visual Basic rounds each one to the nearest
        ' whole number before the slopes are taken, and fractional chainages or elevations lose
        ' their fraction here.
        Dim x1 As Integer = listoffencediagrams1.PoinBottomRight.X
        Dim x2 As Integer = listoffencediagrams2.PoinTopRight.X
        Dim x3 As Integer = listoffencediagramsc.PointBottomLeft.X
        Dim x4 As Integer = listoffencediagramsc.PointTopLeft.X
        Dim y1 As Integer = listoffencediagrams1.PoinBottomRight.Y
        Dim y2 As Integer = listoffencediagrams2.PoinTopRight.Y
        Dim y3 As Integer = listoffencediagramsc.PointBottomLeft.Y
        Dim y4 As Integer = listoffencediagramsc.PointTopLeft.Y
        ' m1 and b1 describe the line from the upper box's bottom-right to the right box's
        ' bottom-left. m2 is the slope from the right box's top-left back to the lower box's
        ' top-right, and x5 solves the two lines for their crossing. Example: upper right edge at
        ' x 0 from 10 to 8, lower at x 0 from 4 to 2, right box at x 10 from 9 to 3. That gives m1
        ' -0.5, b1 8, m2 0.5 with intercept 4, so x5 = (4-8)/(-1) = 4 and y5 = 6.
        Dim m1 As Double = (y1 - y3) / (x1 - x3)
        Dim b1 As Double = y1 - m1 * x1
        Dim m2 As Double = (y4 - y2) / (x4 - x2)
        ' Equal slopes give a zero denominator, and a vertical pair of points gives an infinite
        ' slope. In both cases the Double arithmetic yields infinity or NaN instead of raising an
        ' error, and that value becomes the apex.
        Dim x5 As Double = ((y2 - m2 * x2) - b1) / (m1 - m2)
        Dim y5 As Double = m1 * x5 + b1
        Dim pintersect As New PointF()
        pintersect.X = x5
        pintersect.Y = y5
        result(2) = pintersect

        ' After the apex the outline runs down the lower box's right edge, then up the right box's
        ' left edge, which leads back toward the first vertex when the polygon is closed.
        result(3) = listoffencediagrams2.PoinTopRight
        result(4) = listoffencediagrams2.PoinBottomRight
        result(5) = listoffencediagramsc.PointBottomLeft
        result(6) = listoffencediagramsc.PointTopLeft
        FindConnectingRightPoint = result
    End Function
    ''' <summary>
    ''' Mirror of FindConnectingRightPoint for one box on the left that feeds two boxes in the next
    ''' column. Here listoffencediagrams1 and listoffencediagrams2 are the two right-hand boxes and
    ''' listoffencediagramsc is the left one. The apex is where the line from the second box's
    ''' bottom-left to the left box's bottom-right meets the line from the first box's top-left to
    ''' the left box's top-right. The outline walks the first box's left edge, the apex, the second
    ''' box's left edge, then the left box's right edge, with the apex again at index 2.
    ''' </summary>
    Function FindConnectingleftPoint(ByRef listoffencediagrams1 As FenceDiagramObject, ByRef listoffencediagrams2 As FenceDiagramObject, ByRef listoffencediagramsc As FenceDiagramObject) As PointF()
        Dim result As PointF() = {listoffencediagrams1.PointBottomLeft, listoffencediagrams1.PointTopLeft, New PointF(), New PointF(), New PointF(), New PointF(), New PointF()} ' Be sure that redim preserve will not erase data.
        Dim x1 As Integer = listoffencediagrams2.PointBottomLeft.X
        Dim x2 As Integer = listoffencediagrams1.PointTopLeft.X
        Dim x3 As Integer = listoffencediagramsc.PoinBottomRight.X
        Dim x4 As Integer = listoffencediagramsc.PoinTopRight.X
        Dim y1 As Integer = listoffencediagrams2.PointBottomLeft.Y
        Dim y2 As Integer = listoffencediagrams1.PointTopLeft.Y
        Dim y3 As Integer = listoffencediagramsc.PoinBottomRight.Y
        Dim y4 As Integer = listoffencediagramsc.PoinTopRight.Y
        ' Example as called with the lower right box first: left box's right edge at x 0 from 9 to
        ' 3, upper right box at x 10 from 10 to 7, lower at x 10 from 5 to 2. Then m1 = (7-3)/10 =
        ' 0.4 and b1 = 3, m2 = (5-9)/10 = -0.4 with intercept 9, so x5 = (9-3)/0.8 = 7.5 and y5 =
        ' 6, where both lines meet.
        Dim m1 As Double = (y1 - y3) / (x1 - x3)
        Dim b1 As Double = y1 - m1 * x1
        Dim m2 As Double = (y2 - y4) / (x2 - x4)
        Dim x5 As Double = ((y2 - m2 * x2) - b1) / (m1 - m2)
        Dim y5 As Double = m1 * x5 + b1
        Dim pintersect As New PointF()
        pintersect.X = x5
        pintersect.Y = y5
        result(2) = pintersect

        result(3) = listoffencediagrams2.PointBottomLeft
        result(4) = listoffencediagrams2.PointTopLeft
        result(5) = listoffencediagramsc.PoinTopRight
        result(6) = listoffencediagramsc.PoinBottomRight
        FindConnectingleftPoint = result
    End Function
    ''' <summary>
    ''' One cross section: a polyline on the plan (Path), the display settings for its section view,
    ''' the CrossSectionItem list placed along it, and the fence-diagram state built from the placed
    ''' borings. Chainage along Path is the section's x and elevation is its y. The fence lists
    ''' listoffencediagrams and listOfdrawfenceobject hold coordinates in those units and become
    ''' pixels only when drawn.
    ''' </summary>
    Public Class CrossSectionPlan
        Public Name As String
        ''' <summary>
        ''' Passed as the search limit to PointIsWithinLineSearchLimits when each boring is
        ''' projected onto each segment of Path; the constructor sets it to 25.
        ''' </summary>
        Public SearchWidth As Double
        ''' <summary>
        ''' Drawing and projection read Path.PT, and both DrawPlan overloads need at least two
        ''' points because they read PT(1) and the point before the last one.
        ''' </summary>
        Public Path As New PointPerimeter(True)
        Public Style As Integer
        Public MyColor As Color
        ''' <summary>
        ''' Elevation range of the section view. SetTopBottomElevations fills both from the first
        ''' design section and snaps them to the StepY grid. SetInitialGraphSetting uses Top as Ymax
        ''' and, in its short overload, Bottom as Ymin.
        ''' </summary>
        Public Top As Double
        Public Bottom As Double
        ''' <summary>
        ''' Leader length at each end of the plan line, in model units. DrawPlan multiplies it by
        ''' ScaleX and never draws a leader shorter than 10 pixels.
        ''' </summary>
        Public SizeOnPlan As Double

        Public YaxisStartVisible As Boolean = True
        Public YaxisEndVisible As Boolean = True
        Public XaxisVisible As Boolean = True
        ''' <summary>
        ''' Major and minor grid spacing for the elevation axis (StepY, StepYsmall) and the chainage
        ''' axis (StepX, StepXsmall). StepY also sets how Top and Bottom are snapped, so it must be
        ''' non-zero before SetTopBottomElevations runs.
        ''' </summary>
        Public StepY As Double = 10
        Public StepYsmall As Double = 2
        Public StepX As Double = 100
        Public StepXsmall As Double = 10

        Public ShowTurnPoints As Boolean
        Public ShowCPT As Boolean = True
        Public ShowSPT As Boolean = True
        Public ShowLayers As Boolean = True
        Public ShowGeologicalUnits As Boolean = False
        Public ShowFenceDiagram As Boolean = False
        ''' <summary>
        ''' Weight used to rank same-soil pairings between columns. The score is (40 - 0.2*ratio)
        ''' times the mid-elevation gap plus (0.2*ratio + 60) times the thicker box. At 0 the
        ''' weights are 40 and 60; at 100 they become 20 and 80, moving emphasis from the gap to the
        ''' thickness.
        ''' </summary>
        Public FenceDiagramRatio As Double = 0
        ''' <summary>
        ''' Percentages of the gap to the next column that the top and bottom far corners of a
        ''' stretched box travel. With 50, an edge at x 100 facing a column at x 200 reaches 150.
        ''' </summary>
        Public FenceDiagramtoplength As Double = 50
        Public FenceDiagrambottomlength As Double = 50
        Public ScaleXmode As Integer

        Public ScalaXfactor As Double = 3
        ''' <summary>
        ''' Percentage applied to ShowTransparentLevel for the alpha of the fence polygons in
        ''' DrawSection. A level of 200 with 50 here gives alpha 100.
        ''' </summary>
        Public Transparency As Integer = 100

        ''' <summary>
        ''' Holds entries in the order GenerateSectionItems added them, design sections first and
        ''' extra borings after, not sorted by x. Code that needs left-to-right order sorts its own
        ''' lists.
        ''' </summary>
        Public Items As New List(Of CrossSectionItem)
        ''' <summary>
        ''' show_fencediagram gates all fence drawing in DrawSection. generate_fenced_diagramm is a
        ''' one-shot request that DrawSection consumes by rebuilding the polygons and resetting it
        ''' to False.
        ''' </summary>
        Public show_fencediagram As Boolean = False
        Public generate_fenced_diagramm As Boolean = False
        Public columnx As New List(Of Integer)
        Public columnNumber As Integer = 0
        ''' <summary>
        ''' Rebuilt by AutomaticDrawBoringFenceDiagrams. connectionTable holds one columnsconnection
        ''' per boring column with its same-soil pairings to the next column. listoffencediagrams
        ''' holds the layer boxes of all columns in column order, and listOfdrawfenceobject holds
        ''' the polygons that are drawn and saved.
        ''' </summary>
        Public connectionTable As New List(Of columnsconnection)
        Public listoffencediagrams As New List(Of FenceDiagramObject)
        Public listOfdrawfenceobject As New List(Of DrawFenceObject)


        ''' <summary>
        ''' Lookup key for GetFromTag and ReturnIndexByTag. The constructor leaves it Nothing when
        ''' given an empty name.
        ''' </summary>
        Public Tag As String

#Region "Constructors"
        ''' <summary>
        ''' Sets the defaults that have no field initializer. All list fields start empty, so a new
        ''' plan has no items or fence polygons until GenerateSectionItems and
        ''' AutomaticDrawBoringFenceDiagrams run.
        ''' </summary>
        Public Sub New(ByVal MyTagName As String)
            SearchWidth = 25
            MyColor = Color.Red
            SizeOnPlan = 5
            If MyTagName <> "" Then Tag = MyTagName
        End Sub
#End Region
#Region "Transformations"
        ''' <summary>
        ''' Returns Nothing for a Nothing list and an empty list for an empty one. CopyTo replaces b
        ''' with its own fresh instance, so the placeholder built here is discarded and newL
        ''' receives independent plans whose Path comes from Path.Clone.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of CrossSectionPlan), ByVal CopyTag As Boolean) As List(Of CrossSectionPlan)
            If L Is Nothing Then Return Nothing
            Dim newL As New List(Of CrossSectionPlan)
            For Each s In L
                Dim b As New CrossSectionPlan("")
                s.CopyTo(b, CopyTag)
                newL.Add(b)
            Next
            Return newL
        End Function
        ''' <summary>
        ''' Because c is ByRef and reassigned first, the caller's variable ends up pointing at a new
        ''' plan and the object passed in is left untouched. Only the settings assigned below carry
        ''' over. Items, the fence-diagram lists and ShowFenceDiagram keep the constructor defaults,
        ''' so a copy must be regenerated before its section or fence diagram is drawn.
        ''' </summary>
        Public Sub CopyTo(ByRef c As CrossSectionPlan, Optional ByVal CopyTag As Boolean = True)
            c = New CrossSectionPlan("")
            c.Name = Name
            c.SearchWidth = SearchWidth
            c.Path = Path.Clone
            c.Style = Style
            c.MyColor = MyColor
            c.SizeOnPlan = SizeOnPlan

            c.YaxisEndVisible = YaxisEndVisible
            c.YaxisStartVisible = YaxisStartVisible
            c.XaxisVisible = XaxisVisible
            c.ShowTurnPoints = ShowTurnPoints
            c.ShowCPT = ShowCPT
            c.ShowSPT = ShowSPT
            c.ShowLayers = ShowLayers
            c.ShowGeologicalUnits = ShowGeologicalUnits
            c.FenceDiagramRatio = FenceDiagramRatio
            c.FenceDiagramtoplength = FenceDiagramtoplength
            c.FenceDiagrambottomlength = FenceDiagrambottomlength
            c.Transparency = Transparency


            c.Top = Top
            c.Bottom = Bottom

            c.StepX = StepX
            c.StepXsmall = StepXsmall
            c.StepY = StepY
            c.StepYsmall = StepYsmall
            c.ScaleXmode = ScaleXmode
            c.ScalaXfactor = ScalaXfactor
            c.show_fencediagram = show_fencediagram
            c.Tag = Tag

        End Sub
        ''' <summary>
        ''' Linear search that returns the first plan whose Tag equals MyTag, so with duplicate tags
        ''' the earlier plan wins. It returns Nothing for a Nothing or empty list and when no tag
        ''' matches.
        ''' </summary>
        Public Shared Function GetFromTag(ByRef MyTag As String, ByRef L As List(Of CrossSectionPlan)) As CrossSectionPlan
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each S In L
                If S.Tag = MyTag Then Return S
            Next
            Return Nothing
        End Function
#End Region
#Region "Read-Write & Update when change Level Of Refinement"

        ''' <summary>
        ''' Wraps the plans in one element named by DescribeList and numbers them from 0 in list
        ''' order, passing each number as that child's ID. ReadListFromXML matches children only by
        ''' the CrossSectionPlan element name.
        ''' </summary>
        Public Shared Sub WriteListToXML(ByRef w As Xml.XmlWriter, ByRef s As List(Of CrossSectionPlan), ByRef DescribeList As String, ByRef ID As String)
            w.WriteStartElement(DescribeList)
            w.WriteStartAttribute("ID", ID)
            Dim c As Integer = -1
            For Each ss In s
                c += 1
                ss.WriteToXML(w, c)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The caller's list is emptied and then the ByRef variable is pointed at a new list. Other
        ''' references to the old list therefore see it empty, and s must not be Nothing on entry.
        ''' Only CrossSectionPlan nodes are read; each starts with an empty tag and is filled by
        ''' ReadFromXML.
        ''' </summary>
        Public Shared Sub ReadListFromXML(ByRef xl As XmlNodeList, ByRef s As List(Of CrossSectionPlan))
            s.Clear()
            s = New List(Of CrossSectionPlan)
            For Each xn As Xml.XmlNode In xl
                Dim elname As String = xn.LocalName
                Select Case elname
                    Case "CrossSectionPlan"
                        Dim a As New CrossSectionPlan("")
                        a.ReadFromXML(xn.ChildNodes)
                        s.Add(a)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Writes each setting as a text element through Visual Basic's implicit conversion to
        ''' String. ReadFromXML converts back with the same implicit conversions, so element names
        ''' and value types must change in both places together.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("CrossSectionPlan")
            w.WriteStartAttribute("ID", ID)

            w.WriteElementString("Name", Name)
            w.WriteElementString("Tag", Tag)

            'Parameters / Settings 
            w.WriteElementString("SearchWidth", SearchWidth)
            w.WriteElementString("Style", Style)
            ' ToArgb packs alpha, red, green and blue into one Integer. ReadFromXML rebuilds the
            ' colour with Color.FromArgb, so alpha survives the round trip.
            w.WriteElementString("MyColor", MyColor.ToArgb)
            w.WriteElementString("SizeOnPlan", SizeOnPlan)
            w.WriteElementString("Top", Top)
            w.WriteElementString("Bottom", Bottom)
            w.WriteElementString("StepY", StepY)
            w.WriteElementString("StepYsmall", StepYsmall)
            w.WriteElementString("StepX", StepX)
            w.WriteElementString("StepXsmall", StepXsmall)
            ' YaxisStartVisible, YaxisEndVisible, XaxisVisible, ShowTurnPoints and
            ' ShowFenceDiagram are not among the elements written, so after a reload they hold
            ' their field initializer values.
            w.WriteElementString("ShowCPT", ShowCPT)
            w.WriteElementString("ShowSPT", ShowSPT)
            w.WriteElementString("ShowLayers", ShowLayers)
            w.WriteElementString("ShowGeologicalUnits", ShowGeologicalUnits)
            w.WriteElementString("ScaleXmode", ScaleXmode)
            ' The field is ScalaXfactor but the element is ScaleXfactor, and ReadFromXML matches
            ' the element name, so rename both sides together.
            w.WriteElementString("ScaleXfactor", ScalaXfactor)
            ' Items follow the Path element as CrossSectionItem children numbered from 0, then the
            ' fence polygons go inside a DrawFenceObjectList element. Only the finished polygons
            ' are stored, not listoffencediagrams or connectionTable. A loaded plan can draw its
            ' fence but has no boxes until AutomaticDrawBoringFenceDiagrams runs again.
            Path.WriteToXML(w, "Path", "Path")
            Dim c As Integer = -1
            For Each V In Items
                c += 1
                V.WriteToXML(w, c)
            Next
            DrawFenceObject.writeListToXml(w, "list", listOfdrawfenceobject)
            w.WriteElementString("FenceDiagramRatio", FenceDiagramRatio)
            w.WriteElementString("FenceDiagramtoplength", FenceDiagramtoplength)
            w.WriteElementString("FenceDiagrambottomlength", FenceDiagrambottomlength)
            w.WriteElementString("Transparency", Transparency)
            w.WriteElementString("show_fencediagram", show_fencediagram)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Reads settings by element name in any order. An absent element leaves its field as it
        ''' was, and an unknown one is skipped. Items is cleared first so reloading does not
        ''' duplicate entries, while listOfdrawfenceobject is replaced only when a
        ''' DrawFenceObjectList element is present. Text is converted to each field's type
        ''' implicitly, so a value that does not parse raises an InvalidCastException.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As XmlNodeList)

            Items.Clear()
            For Each xn As Xml.XmlNode In xl
                Dim elname As String = xn.LocalName

                Select Case elname
                    Case "Name"
                        Name = xn.InnerText
                    Case "Tag"
                        Tag = xn.InnerText

                    Case "SearchWidth"
                        SearchWidth = xn.InnerText
                    Case "Style"
                        Style = xn.InnerText
                    Case "MyColor"
                        Dim myInteg As Integer = xn.InnerText
                        MyColor = Color.FromArgb(myInteg)
                    Case "SizeOnPlan"
                        SizeOnPlan = xn.InnerText
                    Case "Path"
                        ' ReadXML is called on the Path object already held, not on a new one.
                        Path.ReadXML(xn.ChildNodes)
                    Case "Top"
                        Top = xn.InnerText
                    Case "Bottom"
                        Bottom = xn.InnerText
                    Case "StepY"
                        StepY = xn.InnerText
                    Case "StepYsmall"
                        StepYsmall = xn.InnerText
                    Case "StepX"
                        StepX = xn.InnerText
                    Case "StepXsmall"
                        StepXsmall = xn.InnerText
                    Case "ShowCPT"
                        ShowCPT = xn.InnerText
                    Case "ShowSPT"
                        ShowSPT = xn.InnerText
                    Case "ScaleXmode"
                        ScaleXmode = xn.InnerText
                    Case "ScaleXfactor"
                        ScalaXfactor = xn.InnerText
                    Case "ShowLayers"
                        ShowLayers = xn.InnerText
                    Case "ShowGeologicalUnits"
                        ShowGeologicalUnits = xn.InnerText
                    Case "FenceDiagramRatio"
                        FenceDiagramRatio = xn.InnerText
                    Case "FenceDiagramtoplength"
                        FenceDiagramtoplength = xn.InnerText
                    Case "FenceDiagrambottomlength"
                        FenceDiagrambottomlength = xn.InnerText
                    Case "Transparency"
                        Transparency = xn.InnerText
                    Case "show_fencediagram"
                        show_fencediagram = xn.InnerText

                    Case "CrossSectionItem"
                        Dim W As New CrossSectionItem
                        W.ReadFromXML(xn.ChildNodes)
                        Items.Add(W)


                    Case "DrawFenceObjectList"
                        ' ReadFromXmlList assigns a new list through its ByRef parameter, so this
                        ' field ends up holding a fresh list.
                        DrawFenceObject.ReadFromXmlList(xn.ChildNodes, listOfdrawfenceobject)

                End Select
            Next
        End Sub
#End Region
#Region "Draw Diagram on Google Map Control"
        ''' <summary>
        ''' Draws the polyline on the map control and a leader carrying the plan's Name at each end,
        ''' and returns at once when the control is Nothing. World coordinates become pixels as Xo +
        ''' (x - Xmin) * ScaleX and Yo + (Ymax - y) * ScaleY, so a larger y is higher on screen.
        ''' Each leader outline is widened with a 3-pixel pen and appended to Path.DetectPath.GRP.
        ''' </summary>
        Sub DrawPlan(ByRef gmp As GMap.NET.WindowsForms.GMapControl, ByRef MyPen As System.Drawing.Pen, ByRef g As System.Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)
            If gmp Is Nothing Then Exit Sub
            Dim sketchpen As New System.Drawing.Pen(Color.Black, 3)
            Path.DrawOnGMAP(gmp, MyPen, g, MyG, Xo, Yo, Nothing)
            Dim ang As Double
            ' The start leader is at right angles to the first segment: the angle from PT(0) to
            ' PT(1) given by FindAnglefromX, minus a quarter turn.
            ang = Mod_Math.FindAnglefromX(Path.PT(0).x, Path.PT(0).y, Path.PT(1).x, Path.PT(1).y)
            ang = ang - Math.PI / 2
            Dim X3 As Double = Xo + (Path.PT(0).x - MyG.Xmin) * MyG.ScaleX
            Dim Y3 As Double = Yo + (MyG.Ymax - Path.PT(0).y) * MyG.ScaleY
            ' Leader length in pixels, never below 10. SizeOnPlan 5 at ScaleX 0.5 gives 2.5, which
            ' is raised to 10; at ScaleX 4 it gives 20.
            Dim H As Double = Math.Max(SizeOnPlan * MyG.ScaleX, 10)
            Dim MyPath As New Drawing2D.GraphicsPath
            DrawLeaderFrom_AddToPath(g, X3, Y3, H, ang, 10, 0, Name, MyPen, MyFontMedium, 0, MyPath)
            ' Widen turns the leader into the outline a 3-pixel stroke would cover. AddPath
            ' appends a copy of that figure to GRP, so MyPath can be disposed afterwards.
            MyPath.Widen(sketchpen)
            Path.DetectPath.GRP.AddPath(MyPath, False)

            ' draw at end of path
            Dim ii As Integer = Path.PT.Count - 1
            ' The end leader uses the angle from the last point back to the one before it, plus a
            ' quarter turn. On a straight path both leaders therefore point to the same side of
            ' the line.
            ang = FindAnglefromX(Path.PT(ii).x, Path.PT(ii).y, Path.PT(ii - 1).x, Path.PT(ii - 1).y)
            X3 = Xo + (Path.PT(ii).x - MyG.Xmin) * MyG.ScaleX
            Y3 = Yo + (MyG.Ymax - Path.PT(ii).y) * MyG.ScaleY
            ang = ang + Math.PI / 2
            Dim MyPathN As New Drawing2D.GraphicsPath
            DrawLeaderFrom_AddToPath(g, X3, Y3, H, ang, 10, 0, Name, MyPen, MyFontMedium, 0, MyPathN)
            MyPathN.Widen(sketchpen)
            Path.DetectPath.GRP.AddPath(MyPathN, False)
            MyPath.Dispose()
            MyPathN.Dispose()
            sketchpen.Dispose()
        End Sub
        ''' <summary>
        ''' Does the same drawing as the map overload, but on a plain plan through Path.DrawOnPlan,
        ''' and hides the label text at small scales.
        ''' </summary>
        Sub DrawPlan(ByRef MyPen As System.Drawing.Pen, ByRef g As System.Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)
            Dim sketchpen As New System.Drawing.Pen(Color.Black, 3)
            Path.DrawOnPlan(g, MyG, MyPen, Xo, Yo)
            Dim ang As Double
            ang = Mod_Math.FindAnglefromX(Path.PT(0).x, Path.PT(0).y, Path.PT(1).x, Path.PT(1).y)
            ang = ang - Math.PI / 2
            Dim X3 As Double = Xo + (Path.PT(0).x - MyG.Xmin) * MyG.ScaleX
            Dim Y3 As Double = Yo + (MyG.Ymax - Path.PT(0).y) * MyG.ScaleY
            Dim hTest = SizeOnPlan * MyG.ScaleX
            Dim H As Double = Math.Max(hTest, 10)
            Dim MyPath As New Drawing2D.GraphicsPath

            ' The name is hidden when the leader would be short or the plan is zoomed out. hTest
            ' below 2 pixels gives a single space, and ScaleX below 10 gives an empty string,
            ' which wins because it is applied second. With SizeOnPlan 0.1 and ScaleX 12, hTest is
            ' 1.2 and the label is a space; at ScaleX 8 it is empty whatever hTest is.
            Dim CPLName As String = Me.Name
            If hTest < 2 Then CPLName = " "
            If MyG.ScaleX < 10 Then CPLName = ""
            DrawLeaderFrom_AddToPath(g, X3, Y3, H, ang, 10, 0, CPLName, MyPen, MyFontMedium, 0, MyPath)
            MyPath.Widen(sketchpen)
            Path.DetectPath.GRP.AddPath(MyPath, False)

            ' draw at end of path
            Dim ii As Integer = Path.PT.Count - 1
            ang = FindAnglefromX(Path.PT(ii).x, Path.PT(ii).y, Path.PT(ii - 1).x, Path.PT(ii - 1).y)
            X3 = Xo + (Path.PT(ii).x - MyG.Xmin) * MyG.ScaleX
            Y3 = Yo + (MyG.Ymax - Path.PT(ii).y) * MyG.ScaleY
            ang = ang + Math.PI / 2
            Dim MyPathN As New Drawing2D.GraphicsPath
            DrawLeaderFrom_AddToPath(g, X3, Y3, H, ang, 10, 0, CPLName, MyPen, MyFontMedium, 0, MyPathN)
            MyPathN.Widen(sketchpen)
            Path.DetectPath.GRP.AddPath(MyPathN, False)
            MyPath.Dispose()
            MyPathN.Dispose()
            sketchpen.Dispose()
        End Sub
#End Region
#Region "Generate and Draw CrossSection"
        ''' <summary>
        ''' Rebuilds Items from the project-wide collections on Project3D rather than from
        ''' arguments, so it uses whatever design sections, borings and CPT logs are current there.
        ''' </summary>
        Sub Regen()
            GenerateSectionItems(Project3D.DesignSections, Project3D.Borings, Project3D.CPTlogs)
        End Sub
        ''' <summary>
        ''' Rebuilds Items and empties listoffencediagrams, but leaves listOfdrawfenceobject as it
        ''' was, so older fence polygons stay until AutomaticDrawBoringFenceDiagrams runs again.
        ''' First each design section's boring is projected onto Path; if any segment lies within
        ''' SearchWidth, its entries are placed at the chosen chainage. Then any other boring from
        ''' index 1 onward that projects is added as a plain boring.
        ''' </summary>
        Sub GenerateSectionItems(ByRef DS() As DesignSection, ByRef BL As List(Of Boring), ByRef c As List(Of CPTlog))
            Items.Clear()
            listoffencediagrams = New List(Of FenceDiagramObject)
            Dim IntArray As New List(Of Integer)
            For i = 0 To DS.Length - 1
                Dim xTable As New List(Of Double)
                Dim pTable As New List(Of Dpoint)
                Dim DistTable As New List(Of Double)
                ' The boring is fetched before BoringIndex is checked for being non-negative, so
                ' each design section must reference an existing boring.
                Dim B As Boring = BL.Item(DS(i).BoringIndex)
                Dim TotalDist As Double = 0
                ' Chainage walk. For a segment that has the boring within SearchWidth, the code
                ' records the foot point, the boring's offset from it and the running distance up
                ' to the foot; otherwise it adds the whole segment length. Example: path
                ' (0,0)-(100,0)-(100,100), SearchWidth 25, boring at (40,10). If the helper
                ' reports foot (40,0), xTable gets 40 and DistTable 10, and the second segment
                ' adds 100 without an entry.
                For ii = 0 To Path.PT.Count - 2
                    Dim pc As Dpoint
                    If PointIsWithinLineSearchLimits(B.X, B.Y, Path.PT(ii).x, Path.PT(ii).y, Path.PT(ii + 1).x, Path.PT(ii + 1).y, pc.X, pc.Y, SearchWidth) Then
                        pTable.Add(pc)
                        DistTable.Add(Math.Sqrt((B.X - pc.X) ^ 2 + (B.Y - pc.Y) ^ 2)) ' add distance from Boring to line
                        TotalDist += Math.Sqrt((pc.X - Path.PT(ii).x) ^ 2 + (pc.Y - Path.PT(ii).y) ^ 2) ' add distance from vertical projection to the line.
                        xTable.Add(TotalDist) ' add overall distance from P1 to Vertical projection
                    Else
                        ' boring is not inside, so only add distance.
                        TotalDist += Math.Sqrt((Path.PT(ii + 1).x - Path.PT(ii).x) ^ 2 + (Path.PT(ii + 1).y - Path.PT(ii).y) ^ 2)
                        ' Vertical projection of the boring is not within search distance therefore we do not add obs
                    End If
                Next
                ' a ends as the index of the match with the smallest offset. Ties keep the earlier
                ' match because the comparison is strict. With no match, nothing is placed for
                ' this design section.
                Dim a As Integer = 0
                If pTable.Count > 0 Then

                    ' selects the cpt or boring to be connected with the diagram
                    Dim smallestdst As Double = DistTable(0)
                    For countdistances = 1 To DistTable.Count - 1
                        If DistTable.Item(countdistances) < smallestdst Then
                            smallestdst = DistTable.Item(countdistances)
                            a = countdistances
                        End If
                    Next
                    Dim tDS As DesignSection = DS(i)
                    ' All entries for one design section share x = xTable(a) and take z from the
                    ' boring's Z, SPT and CPT entries included. IntArray records the borings
                    ' placed here so the second pass does not add them again.
                    If tDS.BoringIndex >= 0 Then
                        Dim CS As New CrossSectionItem
                        CS.x = xTable(a)
                        CS.ItemType = CrossSectionItem.ItemType_Boring
                        CS.Index = tDS.BoringIndex
                        IntArray.Add(tDS.BoringIndex)
                        CS.z = BL(tDS.BoringIndex).Z
                        Items.Add(CS)
                    End If
                    ' The geological-unit entry needs BoringIndex strictly above 0, unlike the
                    ' boring entry's >= 0. It also needs the boring's GeoUnits list to exist and
                    ' be non-empty.
                    If tDS.BoringIndex > 0 Then
                        If BL(tDS.BoringIndex).GeoUnits IsNot Nothing Then
                            If BL(tDS.BoringIndex).GeoUnits.Count > 0 Then
                                Dim CSsec As New CrossSectionItem
                                CSsec.x = xTable(a)
                                CSsec.ItemType = CrossSectionItem.ItemType_GeologicalUnit
                                CSsec.Index = tDS.BoringIndex
                                CSsec.z = BL(tDS.BoringIndex).Z
                                Items.Add(CSsec)
                            End If
                        End If
                    End If
                    If tDS.SPTindex >= 0 Then
                        Dim CS As New CrossSectionItem
                        CS.x = xTable(a)
                        CS.ItemType = CrossSectionItem.ItemType_SPT
                        CS.Index = tDS.SPTindex
                        CS.z = BL(tDS.BoringIndex).Z
                        Items.Add(CS)
                    End If
                    If tDS.CPTindex >= 0 Then
                        Dim CS As New CrossSectionItem
                        CS.x = xTable(a)
                        CS.ItemType = CrossSectionItem.ItemType_CPT
                        CS.Index = tDS.CPTindex
                        CS.z = BL(tDS.BoringIndex).Z
                        Items.Add(CS)
                    End If

                End If
            Next

            ' Second pass over the remaining borings. It starts at index 1, so the boring at index
            ' 0 is placed only through a design section. Projection and nearest-match selection
            ' repeat the first pass, and only a boring entry is added.
            For i = 1 To BL.Count - 1
                If Not IntArray.Contains(i) Then
                    Dim xTable As New List(Of Double)
                    Dim pTable As New List(Of Dpoint)
                    Dim DistTable As New List(Of Double)
                    Dim B As Boring = BL.Item(i)
                    Dim TotalDist As Double = 0
                    For ii = 0 To Path.PT.Count - 2
                        Dim pc As Dpoint
                        If PointIsWithinLineSearchLimits(B.X, B.Y, Path.PT(ii).x, Path.PT(ii).y, Path.PT(ii + 1).x, Path.PT(ii + 1).y, pc.X, pc.Y, SearchWidth) Then
                            pTable.Add(pc)
                            DistTable.Add(Math.Sqrt((B.X - pc.X) ^ 2 + (B.Y - pc.Y) ^ 2)) ' add distance from Boring to line
                            TotalDist += Math.Sqrt((pc.X - Path.PT(ii).x) ^ 2 + (pc.Y - Path.PT(ii).y) ^ 2) ' add distance from vertical projection to the line.
                            xTable.Add(TotalDist) ' add overall distance from P1 to Vertical projection
                        Else
                            ' boring is not inside, so only add distance.
                            TotalDist += Math.Sqrt((Path.PT(ii + 1).x - Path.PT(ii).x) ^ 2 + (Path.PT(ii + 1).y - Path.PT(ii).y) ^ 2)
                            ' Vertical projection of the boring is not within search distance therefore we do not add obs
                        End If
                    Next
                    Dim a As Integer = 0
                    If pTable.Count > 0 Then
                        Dim smallestdst As Double = DistTable.Item(0)
                        For countdistances = 1 To DistTable.Count - 1
                            If DistTable.Item(countdistances) < smallestdst Then
                                smallestdst = DistTable.Item(countdistances)
                                a = countdistances
                            End If
                        Next
                        Dim CS As New CrossSectionItem
                        CS.x = xTable(a)
                        CS.ItemType = CrossSectionItem.ItemType_Boring
                        CS.Index = i
                        CS.z = BL(i).Z
                        Items.Add(CS)
                    End If
                End If
            Next
            ' Needs at least one design section, since SetTopBottomElevations reads DS(0).
            SetTopBottomElevations(DS)


        End Sub
        ''' <summary>
        ''' Collects the chainage and boring index of every boring entry in Items and rebuilds the
        ''' fence polygons from P3.Borings. AutomaticDrawBoringFenceDiagrams sorts these two local
        ''' lists in place by chainage before using them.
        ''' </summary>
        Sub GenerateFenceDiagramItems(ByRef P3 As Project3D_Deep)
            Dim xTable As New List(Of Double)
            Dim intTable As New List(Of Integer)
            For Each CS As CrossSectionItem In Items
                Select Case CS.ItemType
                    Case CrossSectionItem.ItemType_Boring

                        intTable.Add(CS.Index)
                        xTable.Add(CS.x)
                End Select
            Next
            AutomaticDrawBoringFenceDiagrams(P3.Borings, xTable, intTable, P3)
        End Sub
        ''' <summary>
        ''' Paints in layers. Fence polygons come first when show_fencediagram is set. Then come
        ''' boring columns and SPT and CPT graphs at each item's pixel x, and last the elevation
        ''' axis, chainage axis and turn-point lines. Later layers paint over earlier ones, so the
        ''' columns sit on top of the fence fill.
        ''' </summary>
        Sub DrawSection(ByRef g As Graphics, ByVal MyG As MODgraphs.GraphSetting, ByRef BL As List(Of Boring), ByRef c As List(Of CPTlog), ByRef s As List(Of SPT_Record), ByRef xo As Integer, ByRef yo As Integer, ByRef MyFontMedium1 As Font, ByRef MyFontSmall1 As Font, ByRef P3 As Project3D_Deep)

            Dim xTable As New List(Of Double)
            Dim intTable As New List(Of Integer)
            ' These lists are shared. AutomaticDrawBoringFenceDiagrams and each
            ' DrawFenceObject.draw receive the same List objects and sort them in place, even
            ' where the parameter is ByVal, because only the reference is copied.
            If show_fencediagram Then
                For Each i As CrossSectionItem In Items
                    Dim R As Double = xo + (i.x - MyG.Xmin) * MyG.ScaleX
                    Select Case i.ItemType
                        Case CrossSectionItem.ItemType_Boring
                            intTable.Add(i.Index)
                            xTable.Add(i.x)
                            R += 30
                    End Select
                Next

                ' Regeneration runs once per request. The flag is cleared right after, so later
                ' repaints reuse listOfdrawfenceobject until something sets
                ' generate_fenced_diagramm again.
                If generate_fenced_diagramm Then
                    AutomaticDrawBoringFenceDiagrams(BL, xTable, intTable, P3)
                    generate_fenced_diagramm = False
                End If


                For i = 0 To listOfdrawfenceobject.Count - 1
                    Dim t As DrawFenceObject = listOfdrawfenceobject(i)
                    ' Alpha is ShowTransparentLevel scaled by Transparency as a percentage and
                    ' converted to Integer on the way into draw; a level of 200 with Transparency
                    ' 50 gives 100. The value must stay within 0 to 255 because draw passes it to
                    ' Color.FromArgb.
                    t.draw(BL, g, MyG, xo, yo, True, ShowTransparentLevel * Transparency / 100, intTable, xTable, P3)
                Next

            End If

            For Each i As CrossSectionItem In Items
                ' R is recomputed from the chainage for every item, so the pixel offsets added
                ' inside a case affect only that item. A CPT graph is drawn 100 pixels to the
                ' right of its chainage, and a geological-unit entry draws nothing here.
                Dim R As Double = xo + (i.x - MyG.Xmin) * MyG.ScaleX
                Select Case i.ItemType
                    Case CrossSectionItem.ItemType_Boring
                        If ShowLayers Then
                            DrawDeepEX2D.DrawBoringSectionAtCustomX(g, BL(i.Index), MyG, R, yo, False, ShowTransparentLevel, MyFontSmall1, MyFontSmall1, 30, P3)
                            R += 30
                        End If
                    Case CrossSectionItem.ItemType_SPT
                        If ShowSPT Then
                            s(i.Index).DrawSPTgraphCustom(g, P3.GeneralInfo, MyG.ScaleY, i.z, R, yo, MyFontMedium1, MyFontSmall1, 100, MyG, "", R)
                            R += 100
                        End If
                    Case CrossSectionItem.ItemType_CPT
                        If ShowCPT Then
                            R += 100
                            DrawCPTonSection(c(i.Index), g, MyG.ScaleY, i.z, R, yo, MyFontMedium1, MyFontSmall1, 100, MyG, R)
                            R += 100
                        End If
                    Case CrossSectionItem.ItemType_GeologicalUnit
                        If ShowGeologicalUnits Then
                            R += 30
                        End If

                End Select
            Next


            ' mybottom sets the height of the chainage axis. With the elevation axis shown it
            ' becomes Top; otherwise it stays at MyG.Ymax. The chainage axis is then drawn 15
            ' pixels above that elevation's row.
            Dim mybottom As Double = MyG.Ymax
            If YaxisStartVisible Then
                Dim TopBottomBoring As New MODgraphs.GraphSetting
                SetDefaultGlobal(TopBottomBoring, P3.GeneralInfo)
                TopBottomBoring.Ymax = Top
                TopBottomBoring.Ymin = Bottom
                TopBottomBoring.ScaleX = MyG.ScaleX
                TopBottomBoring.ScaleY = MyG.ScaleY
                TopBottomBoring.ReverseY = True
                TopBottomBoring.Ytitle = "EL. (" & P3.GeneralInfo.UnitL & ")"
                TopBottomBoring.MajorGridY = StepY
                TopBottomBoring.MinorGridY = StepYsmall
                ' The elevation axis sits 15 pixels left of chainage 0 and starts at Top's pixel
                ' row. Its own GraphSetting has Ymax Top and Ymin Bottom but uses the section's
                ' scales, so its ticks line up with the drawing.
                Dim Xo8 As Integer = xo + (-MyG.Xmin) * MyG.ScaleX - 15
                Dim Yo8 As Integer = yo + (MyG.Ymax - TopBottomBoring.Ymax) * MyG.ScaleY
                DrawYAxis(g, Xo8, Yo8, TopBottomBoring, MyFontMedium1, MyFontSmall1, 1)
                mybottom = TopBottomBoring.Ymax
            End If
            If ShowTurnPoints Or XaxisVisible Then
                Dim BoringxAxis As New MODgraphs.GraphSetting
                SetDefaultGlobal(BoringxAxis, P3.GeneralInfo)
                BoringxAxis.Xmin = 0
                BoringxAxis.ScaleX = MyG.ScaleX
                Dim Yo2 As Integer = yo + (MyG.Ymax - mybottom) * MyG.ScaleY - 15
                Dim Xo2 As Integer = xo + (-MyG.Xmin) * MyG.ScaleX
                If XaxisVisible = True Then
                    BoringxAxis.Xtitle = "x (" & P3.GeneralInfo.UnitL & ")"
                    BoringxAxis.UseMajorTickX = True
                    BoringxAxis.MajorGridX = StepX
                    BoringxAxis.MinorGridX = StepXsmall
                    BoringxAxis.UseMinorTickX = True
                    ' The axis ends at the path length rounded up to a whole StepX. A length of
                    ' 437 with StepX 100 gives Int(4.37)*100 = 400, which falls short, so 500 is
                    ' used; a length of exactly 400 stays 400.
                    Dim tmpp As Double = Path.GetLength
                    BoringxAxis.Xmax = Int(tmpp / BoringxAxis.MajorGridX) * BoringxAxis.MajorGridX
                    If BoringxAxis.Xmax < tmpp Then BoringxAxis.Xmax += BoringxAxis.MajorGridX
                    DrawXAxis(g, Xo2, Yo2, BoringxAxis, MyFontMedium1, MyFontSmall1, 0, False)
                End If

                ' One dashed line per vertex of Path, at that vertex's chainage from
                ' GetLength(jc). It runs from the chainage axis row down to Bottom's pixel row,
                ' which is held in Ytop.
                If ShowTurnPoints = True Then
                    Dim DottedPen As New Pen(Color.LightGray)
                    DottedPen.DashStyle = Drawing2D.DashStyle.Dash
                    Dim Ytop As Integer = yo + (MyG.Ymax - Bottom) * MyG.ScaleY
                    For jc As Integer = 0 To Path.PT.Count - 1
                        Dim L = Path.GetLength(jc)
                        Dim x As Integer = xo + (L - MyG.Xmin) * MyG.ScaleX

                        g.DrawLine(DottedPen, x, Yo2, x, Ytop)
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Draws up to four CPT graphs side by side for one log, each switched on by Show_CPT_SBTN
        ''' or a DrawMyResults entry. ii is the horizontal offset handed to each graph and grows by
        ''' 45 only after a graph is drawn, so disabled graphs leave no gap. With only the second
        ''' and fourth enabled, they get offsets 0 and 45. Each graph is placed using the log's own
        ''' z and MyG.ScaleY.
        ''' </summary>
        Sub DrawCPTonSection(ByRef c As CPTlog, ByRef g As Graphics, ByRef SCLy As Double, ByRef Ymax As Double, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef xPixel As Integer)

            Dim ii As Integer = 0
            If Show_CPT_SBTN Then ' q (MPa)
                c.DrawSBTNgraphBase(g, MyG.ScaleY, c.z, MyXo, MyYo, MyFontMedium, MyFontSmall, MyWidth, MyG, ii, xPixel)
                ii = ii + 45
            End If

            If DrawMyResults(45) Then
                c.Draw_qtgraphBase(g, MyG.ScaleY, c.z, MyXo, MyYo, MyFontMedium, MyFontSmall, MyWidth, MyG, ii, xPixel)
                ii = ii + 45
            End If

            If DrawMyResults(46) Then
                c.Draw_fsgraphBase(g, MyG.ScaleY, c.z, MyXo, MyYo, MyFontMedium, MyFontSmall, MyWidth, MyG, ii, xPixel)
                ii = ii + 45
            End If

            If DrawMyResults(47) Then
                c.Draw_u2graphBase(g, MyG.ScaleY, c.z, MyXo, MyYo, MyFontMedium, MyFontSmall, MyWidth, MyG, ii, xPixel)
                ii = ii + 45
            End If

        End Sub
        ''' <summary>
        ''' Takes Top and Bottom from the first design section's project info and snaps them to the
        ''' StepY grid. Bottom always moves strictly below, to the next multiple; Top is rounded up
        ''' only when it is not already on one. With StepY 10, Bottom -23 and Bottom -20 both become
        ''' -30, Top 17 becomes 20 and Top 20 stays 20. Rounding to three decimals keeps tiny
        ''' floating errors from counting as off-grid.
        ''' </summary>
        Sub SetTopBottomElevations(ByRef DS() As DesignSection)
            Top = DS(0).ProjectInfo.Top
            Bottom = DS(0).ProjectInfo.Bottom
            Dim Bot As Double = Int(Bottom / StepY) * StepY
            If Math.Round(Bot, 3) < Math.Round(Bottom, 3) Then
                Bottom = Math.Round(Bot, 3)
            Else
                Bottom = Math.Round(Bot - StepY, 3)
            End If
            Dim topa As Double = Int(Top / StepY) * StepY
            If Math.Round(topa, 3) < Math.Round(Top, 3) Then
                Top = Math.Round(topa + StepY, 3)
            End If
        End Sub
        ''' <summary>
        ''' Short overload that uses the plan's own Bottom as the lower elevation.
        ''' </summary>
        Sub SetInitialGraphSetting(ByRef g As MODgraphs.GraphSetting, ByRef width As Integer, ByRef Height As Integer, ByRef xo As Integer, ByRef yo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation)
            SetInitialGraphSetting(g, width, Height, xo, yo, MyI, Bottom)
        End Sub
        ''' <summary>
        ''' Fits the section into a drawing area. Chainage runs from minus an offset to the path
        ''' length plus that offset, and elevation runs from MyBottomModel up to Top. The offset is
        ''' 25, or 7 when MyI.UnitSystem is above 1. Example: length 450, width 1100 and xo 100 give
        ''' -25 to 475 and ScaleX 2; Top 20, bottom -30, Height 600 and yo 100 give ScaleY 10.
        ''' </summary>
        Sub SetInitialGraphSetting(ByRef g As MODgraphs.GraphSetting, ByRef width As Integer, ByRef Height As Integer, ByRef xo As Integer, ByRef yo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyBottomModel As Double)
            g.ReverseY = True
            g.Xmin = 0
            g.Xmax = Path.GetLength
            Dim offset As Double = 25
            If MyI.UnitSystem > 1 Then offset = 7
            g.Xmin = g.Xmin - offset
            g.Xmax = g.Xmax + offset
            g.Xmin = Math.Round(g.Xmin, 0)
            g.Xmax = Math.Round(g.Xmax, 0)
            g.Ymax = Top
            g.Ymin = MyBottomModel
            g.ScaleX = (width - xo) / (g.Xmax - g.Xmin)
            g.ScaleY = (Height - yo) / (g.Ymax - g.Ymin)
        End Sub
        ''' <summary>
        ''' Rebuilds connectionTable, listoffencediagrams and listOfdrawfenceobject from scratch.
        ''' The boring columns are sorted by chainage, and each column's layers become
        ''' FenceDiagramObject boxes of zero width at the column's chainage. Same-soil boxes in
        ''' neighbouring columns are paired and ranked, and pairings crossing a better-ranked one
        ''' are dropped. Polygons come in stages: forks where two boxes meet one, quadrilaterals for
        ''' one-to-one links, then wedges and stretched shapes closing the unmatched boxes.
        ''' isconectedtotheright and isconectedtotheleft keep a box from being filled twice.
        ''' </summary>
        Sub AutomaticDrawBoringFenceDiagrams(ByRef MyBL As List(Of Boring), ByVal Xotable As List(Of Double), ByRef inttable As List(Of Integer), ByRef P3 As Project3D_Deep)
            ' This function arranges the boring fence diagrams horizontally according the platform of the area
            ' 1b. Draw boring fence diagrams

            Dim lefttable As New List(Of columnsconnection)

            Dim righttable As New List(Of columnsconnection)

            connectionTable = New List(Of columnsconnection)
            listOfdrawfenceobject = New List(Of DrawFenceObject)
            Dim itemtag As Integer = New Integer
            itemtag = 0
            Dim lastbor As New Boring(False, False)
            listoffencediagrams = New List(Of FenceDiagramObject)

            ' Exchange sort of the columns by chainage, swapping the boring indices in step: [30,
            ' 10, 20] becomes [10, 30, 20] and then [10, 20, 30]. The lists belong to the caller,
            ' who sees the new order. Swapped chainages pass through an Integer and are rounded to
            ' whole numbers.
            For i = 0 To Xotable.Count - 1 ' sort diagrams regarding their initial xo position on the cross section
                For j = 1 To Xotable.Count - 1
                    If Xotable.Item(i) > Xotable.Item(j) And i < j Then
                        Dim b As Integer = CInt(Xotable.Item(i))
                        Xotable.Item(i) = Xotable.Item(j)
                        Xotable.Item(j) = b
                        b = inttable.Item(i)
                        inttable.Item(i) = inttable.Item(j)
                        inttable.Item(j) = b
                    End If
                Next
            Next
            ' One pass per column h in chainage order. itemtag restarts at 0 and advances once for
            ' every layer of the column, named or not, so it gives a box's layer position within
            ' its column. columnNumber = h ties the box to its column.
            For h = 0 To inttable.Count - 1
                itemtag = 0

                connectionTable.Add(New columnsconnection)

                lefttable.Add(New columnsconnection)
                righttable.Add(New columnsconnection)

                Dim Xo As Integer = CInt(Xotable.Item(h))
                lastbor = MyBL(inttable.Item(h))

                Dim mysolidbrush As New SolidBrush(Color.Black)
                Dim primarysolidbrush As New SolidBrush(Color.Black)


                Dim y As Double
                Dim i As Integer
                Dim mypen As New Pen(Color.Black)
                mypen.Width = 1

                Dim nlayers As Integer = lastbor.Nlayers()
                Dim lBottom As Double
                Dim MyPoints(nlayers) As Integer
                Dim y1 As Double
                Dim Y2 As Double
                Dim x1 As Double
                ' Layers are read from index 1 to Nlayers, leaving index 0 aside. This matches
                ' GenerateBoringAtX, which puts an empty layer at index 0.
                y1 = lastbor.MyLayers.Item(1).EL
                x1 = Xo
                Dim boxwidth As Double = 10
                Dim columnwidht As Double = 20
                Dim UnitGroupType = P3.GeneralInfo.UnitSystem
                ' boxwidth ends at 0 after these two lines, so each box's left and right corners
                ' share the column's x.
                boxwidth += (columnwidht)
                boxwidth = 0

                ' Column base elevation. By default it is five units below the top of the last
                ' layer. When TotalDepth is set and exceeds the span from the first layer's top to
                ' the last layer's top, the base is the first top minus TotalDepth. Layers topping
                ' at 10 and 0 give -5 by default, and TotalDepth 20 gives -10.
                Dim ValidY As Double = lastbor.MyLayers.Item(lastbor.MyLayers.Count - 1).EL - 5
                Dim Depth As Double = lastbor.MyLayers.Item(1).EL - lastbor.MyLayers.Item(nlayers).EL 'EL03
                If lastbor.TotalDepth IsNot Nothing Then 'EL03
                    If lastbor.TotalDepth > Depth Then
                        ValidY = (lastbor.MyLayers.Item(1).EL - lastbor.TotalDepth)
                    End If
                End If

                Y2 = ValidY  'EL03
                For i = 1 To nlayers
                    y1 = lastbor.MyLayers.Item(i).EL
                    ' lBottom is a layer's thickness: the drop to the next layer's top, never
                    ' negative. For the last layer Y2 - y1 is negative because the base lies
                    ' below, so lBottom is 0, and the zero-thickness checks further on stretch
                    ' that box to Y2. A last top of 0 with base -5 gives a box from 0 to -5.
                    If i < nlayers Then lBottom = Math.Max(0, lastbor.MyLayers.Item(i).EL - lastbor.MyLayers.Item(i + 1).EL) Else lBottom = Math.Max(0, Y2 - y1) 'EL03

                    y = y1

                    ' Layers whose soil name is empty or a single space produce no box but still
                    ' advance itemtag.
                    If P3.Soils(lastbor.MyLayers.Item(i).LayerIndx).Name = "" Or P3.Soils(lastbor.MyLayers.Item(i).LayerIndx).Name = " " Then
                    Else
                        Dim ii As Integer = 0

                        If listoffencediagrams.Count > 0 Then
                            ' A layer with the same soil name as the most recently added box
                            ' extends that box downward instead of adding a new one. The box's mid
                            ' elevation (itemyposition) and thickness (size) are then recomputed.
                            ' A zero thickness here again means stretching to the base Y2.
                            If listoffencediagrams.Item(listoffencediagrams.Count - 1).ItemName = P3.Soils(lastbor.MyLayers.Item(i).LayerIndx).Name Then
                                ' get the edges from mycolumndown
                                If (y - lBottom) = y Then
                                    listoffencediagrams.Item(listoffencediagrams.Count - 1).PoinBottomRight.Y = Y2
                                    listoffencediagrams.Item(listoffencediagrams.Count - 1).PointBottomLeft.Y = Y2
                                Else
                                    listoffencediagrams.Item(listoffencediagrams.Count - 1).PointBottomLeft.Y = (y - lBottom)
                                    listoffencediagrams.Item(listoffencediagrams.Count - 1).PoinBottomRight.Y = (y - lBottom)
                                End If
                                listoffencediagrams.Item(listoffencediagrams.Count - 1).itemyposition =
                                    listoffencediagrams.Item(listoffencediagrams.Count - 1).PoinTopRight.Y - (listoffencediagrams.Item(listoffencediagrams.Count - 1).PoinTopRight.Y - listoffencediagrams.Item(listoffencediagrams.Count - 1).PoinBottomRight.Y) / 2
                                listoffencediagrams.Item(listoffencediagrams.Count - 1).size = Math.Abs(listoffencediagrams.Item(listoffencediagrams.Count - 1).PoinBottomRight.Y - listoffencediagrams.Item(listoffencediagrams.Count - 1).PoinTopRight.Y)
                                ii = 1
                            End If
                        End If
                        ' New box: top at the layer top and bottom at top minus thickness, with
                        ' all corners at x1. itemyposition is the mid elevation stored in an
                        ' Integer, so it is rounded; pairing and ranking rely on it.
                        If ii = 0 Then
                            listoffencediagrams.Add(New FenceDiagramObject)
                            Dim br As Integer = listoffencediagrams.Count - 1

                            listoffencediagrams.Item(br).PointTopLeft.X = x1
                            listoffencediagrams.Item(br).PointTopLeft.Y = y

                            listoffencediagrams.Item(br).PoinTopRight.X = (x1 + boxwidth)
                            listoffencediagrams.Item(br).PoinTopRight.Y = y

                            listoffencediagrams.Item(br).PointBottomLeft.X = x1
                            listoffencediagrams.Item(br).PointBottomLeft.Y = (y - lBottom)

                            listoffencediagrams.Item(br).PoinBottomRight.X = (x1 + boxwidth)
                            listoffencediagrams.Item(br).PoinBottomRight.Y = (y - lBottom)

                            ' A box whose top equals its bottom, as happens for the last layer and
                            ' any zero-thickness layer, is extended down to the column base Y2.
                            If listoffencediagrams.Item(br).PoinTopRight.Y = listoffencediagrams.Item(br).PointBottomLeft.Y Then
                                listoffencediagrams.Item(br).PoinBottomRight.Y = Y2
                                listoffencediagrams.Item(br).PointBottomLeft.Y = Y2
                            End If
                            listoffencediagrams.Item(br).columnxposition = CInt(x1)
                            listoffencediagrams.Item(br).ItemName = P3.Soils(lastbor.MyLayers.Item(i).LayerIndx).Name
                            listoffencediagrams.Item(br).SoilDBId = P3.Soils(lastbor.MyLayers.Item(i).LayerIndx).DatabaseID
                            listoffencediagrams.Item(br).SoilIndex = lastbor.MyLayers.Item(i).LayerIndx
                            listoffencediagrams.Item(br).BoringDBID = lastbor.DataBaseID
                            listoffencediagrams.Item(br).LayerIndex = i
                            listoffencediagrams.Item(br).Ko = lastbor.MyLayers.Item(i).Ko
                            listoffencediagrams.Item(br).OCR = lastbor.MyLayers.Item(i).OCR
                            ' All boxes of one column share the same mypen, while each box gets
                            ' its own brush in its soil's colour.
                            listoffencediagrams.Item(br).MyBrush = New SolidBrush(P3.Soils(lastbor.MyLayers.Item(i).LayerIndx).Color)
                            listoffencediagrams.Item(br).MyPen = mypen
                            listoffencediagrams.Item(br).columnNumber = h
                            listoffencediagrams.Item(br).itemtag = itemtag
                            listoffencediagrams.Item(br).itemyposition = listoffencediagrams.Item(br).PoinTopRight.Y - (listoffencediagrams.Item(br).PoinTopRight.Y - listoffencediagrams.Item(br).PoinBottomRight.Y) / 2
                            listoffencediagrams.Item(br).size = Math.Abs(listoffencediagrams.Item(br).PoinBottomRight.Y - listoffencediagrams.Item(br).PoinTopRight.Y)
                            y = y - lBottom 'EL02

                            Dim mscount = listoffencediagrams.Count
                        End If

                        ii = 0
                    End If

                    itemtag += 1
                Next

            Next

            ' Find the same soil in neighbouring columns
            For an = 0 To listoffencediagrams.Count - 1
                For ar = 0 To listoffencediagrams.Count - 1
                    ' Pairs box an with box ar when ar is in the next column, at a larger
                    ' chainage, with the same soil name. The entry goes into connectionTable at
                    ' an's column. It holds both itemtags, both list indices, the gap between mid
                    ' elevations (rounded into the Integer list) and the thicker box's size. The
                    ' counters record how many pairings each box belongs to.
                    If an <> ar AndAlso (listoffencediagrams(an).columnNumber = listoffencediagrams(ar).columnNumber - 1 And listoffencediagrams(an).columnxposition < listoffencediagrams(ar).columnxposition And listoffencediagrams(an).ItemName = listoffencediagrams(ar).ItemName) Then
                        connectionTable.Item(listoffencediagrams(an).columnNumber).Diferrence.Add(Math.Abs(listoffencediagrams(an).itemyposition - listoffencediagrams(ar).itemyposition))
                        connectionTable.Item(listoffencediagrams(an).columnNumber).ListofRight.Add(listoffencediagrams(ar).itemtag)
                        connectionTable.Item(listoffencediagrams(an).columnNumber).ListofLeft.Add(listoffencediagrams(an).itemtag)
                        connectionTable.Item(listoffencediagrams(an).columnNumber).Leftitem.Add(an)
                        connectionTable.Item(listoffencediagrams(an).columnNumber).Rightitem.Add(ar)
                        connectionTable.Item(listoffencediagrams(an).columnNumber).size.Add(Math.Max(listoffencediagrams(an).size, listoffencediagrams(ar).size))
                        listoffencediagrams(an).connectionCounterleft += 1
                        listoffencediagrams(ar).connectionCounterright += 1
                    End If
                Next
            Next

            ' Get connections and differences of the object second generation

            For bj = 0 To connectionTable.Count - 1
                ' Sorts each column's pairings ascending by score (40 - 0.2*FenceDiagramRatio)*gap
                ' + (0.2*FenceDiagramRatio + 60)*size, swapping all six lists together so that
                ' entry k stays one pairing. At ratio 0, a pairing with gap 2 and size 3 scores 80
                ' + 180 = 260, and one with gap 6 and size 1 scores 240 + 60 = 300, so the first
                ' is listed first.
                For bk = 0 To connectionTable.Item(bj).ListofRight.Count - 1
                    For bl = bk To connectionTable.Item(bj).ListofRight.Count - 1
                        If ((40 - 0.2 * FenceDiagramRatio) * connectionTable.Item(bj).Diferrence.Item(bk) + (0.2 * FenceDiagramRatio + 60) * connectionTable.Item(bj).size.Item(bk) > (40 - 0.2 * FenceDiagramRatio) * connectionTable.Item(bj).Diferrence.Item(bl) + (0.2 * FenceDiagramRatio + 60) * connectionTable.Item(bj).size.Item(bl)) And bk < bl Then
                            Dim b As Integer = connectionTable.Item(bj).Diferrence.Item(bk)
                            Dim s As Integer = connectionTable.Item(bj).ListofRight.Item(bk)
                            Dim o As Integer = connectionTable.Item(bj).ListofLeft.Item(bk)
                            Dim bi As Integer = connectionTable.Item(bj).Leftitem.Item(bk)
                            Dim k As Integer = connectionTable.Item(bj).Rightitem.Item(bk)
                            Dim sz As Double = connectionTable.Item(bj).size.Item(bk)
                            connectionTable.Item(bj).ListofLeft.Item(bk) = connectionTable.Item(bj).ListofLeft.Item(bl)
                            connectionTable.Item(bj).ListofRight.Item(bk) = connectionTable.Item(bj).ListofRight.Item(bl)
                            connectionTable.Item(bj).Diferrence.Item(bk) = connectionTable.Item(bj).Diferrence.Item(bl)
                            connectionTable.Item(bj).Leftitem.Item(bk) = connectionTable.Item(bj).Leftitem.Item(bl)
                            connectionTable.Item(bj).Rightitem.Item(bk) = connectionTable.Item(bj).Rightitem.Item(bl)
                            connectionTable.Item(bj).size.Item(bk) = connectionTable.Item(bj).size.Item(bl)
                            connectionTable.Item(bj).ListofLeft.Item(bl) = o
                            connectionTable.Item(bj).ListofRight.Item(bl) = s
                            connectionTable.Item(bj).Diferrence.Item(bl) = b
                            connectionTable.Item(bj).Leftitem.Item(bl) = bi
                            connectionTable.Item(bj).Rightitem.Item(bl) = k
                            connectionTable.Item(bj).size.Item(bl) = sz
                        End If
                    Next
                Next
            Next

            ' Get connections and differences of the object first generation

            Dim cintegertable As New List(Of Integer)
            For v = 0 To connectionTable.Count - 1
                cintegertable = New List(Of Integer)
                ' Finds pairings that cross a better-ranked one. sum walks the list from the end,
                ' and for each earlier index jp the test checks whether the right itemtags are
                ' ordered opposite to the left itemtags, meaning the two links would cross. A
                ' crossing sum is recorded, and setting jp to the last index ends that inner scan.
                For jo = 0 To connectionTable.Item(v).ListofRight.Count - 1 'ka
                    For jp = 0 To connectionTable.Item(v).ListofRight.Count - 1 'kh
                        Dim sum As Integer = connectionTable.Item(v).ListofRight.Count - jo - 1 'kh
                        Dim Sumleft As Integer = connectionTable.Item(v).ListofLeft.Item(jp)

                        If sum > jp And ((connectionTable.Item(v).ListofRight.Item(sum) < connectionTable.Item(v).ListofRight.Item(jp) And connectionTable.Item(v).ListofLeft.Item(sum) > connectionTable.Item(v).ListofLeft.Item(jp)) Or (connectionTable.Item(v).ListofRight.Item(sum) > connectionTable.Item(v).ListofRight.Item(jp) And connectionTable.Item(v).ListofLeft.Item(sum) < connectionTable.Item(v).ListofLeft.Item(jp))) Then
                            cintegertable.Add(sum)
                            jp = connectionTable.Item(v).ListofRight.Count - 1
                        End If
                    Next
                Next
                ' lefttable(v) keeps the pairings not recorded as crossing whose left box is not
                ' yet joined on its right. The inner loop stops as soon as po is found in
                ' cintegertable. With no crossings the inner loop never runs and nothing is
                ' copied, so the fallback below applies.
                For po = 0 To connectionTable.Item(v).ListofRight.Count - 1
                    For jo = 0 To cintegertable.Count - 1
                        If cintegertable.Item(jo) <> po And jo = cintegertable.Count - 1 And Not listoffencediagrams(connectionTable.Item(v).Leftitem.Item(po)).isconectedtotheright Then

                            lefttable.Item(v).ListofRight.Add(connectionTable.Item(v).ListofRight.Item(po))
                            lefttable.Item(v).ListofLeft.Add(connectionTable.Item(v).ListofLeft.Item(po))

                            lefttable.Item(v).Diferrence.Add(connectionTable.Item(v).Diferrence.Item(po))
                            lefttable.Item(v).Leftitem.Add(connectionTable.Item(v).Leftitem.Item(po))
                            lefttable.Item(v).Rightitem.Add(connectionTable.Item(v).Rightitem.Item(po))
                        ElseIf cintegertable.Item(jo) = po Then
                            jo = cintegertable.Count - 1
                        End If
                    Next
                Next
                ' Fallback when nothing was copied: lefttable(v) becomes the same object as
                ' connectionTable(v), so the later sort reorders both.
                If lefttable.Item(v).Rightitem.Count = 0 Then
                    lefttable.Item(v) = connectionTable.Item(v)
                End If
                ' Two pairings that share a right box (same right itemtag) form a fork of two left
                ' boxes into one. Two that share a left box form the mirror fork. Each fork
                ' becomes one seven-vertex polygon from the helpers, and the boxes involved are
                ' marked as joined.
                For jo = 0 To lefttable.Item(v).ListofRight.Count - 1 'kh
                    For jp = 0 To lefttable.Item(v).ListofRight.Count - 1 'kh
                        If lefttable.Item(v).ListofRight.Item(jo) = lefttable.Item(v).ListofRight.Item(jp) And jo > jp Then
                            ' The higher of the two left boxes (larger mid elevation) is passed
                            ' first so the helper walks the outline in order; the else branch
                            ' passes them the other way round.
                            If (listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo))).itemyposition > (listoffencediagrams(lefttable.Item(v).Leftitem.Item(jp))).itemyposition Then
                                Dim Pointfindconnectingrighpoint(6) As PointF

                                Pointfindconnectingrighpoint = FindConnectingRightPoint(listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)), listoffencediagrams(lefttable.Item(v).Leftitem.Item(jp)), listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)))
                                listOfdrawfenceobject.Add(New DrawFenceObject(Pointfindconnectingrighpoint, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).ItemName, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).MyBrush, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).MyPen, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).SoilDBId, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo))))
                                listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).isconectedtotheright = True  ' to ektelesterw stoyw eleytheras

                                listoffencediagrams(lefttable.Item(v).Leftitem.Item(jp)).isconectedtotheright = True
                                listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)).isconectedtotheleft = True ' giati eimai sthn dedomenh

                                If lefttable.Item(v).Rightitem.Item(jp) = listoffencediagrams.Count - 2 Then
                                    Dim p(2) As PointF

                                    p(0).X = listoffencediagrams(listoffencediagrams.Count - 1).PointTopLeft.X
                                    p(0).Y = listoffencediagrams(listoffencediagrams.Count - 1).PointTopLeft.Y

                                    p(1).X = listoffencediagrams(listoffencediagrams.Count - 1).PointBottomLeft.X
                                    p(1).Y = listoffencediagrams(listoffencediagrams.Count - 1).PointBottomLeft.Y
                                    p(2).X = listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)).PoinBottomRight.X
                                    p(2).Y = listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)).PoinBottomRight.Y

                                End If

                                ' Named boxes lying between the two fork boxes in the left column
                                ' are closed as triangles from the fork apex (element 2) to their
                                ' right edge, and marked as joined on the right.
                                For k = lefttable.Item(v).Leftitem.Item(jo) + 1 To lefttable.Item(v).Leftitem.Item(jp) - 1 Step 1

                                    If Not listoffencediagrams(k).ItemName Is "" Then
                                        Dim PointofcommonsItems(2) As PointF
                                        PointofcommonsItems(0) = Pointfindconnectingrighpoint(2)
                                        PointofcommonsItems(1) = listoffencediagrams(k).PoinTopRight
                                        PointofcommonsItems(2) = listoffencediagrams(k).PoinBottomRight
                                        listOfdrawfenceobject.Add(New DrawFenceObject(PointofcommonsItems, listoffencediagrams(k).ItemName, listoffencediagrams(k).MyBrush, listoffencediagrams(k).MyPen, listoffencediagrams(k).SoilDBId, listoffencediagrams(k)))
                                        listoffencediagrams(k).isconectedtotheright = True
                                    End If

                                Next
                            Else
                                Dim pointfindconnectingrightpoint2(6) As PointF
                                pointfindconnectingrightpoint2 = FindConnectingRightPoint(listoffencediagrams(lefttable.Item(v).Leftitem.Item(jp)), listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)), listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)))
                                listOfdrawfenceobject.Add(New DrawFenceObject(pointfindconnectingrightpoint2, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).ItemName, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).MyBrush, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).MyPen, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).SoilDBId, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo))))
                                listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).isconectedtotheright = True ' to ektelesterw stoyw eleytheras

                                listoffencediagrams(lefttable.Item(v).Leftitem.Item(jp)).isconectedtotheright = True
                                listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)).isconectedtotheleft = True ' giati eimai sthn dedomenh dedomenh
                                For k = lefttable.Item(v).Leftitem.Item(jp) + 1 To lefttable.Item(v).Leftitem.Item(jo) - 1 Step 1


                                    If Not listoffencediagrams(k).ItemName Is "" Then
                                        Dim PointofcommonsItems(2) As PointF
                                        PointofcommonsItems(0) = pointfindconnectingrightpoint2(2)
                                        PointofcommonsItems(1) = listoffencediagrams(k).PoinTopRight
                                        PointofcommonsItems(2) = listoffencediagrams(k).PoinBottomRight


                                        listOfdrawfenceobject.Add(New DrawFenceObject(PointofcommonsItems, listoffencediagrams(k).ItemName, listoffencediagrams(k).MyBrush, listoffencediagrams(k).MyPen, listoffencediagrams(k).SoilDBId, listoffencediagrams(k)))
                                        listoffencediagrams(k).isconectedtotheright = True
                                    End If

                                Next


                            End If
                        ElseIf lefttable.Item(v).ListofLeft.Item(jo) = lefttable.Item(v).ListofLeft.Item(jp) And jo > jp Then
                            ' Mirror fork: the lower of the two right boxes (smaller mid
                            ' elevation) goes first into FindConnectingleftPoint. Boxes lying
                            ' between them in the right column become triangles from the apex to
                            ' their left edge.
                            If listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)).itemyposition < listoffencediagrams(lefttable.Item(v).Rightitem.Item(jp)).itemyposition Then
                                Dim point2nd(6) As PointF
                                point2nd = FindConnectingleftPoint(listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)), listoffencediagrams(lefttable.Item(v).Rightitem.Item(jp)), listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)))
                                listOfdrawfenceobject.Add(New DrawFenceObject(point2nd, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).ItemName, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).MyBrush, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).MyPen, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).SoilDBId, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo))))
                                listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).isconectedtotheright = True

                                listoffencediagrams(lefttable.Item(v).Rightitem.Item(jp)).isconectedtotheleft = True
                                listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)).isconectedtotheleft = True ' telos panton eleftheras eksodo dedomenh
                                For k = lefttable.Item(v).Rightitem.Item(jp) + 1 To lefttable.Item(v).Rightitem.Item(jo) - 1 Step 1
                                    If Not listoffencediagrams(k).ItemName Is "" Then

                                        Dim PointofcommonsItems(2) As PointF
                                        PointofcommonsItems(0) = point2nd(2)
                                        PointofcommonsItems(1) = listoffencediagrams(k).PointTopLeft
                                        PointofcommonsItems(2) = listoffencediagrams(k).PointBottomLeft
                                        listOfdrawfenceobject.Add(New DrawFenceObject(PointofcommonsItems, listoffencediagrams(k).ItemName, listoffencediagrams(k).MyBrush, listoffencediagrams(k).MyPen, listoffencediagrams(k).SoilDBId, listoffencediagrams(k)))
                                        listoffencediagrams(k).isconectedtotheleft = True
                                    End If

                                Next
                            Else
                                Dim pointfindconnectingleftpoint2(6) As PointF

                                pointfindconnectingleftpoint2 = FindConnectingleftPoint(listoffencediagrams(lefttable.Item(v).Rightitem.Item(jp)), listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)), listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)))
                                listOfdrawfenceobject.Add(New DrawFenceObject(pointfindconnectingleftpoint2, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).ItemName, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).MyBrush, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).MyPen, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).SoilDBId, listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo))))

                                listoffencediagrams(lefttable.Item(v).Rightitem.Item(jo)).isconectedtotheleft = True
                                listoffencediagrams(lefttable.Item(v).Rightitem.Item(jp)).isconectedtotheleft = True
                                listoffencediagrams(lefttable.Item(v).Leftitem.Item(jo)).isconectedtotheright = True

                                For k = lefttable.Item(v).Rightitem.Item(jo) + 1 To lefttable.Item(v).Rightitem.Item(jp) - 1 Step 1
                                    If Not listoffencediagrams(k).ItemName Is "" Then

                                        Dim PointofcommonsItems(2) As PointF
                                        PointofcommonsItems(0) = pointfindconnectingleftpoint2(2)
                                        PointofcommonsItems(1) = listoffencediagrams(k).PointTopLeft
                                        PointofcommonsItems(2) = listoffencediagrams(k).PointBottomLeft
                                        listOfdrawfenceobject.Add(New DrawFenceObject(PointofcommonsItems, listoffencediagrams(k).ItemName, listoffencediagrams(k).MyBrush, listoffencediagrams(k).MyPen, listoffencediagrams(k).SoilDBId, listoffencediagrams(k)))
                                        listoffencediagrams(k).isconectedtotheleft = True
                                    End If

                                Next
                            End If
                        End If
                    Next
                Next

                ' One-to-one links: each surviving pairing whose left box is still free becomes a
                ' quadrilateral. It runs down the left box's right edge and back up the right
                ' box's left edge, and both boxes are marked as joined.
                For z10 = 0 To lefttable.Item(v).ListofRight.Count - 1
                    If Not listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).isconectedtotheright Then
                        Dim point(3) As PointF
                        point(0) = listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).PoinTopRight
                        point(1) = listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).PoinBottomRight
                        point(2) = listoffencediagrams(lefttable.Item(v).Rightitem.Item(z10)).PointBottomLeft
                        point(3) = listoffencediagrams(lefttable.Item(v).Rightitem.Item(z10)).PointTopLeft
                        If lefttable.Item(v).Rightitem.Item(z10) = listoffencediagrams.Count - 2 And Not listoffencediagrams(listoffencediagrams.Count - 1).isconectedtotheleft Then
                            Dim p2(2) As PointF
                            p2(0).X = listoffencediagrams(listoffencediagrams.Count - 1).PointTopLeft.X
                            p2(0).Y = listoffencediagrams(listoffencediagrams.Count - 1).PointTopLeft.Y

                            p2(1).X = listoffencediagrams(listoffencediagrams.Count - 1).PointBottomLeft.X
                            p2(1).Y = listoffencediagrams(listoffencediagrams.Count - 1).PointBottomLeft.Y
                            p2(2).X = listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).PoinBottomRight.X
                            p2(2).Y = listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).PoinBottomRight.Y

                        End If
                        listOfdrawfenceobject.Add(New DrawFenceObject(point, listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).ItemName, listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).MyBrush, listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).MyPen, listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).SoilDBId, listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10))))
                        listoffencediagrams(lefttable.Item(v).Leftitem.Item(z10)).isconectedtotheright = True
                        listoffencediagrams(lefttable.Item(v).Rightitem.Item(z10)).isconectedtotheleft = True
                    End If
                Next

                ' Re-sorts the surviving pairings ascending by left itemtag, so the gap filling
                ' that follows walks the links from the top of the left column downward.
                For j = 0 To lefttable.Item(v).ListofRight.Count - 1 'ka
                    For h = j To lefttable.Item(v).ListofRight.Count - 1 'kh
                        If lefttable.Item(v).ListofLeft.Item(j) > lefttable.Item(v).ListofLeft.Item(h) And Not h = j Then
                            Dim b As Integer = lefttable.Item(v).Diferrence.Item(j)
                            Dim s As Integer = lefttable.Item(v).ListofRight.Item(j)
                            Dim o As Integer = lefttable.Item(v).ListofLeft.Item(j)
                            Dim bi As Integer = lefttable.Item(v).Leftitem.Item(j)
                            Dim k As Integer = lefttable.Item(v).Rightitem.Item(j)
                            lefttable.Item(v).ListofLeft.Item(j) = lefttable.Item(v).ListofLeft.Item(h)
                            lefttable.Item(v).ListofRight.Item(j) = lefttable.Item(v).ListofRight.Item(h)
                            lefttable.Item(v).Diferrence.Item(j) = lefttable.Item(v).Diferrence.Item(h)
                            lefttable.Item(v).Leftitem.Item(j) = lefttable.Item(v).Leftitem.Item(h)
                            lefttable.Item(v).Rightitem.Item(j) = lefttable.Item(v).Rightitem.Item(h)
                            lefttable.Item(v).ListofLeft.Item(h) = o
                            lefttable.Item(v).ListofRight.Item(h) = s
                            lefttable.Item(v).Diferrence.Item(h) = b
                            lefttable.Item(v).Leftitem.Item(h) = bi
                            lefttable.Item(v).Rightitem.Item(h) = k
                        End If
                    Next
                Next

                Dim NumberOfConnections As Integer = lefttable.Item(v).ListofRight.Count

                Dim lchar2 As New List(Of Integer)
                Dim lchar3 As New List(Of Integer)
                ' lchar2 and lchar3 list the left and right box indices of consecutive links,
                ' between a start marker and an end marker, so each neighbouring pair of entries
                ' brackets one run of unmatched boxes. The start marker is the first link's list
                ' index minus its itemtag. That equals the column's first box when each earlier
                ' layer produced its own box: box 7 with itemtag 2 gives 5.
                If lefttable.Item(v).ListofRight.Count > 0 Then
                    lchar2.Add(lefttable.Item(v).Leftitem.Item(0) - lefttable.Item(v).ListofLeft.Item(0))
                    lchar3.Add(lefttable.Item(v).Rightitem.Item(0) - lefttable.Item(v).ListofRight.Item(0))
                    For ie = 0 To lefttable.Item(v).ListofRight.Count - 1
                        lchar2.Add(lefttable.Item(v).Leftitem.Item(ie))
                        lchar3.Add(lefttable.Item(v).Rightitem.Item(ie))
                    Next
                    ' Left end marker. When the last linked left box is followed by a box of the
                    ' same column, the scan moves down until the column changes and appends the
                    ' index of the first box beyond it. When the next box already belongs to
                    ' another column, the last index is repeated. When the list ends first,
                    ' nothing is appended.
                    If lchar2.Count > 0 Then
                        Dim iii As Integer = 0
                        Dim item As Integer = lchar2.Item(lchar2.Count - 1)
                        Dim tagtobechecked As Integer = listoffencediagrams(item).columnNumber
                        Dim will As Integer = 1
                        If item < listoffencediagrams.Count - 1 Then
                            If listoffencediagrams.Item(item + 1).columnNumber = tagtobechecked Then
                                will = 1
                            Else
                                will = 0
                                Dim ni As Integer = lchar2.Item(lchar2.Count - 1)
                                lchar2.Add(ni)
                            End If
                        Else
                            will = 0
                        End If
                        Do While will = 1

                            If (item + iii) < listoffencediagrams.Count - 1 Then
                                If listoffencediagrams.Item(item + iii).columnNumber <> tagtobechecked Then
                                    will = 0
                                    Dim no As Integer = lchar2.Item(lchar2.Count - 1) + iii
                                    lchar2.Add(no)
                                End If
                            Else
                                will = 0

                            End If
                            iii = iii + 1
                        Loop
                        iii = 0
                        will = 1
                        ' Right end marker. It scans the same way, but it also stops at the very
                        ' last box of the whole list and appends that index. It repeats the last
                        ' linked index when the next box already starts another column.
                        item = lchar3.Item(lchar3.Count - 1)
                        tagtobechecked = listoffencediagrams(item).columnNumber
                        If item + 1 < listoffencediagrams.Count - 1 Then
                            If listoffencediagrams.Item(item + 1).columnNumber <> tagtobechecked Or item + 1 = listoffencediagrams.Count - 1 Then
                                will = 0
                                Dim ni As Integer = lchar3.Item(lchar3.Count - 1)
                                lchar3.Add(ni)
                            Else
                                will = 1
                            End If
                        Else
                            will = 1
                        End If
                        Do While will = 1

                            If (item + iii) <= listoffencediagrams.Count - 1 Then
                                If listoffencediagrams.Item(item + iii).columnNumber <> tagtobechecked Or item + iii = listoffencediagrams.Count - 1 Then
                                    will = 0
                                    Dim no As Integer = item + iii
                                    lchar3.Add(no)
                                End If
                            Else
                                will = 0
                                Dim no As Integer = item + iii
                                lchar3.Add(no)

                            End If

                            iii = iii + 1
                        Loop
                    End If

                    ' Walks each interior bracket, from entry el-1 to entry el, and fills the
                    ' unmatched boxes inside it according to how the indices advance. If one side
                    ' jumps while the other steps by one or stays, that side's free boxes become
                    ' triangles pinched to a corner of the opposite anchor box. A jump on both
                    ' sides uses the stretched construction. The bracket after the last link is
                    ' handled after the loop.
                    For el = 0 To lchar2.Count - 1
                        Dim checksum As Integer = 1
                        If el > 0 And el < lchar2.Count - 1 Then
                            If lchar2.Item(el) > lchar2.Item(el - 1) And lchar3.Item(el) = lchar3.Item(el - 1) + 1 Then
                                For mp = lchar2.Item(el - 1) To lchar2.Item(el) Step 1

                                    If Not listoffencediagrams(mp).isconectedtotheright Then
                                        Dim point2(2) As PointF
                                        point2(0) = listoffencediagrams(mp).PoinTopRight
                                        point2(1) = listoffencediagrams(mp).PoinBottomRight
                                        point2(2) = listoffencediagrams(lchar3.Item(el)).PointTopLeft
                                        listOfdrawfenceobject.Add(New DrawFenceObject(point2, listoffencediagrams(mp).ItemName, listoffencediagrams(mp).MyBrush, listoffencediagrams(mp).MyPen, listoffencediagrams(mp).SoilDBId, listoffencediagrams(mp)))
                                        listoffencediagrams(mp).isconectedtotheright = True
                                    End If

                                Next
                            ElseIf lchar2.Item(el) = lchar2.Item(el - 1) + 1 And lchar3.Item(el) > lchar3.Item(el - 1) Then
                                For mp = lchar3.Item(el - 1) To lchar3.Item(el) Step 1

                                    If Not listoffencediagrams(mp).isconectedtotheleft Then
                                        Dim point2(2) As PointF
                                        point2(0) = listoffencediagrams(mp).PointTopLeft
                                        point2(1) = listoffencediagrams(mp).PointBottomLeft
                                        point2(2) = listoffencediagrams(lchar2.Item(el)).PoinTopRight
                                        listOfdrawfenceobject.Add(New DrawFenceObject(point2, listoffencediagrams(mp).ItemName, listoffencediagrams(mp).MyBrush, listoffencediagrams(mp).MyPen, listoffencediagrams(mp).SoilDBId, listoffencediagrams(mp)))
                                        listoffencediagrams(mp).isconectedtotheleft = True
                                    End If

                                Next
                            ElseIf lchar2.Item(el) > lchar2.Item(el - 1) And lchar3.Item(el) = lchar3.Item(el - 1) Then
                                For mp = lchar2.Item(el - 1) To lchar2.Item(el) - 1 Step 1

                                    If Not listoffencediagrams(mp).isconectedtotheright Then
                                        Dim point2(2) As PointF
                                        point2(0) = listoffencediagrams(mp).PointTopLeft
                                        point2(1) = listoffencediagrams(mp).PointBottomLeft
                                        point2(2) = listoffencediagrams(lchar3.Item(el)).PoinTopRight
                                        listOfdrawfenceobject.Add(New DrawFenceObject(point2, listoffencediagrams(mp).ItemName, listoffencediagrams(mp).MyBrush, listoffencediagrams(mp).MyPen, listoffencediagrams(mp).SoilDBId, listoffencediagrams(mp)))
                                        listoffencediagrams(mp).isconectedtotheright = True
                                    End If

                                Next

                            ElseIf lchar2.Item(el) = lchar2.Item(el - 1) And lchar3.Item(el) > lchar3.Item(el - 1) Then
                                For mp = lchar3.Item(el - 1) To lchar3.Item(el) - 1 Step 1

                                    If Not listoffencediagrams(mp).isconectedtotheleft Then
                                        Dim point2(2) As PointF
                                        point2(0) = listoffencediagrams(mp).PointTopLeft
                                        point2(1) = listoffencediagrams(mp).PointBottomLeft
                                        point2(2) = listoffencediagrams(lchar2.Item(el)).PoinTopRight
                                        listOfdrawfenceobject.Add(New DrawFenceObject(point2, listoffencediagrams(mp).ItemName, listoffencediagrams(mp).MyBrush, listoffencediagrams(mp).MyPen, listoffencediagrams(mp).SoilDBId, listoffencediagrams(mp)))
                                        listoffencediagrams(mp).isconectedtotheleft = True
                                    End If

                                Next
                            ElseIf lchar2.Item(el) > lchar2.Item(el - 1) And lchar3.Item(el) > lchar3.Item(el - 1) Then 'contingence for overlaps with two boxes from the right side connected to a box on the left

                                ' Both sides have free boxes. md/bd is the line from the current
                                ' left anchor's top-right to the current right anchor's top-left.
                                ' msiagona/bsiagona joins the tops of the first boxes after the
                                ' previous anchors, and the free left boxes are squeezed between
                                ' the two lines. When the previous left anchor has itemtag 0 and
                                ' is still free, the upper line comes from the anchors themselves
                                ' and checksum 0 includes that box.
                                Dim pt1x As Double = listoffencediagrams(lchar2.Item(el)).PoinTopRight.X
                                Dim pt2x As Double = listoffencediagrams(lchar3.Item(el)).PointTopLeft.X
                                Dim pt1y As Double = listoffencediagrams(lchar2.Item(el)).PoinTopRight.Y
                                Dim pt2y As Double = listoffencediagrams(lchar3.Item(el)).PointTopLeft.Y


                                Dim pt3x As Double = listoffencediagrams(lchar2.Item(el - 1) + 1).PoinTopRight.X
                                Dim pt4x As Double = listoffencediagrams(lchar3.Item(el - 1) + 1).PointTopLeft.X
                                Dim pt3y As Double = listoffencediagrams(lchar2.Item(el - 1) + 1).PoinTopRight.Y
                                Dim pt4y As Double = listoffencediagrams(lchar3.Item(el - 1) + 1).PointTopLeft.Y

                                If listoffencediagrams(lchar2.Item(el - 1)).itemtag = 0 AndAlso Not listoffencediagrams(lchar2.Item(el - 1)).isconectedtotheright Then
                                    pt3x = listoffencediagrams(lchar2.Item(el - 1)).PoinTopRight.X
                                    pt4x = listoffencediagrams(lchar3.Item(el - 1)).PointTopLeft.X
                                    pt3y = listoffencediagrams(lchar2.Item(el - 1)).PoinTopRight.Y
                                    pt4y = listoffencediagrams(lchar3.Item(el - 1)).PointTopLeft.Y
                                    checksum = 0
                                End If

                                Dim md As Double = (pt1y - pt2y) / (pt1x - pt2x)
                                Dim bd As Double = pt1y - md * pt1x
                                Dim msiagona As Double = (pt4y - pt3y) / (pt4x - pt3x)
                                Dim bsiagona As Double = pt4y - msiagona * pt4x
                                Dim deltay As Double = (pt3y - pt1y)
                                Dim toadd As New List(Of PointF)
                                Dim dengwto As New PointF()
                                Dim finale As New List(Of PointF)
                                Dim toaddup As New List(Of PointF)
                                ' Each free left box becomes a quadrilateral whose far edge is
                                ' moved toward the right column by the top and bottom length
                                ' percentages. The first box's top lies on the upper line and the
                                ' last box's bottom on the lower line. Other edges map linearly
                                ' from the span pt3y to pt1y onto the two lines. Example: pt3y 10,
                                ' pt1y 0, lines at 8 and 2 at that x: an edge at 4 lands at 8 -
                                ' (2-8)/10*(4-10) = 4.4.
                                For jo = lchar2.Item(el - 1) To lchar2.Item(el) - 1 'ka
                                    If Not listoffencediagrams(jo).isconectedtotheright Then
                                        Dim pointtoconectadd(3) As PointF
                                        pointtoconectadd(2) = listoffencediagrams(jo).PoinBottomRight
                                        pointtoconectadd(0) = listoffencediagrams(jo).PoinTopRight
                                        pointtoconectadd(1) = listoffencediagrams(jo).PoinBottomRight
                                        pointtoconectadd(3) = listoffencediagrams(jo).PoinTopRight
                                        pointtoconectadd(2).X = pointtoconectadd(2).X + ((FenceDiagrambottomlength * (listoffencediagrams(lchar3.Item(el)).PointTopLeft.X - pointtoconectadd(2).X)) / 100)
                                        pointtoconectadd(3).X = pointtoconectadd(3).X + ((FenceDiagramtoplength * ((listoffencediagrams(lchar3.Item(el)).PointTopLeft.X) - pointtoconectadd(3).X)) / 100)
                                        If jo = lchar2.Item(el - 1) + checksum Then
                                            pointtoconectadd(3).Y = msiagona * pointtoconectadd(3).X + bsiagona
                                        End If
                                        If jo = lchar2.Item(el) - 1 Then
                                            pointtoconectadd(2).Y = md * pointtoconectadd(2).X + bd
                                        End If
                                        If Not jo = lchar2.Item(el - 1) + checksum Then
                                            pointtoconectadd(3).Y = (msiagona * pointtoconectadd(3).X + bsiagona) - ((((md * pointtoconectadd(3).X + bd) - (msiagona * pointtoconectadd(3).X + bsiagona)) / deltay) * (pointtoconectadd(3).Y - pt3y))
                                        End If
                                        If Not jo = lchar2.Item(el) - 1 Then
                                            pointtoconectadd(2).Y = (md * pointtoconectadd(2).X + bd) + (((md * pointtoconectadd(2).X + bd) - (msiagona * pointtoconectadd(2).X + bsiagona)) / deltay) * ((pt1y) - pointtoconectadd(2).Y)
                                        End If
                                        ' toadd collects the moved top and bottom corners of each
                                        ' left box in order. This chain is what the free right
                                        ' boxes are fitted against.
                                        dengwto.X = pointtoconectadd(3).X
                                        dengwto.Y = pointtoconectadd(3).Y
                                        toadd.Add(dengwto)
                                        dengwto.X = pointtoconectadd(2).X
                                        dengwto.Y = pointtoconectadd(2).Y
                                        toadd.Add(dengwto)
                                        finale.Add(toadd.Item(toadd.Count - 2))
                                        finale.Add(toadd.Item(toadd.Count - 1))
                                        listOfdrawfenceobject.Add(New DrawFenceObject(pointtoconectadd, listoffencediagrams(jo).ItemName, listoffencediagrams(jo).MyBrush, listoffencediagrams(jo).MyPen, listoffencediagrams(jo).SoilDBId, listoffencediagrams(jo)))
                                        listoffencediagrams(jo).isconectedtotheright = True
                                    End If
                                Next
                                ' toaddup refers to the same list as toadd, so the sorting below
                                ' reorders toadd as well.
                                toaddup = toadd
                                Dim mynewpoint3 As New PointF()
                                Dim integer12 As New List(Of Integer)
                                integer12.Add(0)
                                integer12.Add(0)
                                ' Each free right box becomes a polygon whose left side follows
                                ' the chain of moved left corners. If the chain is vertical, with
                                ' equal first and last x, the box's edges are mapped between the
                                ' two guide lines at that x. Otherwise the places where its scaled
                                ' top and bottom meet the chain are found, and the chain points
                                ' between them become extra vertices.
                                For jk = lchar3.Item(el - 1) To lchar3.Item(el) - 1 Step 1

                                    integer12.Item(0) = 0
                                    integer12.Item(1) = 0

                                    If Not listoffencediagrams(jk).isconectedtotheleft Then

                                        Dim p1start As New PointF
                                        p1start.X = 0.01
                                        Dim listofPointF As New List(Of PointF)
                                        Dim mypoint3(3) As PointF
                                        mypoint3(0) = listoffencediagrams(jk).PointTopLeft
                                        mypoint3(1) = listoffencediagrams(jk).PointBottomLeft
                                        mypoint3(2) = listoffencediagrams(jk).PointBottomLeft
                                        mypoint3(3) = listoffencediagrams(jk).PointTopLeft

                                        If toaddup.Item(0).X = toaddup.Item(toaddup.Count - 1).X Then       ' if the object has the same left hight with the object above it
                                            Dim xpoint As Double = toaddup.Item(0).X
                                            Dim p2eFypsiloni As Double = toaddup.Item(0).X * md + bd
                                            Dim p2eMpoymaki As Double = toaddup.Item(0).X * msiagona + bsiagona
                                            Dim p3eFypsiloni As Double = mypoint3(2).X * md + bd
                                            Dim p3eMpoymaki As Double = mypoint3(2).X * msiagona + bsiagona
                                            If pt1y = pt2y Then
                                                p2eFypsiloni = pt1y
                                                p3eFypsiloni = pt1y
                                            End If
                                            If pt3y = pt4y Then
                                                p2eMpoymaki = pt3y
                                                p3eMpoymaki = pt3y
                                            End If
                                            mypoint3(2).Y = p2eFypsiloni - ((p2eFypsiloni - p2eMpoymaki) * (p3eFypsiloni - mypoint3(2).Y)) / (p3eFypsiloni - p3eMpoymaki)
                                            mypoint3(2).X = xpoint
                                            mypoint3(3).Y = p2eFypsiloni - ((p2eFypsiloni - p2eMpoymaki) * (p3eFypsiloni - mypoint3(3).Y)) / (p3eFypsiloni - p3eMpoymaki)
                                            mypoint3(3).X = xpoint
                                            listOfdrawfenceobject.Add(New DrawFenceObject(mypoint3, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                            listoffencediagrams(jk).isconectedtotheleft = True
                                        Else
                                            Dim pp3 As Double = -999
                                            ' Exchange pass that orders the chain by descending y,
                                            ' so it runs from top to bottom. pp3 records the x of
                                            ' the point settled at position h after each pass and
                                            ' blocks later swaps with points at that x.
                                            For h = 0 To toaddup.Count - 1
                                                For jh = h + 1 To toaddup.Count - 1
                                                    If toaddup.Item(h).Y < toaddup.Item(jh).Y And toaddup.Item(jh).X <> pp3 Then
                                                        Dim pbuffer As PointF
                                                        pbuffer = toaddup.Item(h)
                                                        toaddup.Item(h) = toaddup.Item(jh)
                                                        toaddup.Item(jh) = pbuffer
                                                    End If
                                                    If jh = toaddup.Count - 1 Then
                                                        pp3 = toaddup.Item(h).X
                                                    End If

                                                Next
                                            Next
                                            toadd = toaddup
                                            For h = 1 To toaddup.Count - 1
                                                If toaddup.Item(h).Y <> toaddup.Item(h - 1).Y Then
                                                    Dim x1true As Double = 0
                                                    Dim x2true As Double = 0
                                                    If toaddup.Item(h).X = toaddup.Item(h - 1).X Then
                                                        Dim xpoint As Double = toaddup.Item(h).X
                                                        Dim p2eFypsiloni As Double = md * mypoint3(h).X + bd
                                                        Dim p2eMpoymaki As Double = msiagona * mypoint3(h).X + bsiagona
                                                        Dim p3eFypsiloni As Double = md * mypoint3(3).X + bd
                                                        Dim p3eMpoymaki As Double = msiagona * mypoint3(2).X + bsiagona
                                                        If pt1y = pt2y Then
                                                            p2eFypsiloni = pt1y
                                                            p3eFypsiloni = pt1y
                                                        End If
                                                        If pt3y = pt4y Then
                                                            p2eMpoymaki = pt3y
                                                            p3eMpoymaki = pt3y
                                                        End If
                                                        mypoint3(2).Y = p2eFypsiloni - ((p2eFypsiloni - p2eMpoymaki) * (p3eFypsiloni - mypoint3(2).Y)) / (p3eFypsiloni - p3eMpoymaki)
                                                        mypoint3(2).X = xpoint
                                                        mypoint3(3).Y = p2eFypsiloni - ((p2eFypsiloni - p2eMpoymaki) * (p3eFypsiloni - mypoint3(3).Y)) / (p3eFypsiloni - p3eMpoymaki)
                                                        mypoint3(3).X = xpoint
                                                        listOfdrawfenceobject.Add(New DrawFenceObject(mypoint3, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                                        listoffencediagrams(jk).isconectedtotheleft = True
                                                    Else
                                                        Dim p1pano As Double = ((toaddup.Item(0).X) * md + bd)
                                                        Dim p1kato As Double = ((toaddup.Item(0).X) * msiagona + bsiagona)
                                                        Dim p2pano As Double = ((mypoint3(2).X) * md + bd)
                                                        Dim p2kato As Double = ((mypoint3(3).X) * msiagona + bsiagona)
                                                        Dim m3 As Double = (toaddup.Item(h).Y - toaddup.Item(h - 1).Y) / (toaddup.Item(h).X - toaddup.Item(h - 1).X)
                                                        Dim b3 As Double = toaddup.Item(h).Y - (m3 * toaddup.Item(h).X)
                                                        ' x1true and x2true hold elevations, compared
                                                        ' against the chain's y values. They are the box's
                                                        ' bottom and top mapped between the guide lines, and
                                                        ' each chain segment they fall within sets where the
                                                        ' box edges meet the chain.
                                                        Dim restlinedistances As Double = (p1kato - p1pano) / (p2kato - p2pano) * (p2kato - mypoint3(1).Y)
                                                        x1true = p1kato - restlinedistances
                                                        Dim restlinedistances2 As Double = (p1kato - p1pano) / (p2kato - p2pano) * (p2kato - mypoint3(0).Y)
                                                        x2true = p1kato - restlinedistances2
                                                        Dim TruePointx2pano As Double = (x1true - b3) / m3
                                                        Dim TruePointx2kato As Double = (x2true - b3) / m3
                                                        If toaddup.Item(h - 1).Y >= x1true And toaddup.Item(h).Y <= x1true Then
                                                            Dim m4 As Double = (toaddup.Item(h).Y - toaddup.Item(h - 1).Y) / (toaddup.Item(h).X - toaddup.Item(h - 1).X)
                                                            Dim b4 As Double = toaddup.Item(h).Y - m4 * toaddup.Item(h).X
                                                            mypoint3(2).Y = x1true
                                                            mypoint3(2).X = (x1true - b4) / m4
                                                            Dim mynewpoint31 As New PointF()
                                                            mynewpoint31.X = mypoint3(2).X
                                                            mynewpoint31.Y = mypoint3(2).Y
                                                            If x1true > x2true Then
                                                                integer12.Item(0) = h
                                                            ElseIf x1true < x2true Then
                                                                integer12.Item(1) = h - 1
                                                            End If
                                                        End If
                                                        If toaddup.Item(h - 1).Y >= x2true And toaddup.Item(h).Y <= x2true Then
                                                            Dim m4 As Double = (toaddup.Item(h).Y - toaddup.Item(h - 1).Y) / (toaddup.Item(h).X - toaddup.Item(h - 1).X)
                                                            Dim b4 As Double = toaddup.Item(h).Y - m4 * toaddup.Item(h).X
                                                            mypoint3(3).Y = x2true
                                                            mypoint3(3).X = (x2true - b4) / m4
                                                            Dim mynewpoint32 As New PointF()
                                                            mynewpoint32.X = mypoint3(3).X
                                                            mynewpoint32.Y = mypoint3(3).Y
                                                            If x1true > x2true Then
                                                                integer12.Item(1) = h - 1
                                                            ElseIf x1true < x2true Then
                                                                integer12.Item(0) = h

                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            ' The first free right box takes its top from the
                                            ' first chain point, and the last one takes its bottom
                                            ' from the last chain point, so the run closes on the
                                            ' chain. A box further down takes its top from the
                                            ' previous box's bottom, kept in mynewpoint3.
                                            If jk = lchar3.Item(el - 1) + checksum Then
                                                mypoint3(3).X = toaddup.Item(0).X
                                                mypoint3(3).Y = toaddup.Item(0).Y
                                                For jh = 1 To toaddup.Count - 1
                                                    If mypoint3(3).Y >= toaddup.Item(jh).Y And mypoint3(3).Y <= toaddup.Item(jh - 1).Y Then
                                                        integer12.Item(0) = jh
                                                    End If
                                                Next
                                            End If
                                            If jk = lchar3.Item(el) - 1 Then
                                                mypoint3(2).X = toaddup.Item(toaddup.Count - 1).X
                                                mypoint3(2).Y = toaddup.Item(toaddup.Count - 1).Y
                                                For jh = 1 To toaddup.Count - 1
                                                    If mypoint3(2).Y >= toaddup.Item(jh).Y And mypoint3(2).Y <= toaddup.Item(jh - 1).Y Then
                                                        integer12.Item(1) = jh - 1
                                                    End If
                                                Next
                                            End If
                                            If jk > lchar3.Item(el - 1) + 1 Then
                                                mypoint3(3) = mynewpoint3
                                                For jh = 1 To toaddup.Count - 1
                                                    If mypoint3(3).Y >= toaddup.Item(jh).Y And mypoint3(3).Y <= toaddup.Item(jh - 1).Y Then
                                                        integer12.Item(0) = jh
                                                    End If
                                                Next
                                            End If
                                            ' integer12 holds the chain positions just inside the
                                            ' box's top and bottom. When the upper bound is set,
                                            ' the chain points between them are added in reverse
                                            ' order after the corners, so the polygon returns up
                                            ' along the chain.
                                            If integer12.Item(1) > 0 Then
                                                If integer12.Item(0) > integer12.Item(1) Then
                                                    Dim iberi As Integer = integer12.Item(1)
                                                    integer12.Item(1) = integer12.Item(0)
                                                    integer12.Item(0) = iberi
                                                End If
                                                For jk1 = integer12.Item(0) To integer12.Item(1)
                                                    Dim inio As Integer = integer12.Item(1) + integer12.Item(0)
                                                    listofPointF.Add(toaddup.Item(inio - jk1))
                                                Next
                                            End If
                                            If listofPointF.Count > 0 Then
                                                ' Polygon order: moved top, the box's own top-left
                                                ' and bottom-left, moved bottom, then the chain
                                                ' points. stablix has four more slots than
                                                ' listofPointF, one for each corner.
                                                Dim stablix(listofPointF.Count + 3) As PointF
                                                stablix(0) = mypoint3(3)
                                                stablix(1) = listoffencediagrams(jk).PointTopLeft
                                                stablix(2) = listoffencediagrams(jk).PointBottomLeft
                                                stablix(3) = mypoint3(2)
                                                If listofPointF.Count > 0 Then
                                                    For jk1 = 0 To listofPointF.Count - 1
                                                        stablix(jk1 + 4).X = listofPointF.Item(jk1).X
                                                        stablix(jk1 + 4).Y = listofPointF.Item(jk1).Y
                                                    Next
                                                End If

                                                listOfdrawfenceobject.Add(New DrawFenceObject(stablix, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                            Else
                                                listOfdrawfenceobject.Add(New DrawFenceObject(mypoint3, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                            End If
                                            mynewpoint3.X = mypoint3(2).X
                                            mynewpoint3.Y = mypoint3(2).Y
                                            listoffencediagrams(jk).isconectedtotheleft = True
                                        End If
                                    End If

                                Next
                            End If
                        End If
                    Next
                    ' Bracket after the last link. m1/b1 joins the tops of the boxes just below
                    ' the last link on each side, clamped to the list, and m2/b2 joins the bottoms
                    ' of the boxes just above the end markers. The free boxes below the last link
                    ' are closed against these two lines.
                    Dim w = listoffencediagrams.Count - 1
                    Dim x1 As Integer = listoffencediagrams.Item(System.Math.Min(lchar2.Item(lchar2.Count - 1 - 1) + 1, w)).PoinTopRight.X
                    Dim x2 As Integer = listoffencediagrams.Item(System.Math.Min(lchar3.Item(lchar3.Count - 1 - 1) + 1, w)).PointTopLeft.X
                    Dim y1 As Integer = listoffencediagrams.Item(System.Math.Min(lchar2.Item(lchar2.Count - 1 - 1) + 1, w)).PoinTopRight.Y
                    Dim y2 As Integer = listoffencediagrams.Item(System.Math.Min(lchar3.Item(lchar3.Count - 1 - 1) + 1, w)).PointTopLeft.Y

                    Dim m1 As Double = (y1 - y2) / (x1 - x2)
                    Dim b1 As Double = y2 - m1 * x2

                    Dim x3 As Integer = listoffencediagrams.Item(lchar2.Item(lchar2.Count - 1) - 1).PoinBottomRight.X
                    Dim x4 As Integer = listoffencediagrams.Item(lchar3.Item(lchar3.Count - 1) - 1).PointBottomLeft.X
                    Dim y3 As Integer = listoffencediagrams.Item(lchar2.Item(lchar2.Count - 1) - 1).PoinBottomRight.Y
                    Dim y4 As Integer = listoffencediagrams.Item(lchar3.Item(lchar3.Count - 1) - 1).PointBottomLeft.Y
                    Dim m2 As Double = (y3 - y4) / (x3 - x4)
                    Dim b2 As Double = y4 - m2 * x4
                    Dim deltax As Double = ((x2 - x1) / 2)
                    Dim lendif As Double = ((x2 - x1) / 2)
                    ' The left side has no free boxes (its end marker repeats the last linked box)
                    ' while the right side has some. Each free right box becomes a triangle from
                    ' its left edge to the bottom-right of that linked left box.
                    If lchar2.Item(lchar2.Count - 1 - 1) = lchar2.Item(lchar2.Count - 1) And lchar3.Item(lchar3.Count - 1) > lchar3.Item(lchar3.Count - 1 - 1) Then
                        For jk = lchar3.Item(lchar3.Count - 1 - 1) To lchar3.Item(lchar3.Count - 1) - 1
                            If Not listoffencediagrams(jk).isconectedtotheleft Then

                                Dim mypoint3(2) As PointF
                                mypoint3(0) = listoffencediagrams(jk).PointTopLeft
                                mypoint3(1) = listoffencediagrams(jk).PointBottomLeft
                                mypoint3(2) = listoffencediagrams(lchar2.Item(lchar2.Count - 1)).PoinBottomRight
                                listOfdrawfenceobject.Add(New DrawFenceObject(mypoint3, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                listoffencediagrams(jk).isconectedtotheleft = True
                            End If

                        Next
                    ElseIf lchar3.Item(lchar3.Count - 1 - 1) = lchar3.Item(lchar3.Count - 1) And lchar2.Item(lchar2.Count - 1) > lchar2.Item(lchar2.Count - 1 - 1) Then
                        For jk = lchar2.Item(lchar2.Count - 1 - 1) To lchar2.Item(lchar2.Count - 1) - 1
                            If Not listoffencediagrams(jk).isconectedtotheright Then

                                Dim mypoint3(2) As PointF
                                mypoint3(0) = listoffencediagrams(jk).PoinTopRight
                                mypoint3(1) = listoffencediagrams(jk).PoinBottomRight
                                mypoint3(2) = listoffencediagrams(lchar3.Item(lchar3.Count - 1)).PointBottomLeft
                                listOfdrawfenceobject.Add(New DrawFenceObject(mypoint3, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                listoffencediagrams(jk).isconectedtotheright = True
                            End If

                        Next
                    ElseIf Not (lchar3.Item(lchar3.Count - 1 - 1) = lchar3.Item(lchar3.Count - 1) And lchar2.Item(lchar2.Count - 1 - 1) = lchar2.Item(lchar2.Count - 1)) Then
                        ' Both sides have free boxes below the last link. Left boxes are stretched
                        ' toward the right column by the top and bottom length percentages, so an
                        ' edge at x 100 with the column at x 200 and a bottom length of 25 moves
                        ' to 125. The moved corners go into listp and listpb for the right boxes.
                        If lchar2.Item(lchar2.Count - 1) > lchar2.Item(lchar2.Count - 1 - 1) And lchar3.Item(lchar3.Count - 1) > lchar3.Item(lchar3.Count - 1 - 1) Then
                            Dim listp As New List(Of PointF)
                            Dim listpb As New List(Of PointF)
                            Dim pbuffer As New PointF()
                            For jk = lchar2.Item(lchar2.Count - 1 - 1) To lchar2.Item(lchar2.Count - 1) - 1
                                If Not listoffencediagrams(jk).isconectedtotheright Then
                                    Dim pointtoconectadd(3) As PointF
                                    pointtoconectadd(0) = listoffencediagrams(jk).PoinTopRight
                                    pointtoconectadd(1) = listoffencediagrams(jk).PoinBottomRight
                                    pointtoconectadd(2) = listoffencediagrams(jk).PoinBottomRight
                                    pointtoconectadd(3) = listoffencediagrams(jk).PoinTopRight
                                    pointtoconectadd(2).X = pointtoconectadd(2).X + ((FenceDiagrambottomlength * (listoffencediagrams(lchar3.Item(lchar3.Count - 1 - 1)).PointTopLeft.X - pointtoconectadd(2).X)) / 100)
                                    pointtoconectadd(3).X = pointtoconectadd(3).X + ((FenceDiagramtoplength * ((listoffencediagrams(lchar3.Item(lchar3.Count - 1 - 1)).PointTopLeft.X) - pointtoconectadd(3).X)) / 100)
                                    Dim ytestp1 As Double = listoffencediagrams.Item(lchar2.Item(lchar2.Count - 2) + 1).PoinTopRight.Y
                                    Dim ytestp2 As Double = listoffencediagrams.Item(lchar2.Item(lchar2.Count - 1) - 1).PoinBottomRight.Y
                                    Dim pp3 As Double = m2 * pointtoconectadd(3).X + b2
                                    Dim p2 As Double = m1 * pointtoconectadd(3).X + b1
                                    Dim p4 As Double = m2 * pointtoconectadd(2).X + b2
                                    Dim p1 As Double = m1 * pointtoconectadd(2).X + b1

                                    If jk = lchar2.Item(lchar2.Count - 1) - 1 Then
                                        pointtoconectadd(2).Y = m2 * pointtoconectadd(2).X + b2
                                    End If
                                    If Not jk = lchar2.Item(lchar2.Count - 1) Then
                                        ' Maps an edge linearly from the span ytestp1 to ytestp2
                                        ' onto the m1 and m2 lines at its new x. With ytestp1 6,
                                        ' ytestp2 0 and lines at 5 and -1, an edge at 3 lands at 5
                                        ' - (6/6)*(6-3) = 2, an edge at 6 stays on the m1 line and
                                        ' one at 0 reaches the m2 line.
                                        pointtoconectadd(3).Y = m1 * pointtoconectadd(3).X + b1 - ((((p2) - (pp3)) / (ytestp1 - ytestp2)) * (ytestp1 - pointtoconectadd(3).Y))
                                    End If
                                    If Not jk = lchar2.Item(lchar2.Count - 1) - 1 Then
                                        pointtoconectadd(2).Y = m1 * pointtoconectadd(2).X + b1 - ((((p1) - (p4)) / (ytestp1 - ytestp2)) * (ytestp1 - pointtoconectadd(2).Y))
                                    End If
                                    If jk = lchar2.Item(lchar2.Count - 2) + 1 Then
                                        pointtoconectadd(3).Y = m1 * pointtoconectadd(3).X + b1
                                    End If
                                    pbuffer.X = pointtoconectadd(3).X
                                    pbuffer.Y = pointtoconectadd(3).Y
                                    listp.Add(pbuffer)
                                    pbuffer.X = pointtoconectadd(2).X
                                    pbuffer.Y = pointtoconectadd(2).Y

                                    listp.Add(pbuffer)
                                    listpb.Add(listp.Item(listp.Count - 2))
                                    listpb.Add(listp.Item(listp.Count - 1))

                                    listOfdrawfenceobject.Add(New DrawFenceObject(pointtoconectadd, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                    listoffencediagrams(jk).isconectedtotheright = True
                                End If

                            Next
                            Dim pbuffer2 As New PointF()
                            Dim integerholder As Boolean = False
                            ' Right boxes below the last link. A vertical chain maps each box
                            ' between the m1 line and the chain's last point, using the
                            ' bottom-left of the box above the end marker. Otherwise the chain is
                            ' sorted top-down and each box edge is moved to where its mapped
                            ' elevation meets a chain segment. A later box starts where the
                            ' previous one ended (pbuffer2).
                            For jk = lchar3.Item(lchar3.Count - 1 - 1) To lchar3.Item(lchar3.Count - 1) - 1
                                If Not listoffencediagrams(jk).isconectedtotheleft Then

                                    Dim mypoint3(3) As PointF

                                    mypoint3(0) = listoffencediagrams(jk).PointTopLeft
                                    mypoint3(1) = listoffencediagrams(jk).PointBottomLeft
                                    mypoint3(2) = listoffencediagrams(jk).PointBottomLeft
                                    mypoint3(3) = listoffencediagrams(jk).PointTopLeft

                                    If listp.Item(0).X = listp.Item(listp.Count - 1).X Then
                                        Dim xpoint As Double = listp.Item(0).X
                                        Dim p2eFypsiloni As Double = m1 * listp.Item(0).X + b1
                                        Dim p2eMpoymaki As Double = listp.Item(listp.Count - 1).Y
                                        Dim p3eFypsiloni As Double = m1 * mypoint3(2).X + b1
                                        Dim YBottomLeft As Double = listoffencediagrams(lchar3.Item(lchar3.Count - 1) - 1).PointBottomLeft.Y
                                        mypoint3(2).Y = p2eFypsiloni - ((p2eFypsiloni - p2eMpoymaki) * (p3eFypsiloni - mypoint3(2).Y)) / (p3eFypsiloni - YBottomLeft)
                                        mypoint3(2).X = xpoint
                                        mypoint3(3).Y = p2eFypsiloni - ((p2eFypsiloni - p2eMpoymaki) * (p3eFypsiloni - mypoint3(3).Y)) / (p3eFypsiloni - YBottomLeft)
                                        mypoint3(3).X = xpoint

                                        listOfdrawfenceobject.Add(New DrawFenceObject(mypoint3, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                        listoffencediagrams(jk).isconectedtotheleft = True
                                    Else
                                        Dim pp3 As Double = 0
                                        Dim listofPointF As New List(Of PointF)
                                        For h = 0 To listp.Count - 1
                                            For jh = h + 1 To listp.Count - 1
                                                If listp.Item(h).Y < listp.Item(jh).Y And listp.Item(jh).X <> pp3 Then
                                                    Dim pbuffer3 As PointF
                                                    pbuffer3 = listp.Item(h)
                                                    listp.Item(h) = listp.Item(jh)
                                                    listp.Item(jh) = pbuffer3
                                                End If
                                                If jh = listp.Count - 1 Then
                                                    pp3 = listp.Item(h).X
                                                End If
                                            Next
                                        Next
                                        Dim y2pano As Double = listoffencediagrams(lchar3.Item(lchar2.Count - 2)).PoinTopRight.Y
                                        Dim y2kato As Double = listoffencediagrams(lchar3.Item(lchar2.Count - 1) - 1).PoinBottomRight.Y
                                        For h = 1 To listp.Count - 1
                                            If listp.Item(h).Y <> listp.Item(h - 1).Y Then
                                                Dim x1true As Double = 0
                                                Dim x2true As Double = 0
                                                Dim TruePointx1 As Double = 0
                                                Dim TruePointx2 As Double = 0
                                                If listp.Item(h).X = listp.Item(h - 1).X Then
                                                    Dim x3True As Double = (m1 * mypoint3(3).X + b1) - mypoint3(3).Y
                                                    Dim x4True As Double = (m1 * mypoint3(2).X + b1) - mypoint3(2).Y
                                                    Dim ypano As Double = listp.Item(0).Y
                                                    Dim ykato As Double = listp.Item(listp.Count - 1).Y
                                                    Dim YpanoP3 As Double = (m1 * mypoint3(3).X + b1) - ((y2kato - (m1 * mypoint3(3).X + b1)) / (y2pano - y2kato) * (mypoint3(3).Y - y2pano))
                                                    Dim YkatoP2 As Double = m1 * mypoint3(2).X + b1
                                                    Dim YkatoP3 As Double = (m1 * mypoint3(2).X + b1) - ((y2kato - (m1 * mypoint3(2).X + b1)) / (y2pano - y2kato) * (mypoint3(2).Y - y2pano))
                                                    x1true = ypano - (ypano - ykato) * x4True / (YpanoP3 - YkatoP3)
                                                    x2true = ypano - (ypano - ykato) * x3True / (YkatoP2 - YkatoP3)
                                                    TruePointx1 = listp.Item(h).X
                                                    TruePointx2 = listp.Item(h).X
                                                Else
                                                    Dim ylast As Double = listp.Item(listp.Count - 1).Y
                                                    Dim plast As Double = listp.Item(listp.Count - 1).X * m1 + b1
                                                    Dim p2pano As Double = mypoint3(2).X * m1 + b1
                                                    Dim ytoplast As Double = listoffencediagrams(listoffencediagrams.Count - 1).PointTopLeft.Y
                                                    Dim m3 As Double = (listp.Item(h).Y - listp.Item(h - 1).Y) / (listp.Item(h).X - listp.Item(h - 1).X)
                                                    Dim b3 As Double = listp.Item(h).Y - m3 * listp.Item(h).X
                                                    x1true = plast - (plast - ylast) / (p2pano - ytoplast) * (p2pano - mypoint3(2).Y)
                                                    x2true = plast - (plast - ylast) / (p2pano - ytoplast) * (p2pano - mypoint3(3).Y)
                                                    TruePointx1 = (x1true - b3) / m3
                                                    TruePointx2 = (x2true - b3) / m3
                                                End If
                                                If listp.Item(h - 1).Y >= x1true And listp.Item(h).Y <= x1true Then
                                                    mypoint3(2).Y = x1true
                                                    mypoint3(2).X = TruePointx1
                                                    Dim mynewpoint22 As New PointF()
                                                    mynewpoint22.X = mypoint3(2).X
                                                    mynewpoint22.Y = mypoint3(2).Y
                                                End If
                                                If listp.Item(h - 1).Y >= x2true And listp.Item(h).Y <= x2true Then
                                                    mypoint3(3).X = TruePointx2
                                                    mypoint3(3).Y = x2true
                                                    Dim mynewpoint33 As New PointF()
                                                    mynewpoint33.X = mypoint3(3).X
                                                    mynewpoint33.Y = mypoint3(3).Y
                                                End If
                                            End If
                                        Next
                                        If integerholder Then
                                            mypoint3(3) = pbuffer2
                                        End If
                                        If jk = lchar3.Item(lchar2.Count - 2) + 1 Then
                                            mypoint3(3).X = listp.Item(0).X
                                            mypoint3(3).Y = listp.Item(0).Y
                                        End If
                                        If jk = lchar3.Item(lchar2.Count - 1) - 1 Then
                                            mypoint3(2).X = listp.Item(listp.Count - 1).X
                                            mypoint3(2).Y = listp.Item(listp.Count - 1).Y
                                        End If
                                        ' Moved left corners lying between the box's new bottom
                                        ' and top are added as extra vertices, walking listpb
                                        ' backward, so the polygon follows the stepped boundary on
                                        ' its left.
                                        For jh = 1 To listpb.Count - 1
                                            If listpb.Item(listpb.Count - 1 - jh).Y >= mypoint3(2).Y And listpb.Item(listpb.Count - 1 - jh).Y <= mypoint3(3).Y Then
                                                Dim pnew As New PointF()
                                                pnew.X = listpb.Item(listpb.Count - 1 - jh).X
                                                pnew.Y = listpb.Item(listpb.Count - 1 - jh).Y
                                                listofPointF.Add(pnew)
                                            End If
                                        Next
                                        If listofPointF.Count > 0 Then
                                            Dim stablix(listofPointF.Count + 3) As PointF
                                            stablix(0) = mypoint3(3)
                                            stablix(1) = listoffencediagrams(jk).PointTopLeft
                                            stablix(2) = listoffencediagrams(jk).PointBottomLeft
                                            stablix(3) = mypoint3(2)
                                            If listofPointF.Count > 0 Then
                                                For jk1 = 0 To listofPointF.Count - 1
                                                    stablix(jk1 + 4).X = listofPointF.Item(jk1).X
                                                    stablix(jk1 + 4).Y = listofPointF.Item(jk1).Y
                                                Next
                                            End If
                                            listOfdrawfenceobject.Add(New DrawFenceObject(stablix, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                        Else
                                            listOfdrawfenceobject.Add(New DrawFenceObject(mypoint3, listoffencediagrams(jk).ItemName, listoffencediagrams(jk).MyBrush, listoffencediagrams(jk).MyPen, listoffencediagrams(jk).SoilDBId, listoffencediagrams(jk)))
                                        End If
                                        pbuffer2 = mypoint3(2)
                                        integerholder = True
                                        listoffencediagrams(jk).isconectedtotheleft = True
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Outlines and fills each stored polygon with its own Pen and Brush, passing Points to
        ''' Graphics unchanged, so they are drawn in whatever coordinate space they hold.
        ''' DrawFenceObject.draw instead maps the points through a GraphSetting. The fill is painted
        ''' after the outline, over its inner part. The sort at the top only reorders the caller's
        ''' lists.
        ''' </summary>
        Sub drawfencediagram(ByRef g As Graphics, ByRef xotable As List(Of Double), ByRef inttable As List(Of Integer))

            For i = 0 To xotable.Count - 1
                For j = 1 To xotable.Count - 1
                    If xotable.Item(i) > xotable.Item(j) And i < j Then
                        Dim b As Integer = CInt(xotable.Item(i))
                        xotable.Item(i) = xotable.Item(j)
                        xotable.Item(j) = b
                        b = inttable.Item(i)
                        inttable.Item(i) = inttable.Item(j)
                        inttable.Item(j) = b
                    End If
                Next
            Next

            For interlayeri = 0 To listOfdrawfenceobject.Count - 1


                g.DrawPolygon(listOfdrawfenceobject.Item(interlayeri).Pen, listOfdrawfenceobject.Item(interlayeri).Points)
                g.FillPolygon(listOfdrawfenceobject.Item(interlayeri).Brush, listOfdrawfenceobject.Item(interlayeri).Points)
            Next
        End Sub
        ''' <summary>
        ''' Samples the fence polygons at chainage xa into a synthetic Boring. xa is clamped to the
        ''' path, then pulled 0.01 inside the x of the first vertex of the first polygon and of the
        ''' last vertex of the last polygon. With path length 300 and those x values at 20 and 280,
        ''' xa -5 becomes 20.01 and xa 400 becomes 279.99. Returns Nothing when there are no
        ''' polygons or none spans that x.
        ''' </summary>
        Function GenerateBoringAtX(ByRef xa As Double) As Boring
            If listOfdrawfenceobject Is Nothing Then Return Nothing
            If listOfdrawfenceobject.Count = 0 Then Return Nothing

            Dim sxlocal As Double = 0
            Dim sx As Double = Path.GetLength
            Dim XaLocal As Double = Math.Max(xa, sxlocal)
            XaLocal = Math.Min(XaLocal, sx)
            Dim sxlocal1 As Double = listOfdrawfenceobject(0).Points(0).X + 0.01
            Dim lastindex = listOfdrawfenceobject.Count - 1
            Dim lastindex2 = listOfdrawfenceobject(lastindex).Points.GetUpperBound(0)
            Dim sx1 As Double = listOfdrawfenceobject(lastindex).Points(lastindex2).X - 0.01
            XaLocal = Math.Max(XaLocal, sxlocal1)
            XaLocal = Math.Min(XaLocal, sx1)
            Dim t As List(Of Materials) = GenerateBoreholeMatListInsideFenceDiagram(XaLocal)

            ' Layer 0 is an empty placeholder. The sampled layers follow from index 1 in polygon
            ' order, each topped at its polygon's upper crossing, so a count of 1 means nothing
            ' was hit. Name records the rounded x.
            Dim b As New Boring(True, False)
            b.MyLayers.Add(New SoilLayer)
            b.Name = "B@x.local" & Math.Round(XaLocal, 3)
            If t Is Nothing = False Then
                For Each s In t
                    Dim a As New SoilLayer
                    a.EL = s.Top
                    a.Ko = s.Ko
                    a.OCR = s.OCR
                    a.LayerIndx = s.SoilIndex
                    b.MyLayers.Add(a)
                Next
                If b.MyLayers.Count = 1 Then
                    Return Nothing
                Else
                    Return b

                End If
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Intersects each polygon that has points with the vertical at xa through
        ''' Inter_ClosedPath_X. Each hit becomes a Materials record with the larger y as Top and the
        ''' smaller as Bottom, carrying name, Ko, OCR and soil index. With no hits the list is empty
        ''' rather than Nothing.
        ''' </summary>
        Function GenerateBoreholeMatListInsideFenceDiagram(ByRef xa As Double) As List(Of Materials)
            ' Create list of layers.
            Dim ltable As New List(Of Materials)
            For i = 0 To listOfdrawfenceobject.Count - 1
                Dim y1, y2 As Double
                If listOfdrawfenceobject(i).Points Is Nothing = False Then
                    If Inter_ClosedPath_X(listOfdrawfenceobject(i).Points, y1, y2, xa) Then
                        Dim l As New Materials
                        l.Bottom = Math.Min(y2, y1)
                        l.Top = Math.Max(y2, y1)
                        l.MaterialName = listOfdrawfenceobject(i).ItemName
                        l.X = xa
                        l.Ko = listOfdrawfenceobject(i).Ko
                        l.OCR = listOfdrawfenceobject(i).OCR
                        l.SoilIndex = listOfdrawfenceobject(i).SoilIndex
                        ltable.Add(l)
                    End If
                End If
            Next
            Return ltable
        End Function
        ''' <summary>
        ''' Index counterpart of GetFromTag: returns the first matching position, or -1 for a
        ''' Nothing or empty list and when nothing matches.
        ''' </summary>
        Public Shared Function ReturnIndexByTag(ByRef MyTag As String, ByRef L As List(Of CrossSectionPlan)) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            For i = 0 To L.Count - 1
                If L(i).Tag = MyTag Then Return i
            Next
            Return -1
        End Function
#End Region
    End Class
    ''' <summary>
    ''' One object placed on the section. ItemType says which collection Index refers to: borings
    ''' for boring and geological-unit entries, SPT records, or CPT logs. x is the chainage and z
    ''' the boring elevation used when drawing.
    ''' </summary>
    Class CrossSectionItem
        Public ItemType As Integer
        Public Index As Integer
        Public x As Double
        Public z As Double

        ''' <summary>
        ''' The type codes are written to XML as their integer values, so changing a value breaks
        ''' files already saved.
        ''' </summary>
        Public Const ItemType_Boring As Integer = 0
        Public Const ItemType_SPT As Integer = 1
        Public Const ItemType_CPT As Integer = 2
        Public Const ItemType_GeologicalUnit As Integer = 4
        Sub New()

        End Sub
        ''' <summary>
        ''' Element names must match ReadFromXML, and the values pass through implicit String
        ''' conversion in both directions.
        ''' </summary>
        Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("CrossSectionItem")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("ItemType", ItemType)
            w.WriteElementString("Index", Index)
            w.WriteElementString("x", x)
            w.WriteElementString("z", z)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Unknown child elements are ignored, and missing ones leave their field at its current
        ''' value.
        ''' </summary>
        Sub ReadFromXML(ByRef XL As XmlNodeList)
            For Each xn As Xml.XmlNode In XL
                Dim elname As String = xn.LocalName
                Select Case elname
                    Case "ItemType"
                        ItemType = xn.InnerText
                    Case "Index"
                        Index = xn.InnerText
                    Case "x"
                        x = xn.InnerText
                    Case "z"
                        z = xn.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' c is ByRef and is replaced by a new item, so the caller's variable receives an
        ''' independent copy.
        ''' </summary>
        Sub Copy(ByRef c As CrossSectionItem)
            c = New CrossSectionItem
            c.ItemType = ItemType
            c.Index = Index
            c.x = x
            c.z = z
        End Sub
    End Class
    ''' <summary>
    ''' Six parallel lists; entry k of each describes one pairing between a box of this column and a
    ''' box of the next. ListofLeft and ListofRight hold the two itemtags, and Leftitem and
    ''' Rightitem hold their indices in listoffencediagrams. Diferrence is the gap between their mid
    ''' elevations and size is the thicker box's thickness. Any reordering must move all six lists
    ''' together.
    ''' </summary>
    Public Class columnsconnection
        Public ListofLeft As New List(Of Integer)
        Public ListofRight As New List(Of Integer)
        Public Diferrence As New List(Of Integer)
        Public Leftitem As New List(Of Integer)
        Public Rightitem As New List(Of Integer)
        Public size As New List(Of Double)
    End Class
    ''' <summary>
    ''' One filled polygon of the fence diagram in section coordinates (chainage, elevation). It
    ''' carries the soil data of the box it was built from so that GenerateBoringAtX can report it.
    ''' </summary>
    Public Class DrawFenceObject
        Public Points As PointF()
        Public ItemName As String = ""
        Public Brush As SolidBrush
        Public Pen As Pen
        Public SoilIndex As Integer
        Public Ko As Double
        Public OCR As Double
        Public SoilDBId As Integer
        Sub New()

        End Sub
        ''' <summary>
        ''' Stores the point array reference as given, without copying it. Without a source box,
        ''' SoilIndex, Ko and OCR stay 0.
        ''' </summary>
        Friend Sub New(ByRef Points1 As PointF(), ByRef itemname1 As String, ByRef brush1 As SolidBrush, ByRef pen1 As Pen, ByRef SoilDBId1 As Integer, ByRef o As FenceDiagramObject)

            Points = Points1
            ItemName = itemname1
            Brush = brush1
            Pen = pen1
            SoilDBId = SoilDBId1
            If o Is Nothing Then Exit Sub
            SoilIndex = o.SoilIndex
            Ko = o.Ko
            OCR = o.OCR

        End Sub
        ''' <summary>
        ''' Fills and outlines the polygon in pixels. The brush starts black and is replaced by the
        ''' soil colour of any layer in the listed borings whose soil DatabaseID equals SoilDBId,
        ''' with the last match winning. A soil found in none of them draws black.
        ''' </summary>
        Sub draw(ByRef MyBl As List(Of Boring), ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef inttable As List(Of Integer), ByVal Xotable As List(Of Double), ByRef P3 As Project3D_Deep)
            Dim mysolidbrush As New SolidBrush(Color.Black)
            Dim mypen As New Pen(Color.Black)
            Dim lastbor As New Boring(False, False)

            ' Same exchange sort as in CrossSectionPlan. It works on the lists it is given, which
            ' belong to the caller because only references are passed.
            For i = 0 To Xotable.Count - 1
                For j = 1 To Xotable.Count - 1
                    If Xotable.Item(i) > Xotable.Item(j) And i < j Then
                        Dim b As Integer = CInt(Xotable.Item(i))
                        Xotable.Item(i) = Xotable.Item(j)
                        Xotable.Item(j) = b
                        b = inttable.Item(i)
                        inttable.Item(i) = inttable.Item(j)
                        inttable.Item(j) = b
                    End If
                Next
            Next

            For i = 0 To inttable.Count - 1
                Dim map As Integer = CInt(Xotable.Item(i))
                lastbor = MyBl.Item(inttable.Item(i))
                Dim nlayers As Integer = lastbor.Nlayers
                For j = 1 To nlayers
                    If P3.Soils(lastbor.MyLayers.Item(j).LayerIndx).DatabaseID = SoilDBId Then
                        mysolidbrush.Dispose()
                        mysolidbrush = New SolidBrush(P3.Soils(lastbor.MyLayers.Item(j).LayerIndx).Color)
                    End If
                Next
            Next

            ' An empty or missing point array draws nothing, and the brush and pen are disposed
            ' before leaving.
            Dim pmax As Integer = If(Points Is Nothing, -1, Points.GetUpperBound(0))
            If pmax < 0 Then
                mysolidbrush.Dispose()
                mypen.Dispose()
                Exit Sub
            End If

            ' Section-to-pixel mapping with elevation upward. A point at chainage 50 and elevation
            ' 10, with Xmin -25, ScaleX 2, Ymax 20 and ScaleY 10, lands 150 pixels right of Xo and
            ' 100 pixels below Yo.
            Dim localpoints(pmax) As PointF
            For m = 0 To pmax
                localpoints(m).X = Xo + (Points(m).X - MyG.Xmin) * MyG.ScaleX
                localpoints(m).Y = Yo + (MyG.Ymax - Points(m).Y) * MyG.ScaleY
            Next
            If ShowTransparentB Then
                ' Only the alpha changes. TranLevel must be between 0 and 255, or Color.FromArgb
                ' throws.
                mysolidbrush.Color = System.Drawing.Color.FromArgb(TranLevel, mysolidbrush.Color.R, mysolidbrush.Color.G, mysolidbrush.Color.B)
            End If

            Dim myPath As New Drawing2D.GraphicsPath
            myPath.AddLines(localpoints)
            myPath.CloseFigure()
            g.FillPath(mysolidbrush, myPath)
            g.DrawPath(mypen, myPath)
            myPath.Dispose()
            mypen.Dispose()
            mysolidbrush.Dispose()

        End Sub
        ''' <summary>
        ''' Writes a DrawFenceObjectList element, the name that CrossSectionPlan.ReadFromXML looks
        ''' for, with one child per polygon numbered from 0. A Nothing list gives an empty element.
        ''' </summary>
        Shared Sub writeListToXml(ByRef w As Xml.XmlWriter, ByRef ID As String, ByRef L As List(Of DrawFenceObject))
            w.WriteStartElement("DrawFenceObjectList")
            If Not L Is Nothing Then
                Dim i As Integer = -1
                For Each k As DrawFenceObject In L
                    i = i + 1
                    k.WriteToXML(w, i)
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces the caller's list through the ByRef parameter with a new one holding each
        ''' DrawFenceObject child, and skips other nodes. Pen and Brush are not stored, so loaded
        ''' polygons have neither.
        ''' </summary>
        Shared Sub ReadFromXmlList(ByRef XL As Xml.XmlNodeList, ByRef l As List(Of DrawFenceObject))

            l = New List(Of DrawFenceObject)
            For Each xn As Xml.XmlNode In XL
                Dim elname As String = xn.LocalName
                Select Case elname
                    Case "DrawFenceObject"
                        Dim k As New DrawFenceObject
                        k.ReadFromXML(xn.ChildNodes)
                        l.Add(k)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Sets Pen to the shared black pen while writing. Points must hold an array: the count is
        ''' written first, then each vertex as a Points.x element followed by a Points.y element.
        ''' </summary>
        Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("DrawFenceObject")
            w.WriteStartAttribute("Id", ID)
            w.WriteElementString("ItemName", ItemName)
            w.WriteElementString("SoilDBId", SoilDBId)
            w.WriteElementString("SoilIndex", SoilIndex)

            w.WriteElementString("Ko", Ko)

            w.WriteElementString("OCR", OCR)
            Pen = Pens.Black
            w.WriteElementString("NumberOfPoints", Points.Length)
            For i = 0 To Points.Length - 1
                w.WriteElementString("Points.x", Points(i).X)
                w.WriteElementString("Points.y", Points(i).Y)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The point array is sized from NumberOfPoints, and the x and y values are collected
        ''' separately and then paired by order, so the i-th Points.x goes with the i-th Points.y. A
        ''' count of 0 leaves Points as it was.
        ''' </summary>
        Sub ReadFromXML(ByRef XL As Xml.XmlNodeList)
            Dim xList As New List(Of Double)
            Dim yList As New List(Of Double)
            Dim DimLL As Integer = 0
            For Each xn As Xml.XmlNode In XL
                Dim elname As String = xn.LocalName
                Select Case elname
                    Case "SoilDBId"
                        SoilDBId = xn.InnerText

                    Case "ItemName"
                        ItemName = xn.InnerText
                    Case "SoilIndex"
                        SoilIndex = xn.InnerText
                    Case "Ko"
                        Ko = xn.InnerText
                    Case "OCR"
                        OCR = xn.InnerText
                    Case "NumberOfPoints"
                        DimLL = xn.InnerText
                        If DimLL > 0 Then
                            ReDim Points(DimLL - 1)
                        End If
                    Case "Points.x"
                        Dim x As Double = xn.InnerText
                        xList.Add(x)
                    Case "Points.y"
                        Dim y As Double = xn.InnerText
                        yList.Add(y)
                End Select
            Next
            For i = 0 To xList.Count - 1
                Points(i).X = CSng(xList.Item(i))
                Points(i).Y = CSng(yList.Item(i))
            Next
        End Sub

    End Class
    ''' <summary>
    ''' One soil box of a boring column in section coordinates. Box width is 0 in
    ''' AutomaticDrawBoringFenceDiagrams, so the left and right corners share x, and itemyposition
    ''' holds the mid elevation rounded to an Integer. columnNumber and itemtag locate the box by
    ''' column and layer position. isconectedtotheright and isconectedtotheleft record which side
    ''' has already been closed into a polygon.
    ''' </summary>
    Class FenceDiagramObject
        Public PointTopLeft As PointF
        Public PoinTopRight As PointF
        Public PointBottomLeft As PointF
        Public PoinBottomRight As PointF
        Public ItemName As String = ""
        Public columnNumber As Integer = 0
        Public MyBrush As New SolidBrush(Color.Red)
        Public MyPen As New Pen(Color.Red)
        Public columnxposition As Integer = 0
        Public itemtag As Integer = 0
        Public connectionCounterleft As Integer = 0
        Public connectionCounterright As Integer = 0
        Public itemyposition As Integer
        Public isconectedtotheright As Boolean = False
        Public isconectedtotheleft As Boolean = False
        Public SoilDBId As Integer
        Public SoilIndex As Integer
        Public BoringDBID As Integer
        Public LayerIndex As Integer
        Public Ko As Double
        Public OCR As Double
        Public size As Double
        Sub New()
            connectionCounterleft = 0
            connectionCounterright = 0
        End Sub
    End Class
    ''' <summary>
    ''' One layer sampled at chainage X. Top and Bottom are the elevations where the vertical meets
    ''' a polygon, and the soil data is what GenerateBoringAtX copies into a SoilLayer.
    ''' </summary>
    Class Materials
        Public X As Double = 0
        Public Top As Double = 0
        Public Bottom As Double = 0
        Public MaterialName As String = ""
        Public OCR As Double
        Public Ko As Double
        Public SoilIndex As Integer
        Sub New()
            X = 0
            Top = 0
            Bottom = 0
        End Sub
    End Class
End Module
