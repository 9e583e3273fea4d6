' Equivalent lining section properties (Eeq, Ieq, Aeq, heq, Weq) are kept as public fields on
' LiningSection, whose overridable hooks do nothing in the base class and are filled in by derived
' section kinds. The shared list methods write every section under one LiningSections element, and
' read them back by choosing a derived type from each element's name. corrugatedSheetLining wraps
' a corrugated sheet and derives the equivalent properties from it, scaled by the project's global
' unit factors. It also draws the sheet in a PictureBox. liningLatticeBeam is a separate class for
' a 3-bar or 4-bar lattice girder: it loads dimensions from a text table, draws the bars, reads
' and writes XML, and rescales its units.
Imports System.Xml
Imports System.Drawing.Drawing2D
Public Class LiningSection
    Public name As String = ""
    ''' <summary>
    ''' Stays -1 until a derived constructor sets it; corrugatedSheetLining uses 6.
    ''' </summary>
    Public type As Integer = -1 : '0 general section , 1 reinforcedconcrete lining, 3 steelplate lining
    Public Eeq As Double '(kN/m2)
    Public Ieq As Double '(m4/m)
    Public Aeq As Double '(m2/m)
    Public heq As Double '(m)
    Public Weq As Double '(kN/m/m)
    ''' <summary>
    ''' Each instance owns its drawing surface, and draw2DSection redefines and clears it on every
    ''' call before drawing.
    ''' </summary>
    Public sectionGraphics As New lining2DGraphics
    Sub New()
    End Sub
    Sub New(ByRef name As String)
        Me.name = name
    End Sub
    Public Overridable Sub save()
    End Sub
    Public Overridable Sub load()
    End Sub
    ''' <summary>
    ''' Derived classes override this to return a copy holding their own data, as
    ''' corrugatedSheetLining does.
    ''' </summary>
    Public Overridable Function copyme() As Object
        Return New LiningSection
    End Function
    Public Overridable Sub draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics)
    End Sub
    Public Overridable Sub draw2DSectionRib(ByRef illustration As PictureBox, ByRef graphics As Graphics)
    End Sub
    Friend Overridable Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean, ByRef infoNew As MODprojectInfo.ProjectInformation)
    End Sub
    Public Overridable Sub CalculatePropertieS()
    End Sub

    ''' <summary>
    ''' Only an empty list gets a single reinforcedConcreteLining, so callers can rely on at least
    ''' one entry; a non-empty list is left untouched.
    ''' </summary>
    Public Shared Sub CreateDefault(ByRef Linings As List(Of LiningSection))
        If Linings.Count = 0 Then
            Linings.Add(New reinforcedConcreteLining)
        End If
    End Sub
    Friend Overridable Function getconcreteSection() As MOD_ConcreteSections.ConcreteSection
    End Function
    Friend Overridable Function getSteelSection() As MOD_SteelBeams.SteelBeam
    End Function
    Friend Overridable Function GetCorrugatedSheet() As MOD_CorrugatedSheeting.CorrugatedSheeting
    End Function
    ''' <summary>
    ''' The container's ID attribute holds the count, while each child gets its zero-based position,
    ''' because i starts at -1 and is raised before use: three sections give ID="3" and children 0,
    ''' 1, 2.
    ''' </summary>
    Public Shared Sub WriteListToXML(ByRef w As XmlWriter, ByRef T As List(Of LiningSection))
        w.WriteStartElement("LiningSections")
        w.WriteAttributeString("ID", T.Count)
        Dim i As Integer = -1
        For Each t1 In T
            i += 1
            t1.WriteToXML(w, i)
        Next
        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' T is cleared first, so loading replaces the list rather than appending to it; document order
    ''' is kept, and elements with unrecognised names are skipped without error.
    ''' </summary>
    Public Shared Sub ReadXMLlist(ByRef xl As XmlNodeList, ByRef T As List(Of LiningSection))
        T.Clear()
        For Each x1 As XmlNode In xl
            Select Case x1.LocalName
                Case "reinforcedConcreteLining" : Dim R As New reinforcedConcreteLining : R.ReadFromXML(x1.ChildNodes) : T.Add(R)
                Case "steelplateLining" : Dim r As New steelplateLining : r.ReadFromXML(x1.ChildNodes) : T.Add(r)
                Case "userdefinedLining" : Dim r As New UserDefinedLining : r.ReadFromXML(x1.ChildNodes) : T.Add(r)
                ' The constructor name is overwritten by ReadFromXML whenever the element has a
                ' Name child.
                Case "CorrugatedSheetLining" : Dim r As New corrugatedSheetLining(" ") : r.ReadFromXML(x1.ChildNodes) : T.Add(r)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Writes nothing here; each derived class writes its own element, and that name must match a
    ''' case in ReadXMLlist to load again.
    ''' </summary>
    Public Overridable Sub WriteToXML(ByRef v As XmlWriter, ByRef ID As String)
    End Sub
End Class
Friend Class corrugatedSheetLining
    Inherits LiningSection
    Public MySheet As New MOD_CorrugatedSheeting.CorrugatedSheeting
    Friend Sub New(ByVal name As String)
        MyBase.New()
        Me.type = 6
        Me.name = name
    End Sub
    ''' <summary>
    ''' Only the name and the sheet (via Clone) are carried over; the equivalent properties keep
    ''' their defaults until CalculatePropertieS runs on the copy.
    ''' </summary>
    Public Overrides Function copyme() As Object
        Dim r As New corrugatedSheetLining(" ")
        r.name = name
        r.MySheet = MySheet.Clone
        Return r
    End Function
    ''' <summary>
    ''' The sheet is converted first and the properties are recomputed from it afterwards, so the
    ''' equivalent values follow the new units.
    ''' </summary>
    Friend Overrides Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean, ByRef infoNew As MODprojectInfo.ProjectInformation)
        MySheet.ModifyUnits(U, DoRound)
        Me.CalculatePropertieS()
    End Sub
    ''' <summary>
    ''' Only the name and the sheet are stored; the equivalent properties are rebuilt by
    ''' CalculatePropertieS when the section is read.
    ''' </summary>
    Public Overrides Sub WriteToXML(ByRef v As XmlWriter, ByRef ID As String)
        v.WriteStartElement("CorrugatedSheetLining")
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("Name", name)
        If MySheet IsNot Nothing Then
            MySheet.WriteToXML(v, "DT", "MySheet")
        End If
        v.WriteEndElement()
    End Sub
    ''' <summary>
    ''' MySheet is replaced only when a MySheet element is present. CalculatePropertieS then reads
    ''' Project3D.GeneralInfo, so the project's unit settings must be loaded before lining sections.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xl As XmlNodeList)
        For Each x1 As XmlNode In xl
            Select Case x1.LocalName()
                Case "Name" : name = x1.InnerText
                Case "MySheet" : MySheet = New MOD_CorrugatedSheeting.CorrugatedSheeting : MySheet.ReadXML(x1.ChildNodes)
            End Select
        Next
        CalculatePropertieS()
    End Sub
    Public Overrides Sub CalculatePropertieS()
        ' With unit system 1 or millimetre lengths, E is divided by ConvDX²: E=200000 with
        ' ConvDX=0.001 gives 2e11. Otherwise it is multiplied by ConvE.
        If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = 1 Or MOD_3D_Project.Project3D.GeneralInfo.UnitD = MOD_3D_Project.Project3D.GeneralInfo.UnitMM Then
            Me.Eeq = (MySheet.E) / (MOD_3D_Project.Project3D.GeneralInfo.ConvDX ^ 2)
        Else
            Me.Eeq = (MySheet.E) * MOD_3D_Project.Project3D.GeneralInfo.ConvE
        End If
        ' Length powers follow the property: area and weight scale by ConvDX once, and inertia by
        ' ConvDX³, so Ixx=2,000,000 with ConvDX=0.001 gives Ieq=0.002.
        Aeq = CalculateA() * (MOD_3D_Project.Project3D.GeneralInfo.ConvDX)
        Ieq = CalculateI() * (MOD_3D_Project.Project3D.GeneralInfo.ConvDX) ^ 3
        heq = CalculateH() * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
        Weq = CalculateW() * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
    End Sub
    ''' <summary>
    ''' The Calculate functions return raw sheet values in the sheet's own units;
    ''' CalculatePropertieS applies every scaling.
    ''' </summary>
    Public Function CalculateH()
        Return MySheet.h
    End Function
    Public Function CalculateA()
        ' Only the effective share of the area counts: A=1500 with PercentEffective=80 gives 1200.
        Return MySheet.A * MySheet.PercentEffective / 100
    End Function
    Public Function CalculateW()
        ' The full area, not the effective one, is used, times g of project steel material 0;
        ' Project3D.Steel must hold at least one entry.
        Return (MySheet.A) * (MOD_3D_Project.Project3D.Steel(0).g)
    End Function
    Public Function CalculateI()
        Return MySheet.Ixx
    End Function
    Friend Overrides Function GetCorrugatedSheet() As MOD_CorrugatedSheeting.CorrugatedSheeting
        Return MySheet
    End Function
    Public Overrides Sub draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics)
        ' L is at least 1, so a zero sheet length still gives a visible outline and boundary
        ' lines.
        Dim L As Double = Math.Max(MySheet.L, 1)
        Dim penc As New Pen(Brushes.Black, 0.1)
        Dim H = MySheet.h
        Me.sectionGraphics.define(illustration, illustration.BackColor, False)
        Me.sectionGraphics.clearBackGround()
        Dim scale As Double = Me.getScale(illustration)
        Dim hb As New HatchBrush(HatchStyle.DottedDiamond, Color.Black, Me.sectionGraphics.backgroundcolor)
        ' A hatched band 30 pixels thick (30/scale model units) is centred 15 pixels beyond the
        ' -H/2 face, so it touches that face of the gray H-by-L sheet drawn next.
        Me.sectionGraphics.drawFillRectangular(penc, hb, 30 / scale, L, scale, scale, -H / 2 - (30 / scale) / 2, 0, False)
        Me.sectionGraphics.drawFillRectangular(penc, Brushes.LightGray, H, L, scale, scale, 0, 0, True)
        ' The thickness label is rounded to the project's RoundDX digits and followed by the
        ' length unit; the dimension line sits 20 pixels off the -L/2 edge.
        Dim st As String = Math.Round(H, MOD_3D_Project.Project3D.GeneralInfo.RoundDX) & MOD_3D_Project.Project3D.GeneralInfo.UnitD
        Me.sectionGraphics.drawHorDim(-H / 2, -L / 2, H / 2, -L / 2, st, -20 / scale, scale)
        Dim p2 As New Pen(Brushes.Black)
        p2.DashStyle = Drawing2D.DashStyle.DashDot
        p2.Width = 2
        ' Dash-dot lines mark both ends ±L/2 and run 40% of the canvas width each way from the
        ' centre; rendering happens only after all shapes are drawn.
        Me.sectionGraphics.drawline(p2, -Me.sectionGraphics.width * 0.4 / scale, Me.sectionGraphics.width * 0.4 / scale, -L / 2, -L / 2, scale, scale)
        Me.sectionGraphics.drawline(p2, -Me.sectionGraphics.width * 0.4 / scale, Me.sectionGraphics.width * 0.4 / scale, L / 2, L / 2, scale, scale)
        Me.sectionGraphics.RenderInPicture(graphics)
        penc.Dispose()
        hb.Dispose()
        p2.Dispose()
    End Sub
    ''' <summary>
    ''' Pixels per model unit are taken as the smaller of fitting h into 40% of the width or 80% of
    ''' the height: width 400, height 300, h=100 gives min(1.6, 2.4)=1.6. Zero h, zero scale or NaN
    ''' fall back to 1.
    ''' </summary>
    Public Function getScale(ByRef illustrationobject As PictureBox)
        If MySheet.h = 0 Then Return 1
        Dim scale As Single = Math.Min(0.4 * illustrationobject.Width / MySheet.h, 0.8 * illustrationobject.Height / MySheet.h)
        If scale = 0 Then scale = 1
        If Double.IsNaN(scale) Then scale = 1
        Return scale
    End Function
End Class
    ''' <summary>
    ''' Not a LiningSection: it describes one lattice girder, with type choosing the 3-bar or 4-bar
    ''' layout.
    ''' </summary>
    Friend Class liningLatticeBeam
    Public Const latticeType_3bars As Integer = 0
    Public Const latticeType_4bars As Integer = 1
    Public name As String
    Public S As Double
    Public theta As Double
    Public yc As Double
    Public type As Integer
    Public MatId As Integer
    Public userdefined As Boolean = False
    '''''custom:
    Public B As Double
    Public H As Double
    ''''d1 main (middle bars-3bar type, or outer bars-4bars type)
    Public d1 As MOD_Concrete.Rebar '(mm)
    '''''d2 stirrups uper and lower (3-bar type only)
    Public d2 As MOD_Concrete.Rebar '(mm)
    Public d3 As Double '(mm)
    Public e As Double '(mm)
    Public Ixx, Iyy As Double '(m4)
    Friend Nbars As New List(Of MOD_ConcreteDetailSection.RebarPositioned)
    Public Sub New()
    End Sub
    ''' <summary>
    ''' userdefined, e and Nbars are not carried over, so a copy starts with userdefined False.
    ''' </summary>
    Public Function copyme()
        Dim R As New liningLatticeBeam
        R.name = name
        R.S = S
        R.theta = theta
        R.yc = yc
        R.type = type
        R.MatId = MatId
        R.B = B
        R.H = H
        R.Ixx = Ixx
        R.Iyy = Iyy
        R.d1 = d1
        R.d2 = d2
        R.d3 = d3
        Return R
    End Function
    ''' <summary>
    ''' With d1.Ast=100 and d2.Ast=50, a 3-bar girder gives 100+2×50=200 and a 4-bar gives 400; any
    ''' type other than 0 counts as four bars.
    ''' </summary>
    Function A()
        If type = liningLatticeBeam.latticeType_3bars Then
            Return d1.Ast + 2 * d2.Ast
        Else
            Return d1.Ast * 4
        End If
    End Function
    Sub calculateProperties(ByRef E As Double, ByRef I As Double, ByRef A As Double)
        ' MatId must be a valid index into Project3D.Steel.
        E = Project3D.Steel(Me.MatId).E
        If type = liningLatticeBeam.latticeType_3bars Then
        Else
        End If
    End Sub
    ''' <summary>
    ''' Drawing calls take coordinates as (y, x) pairs, offset by xo, yo and yc.
    ''' </summary>
    Public Sub draw2dsection(ByRef sectiongraphics As lining2DGraphics, ByRef scale As Double, ByRef xo As Double, ByRef yo As Double)
        Dim pc As New Pen(Brushes.Black, 0.1)
        ' 3-bar: one d1 bar on top at yc+H, two d2 bars at yc, ±B/2, joined as a triangle.
        If type = liningLatticeBeam.latticeType_3bars Then
            Dim y1, x1, y2, x2, y3, x3 As Double
            y1 = (yo + (yc + H))
            x1 = xo
            sectiongraphics.drawFillCircle(pc, Brushes.Black, d1.D, scale, y1, x1)
            y2 = yo + yc
            x2 = xo + B / 2
            sectiongraphics.drawFillCircle(pc, Brushes.Black, d2.D, scale, y2, x2)
            y3 = yo + yc
            x3 = xo - B / 2
            sectiongraphics.drawFillCircle(pc, Brushes.Black, d2.D, scale, y3, x3)
            sectiongraphics.drawline(pc, y1, y2, x1, x2, scale, scale)
            sectiongraphics.drawline(pc, y1, y3, x1, x3, scale, scale)
            sectiongraphics.drawline(pc, y2, y3, x2, x3, scale, scale)
        Else
            ' 4-bar: d1 bars at the four corners of a B-by-H box, drawn with four sides and both
            ' diagonals.
            Dim y1, x1, y2, x2, y3, x3, y4, x4 As Double
            y1 = yo + yc
            x1 = xo - B / 2
            sectiongraphics.drawFillCircle(pc, Brushes.Black, d1.D, scale, y1, x1)
            y2 = yo + yc
            x2 = xo + B / 2
            sectiongraphics.drawFillCircle(pc, Brushes.Black, d1.D, scale, y2, x2)
            y3 = (yo + yc + H)
            x3 = xo - B / 2
            sectiongraphics.drawFillCircle(pc, Brushes.Black, d1.D, scale, y3, x3)
            y4 = (yo + (yc + H))
            x4 = xo + B / 2
            sectiongraphics.drawFillCircle(pc, Brushes.Black, d1.D, scale, y4, x4)
            sectiongraphics.drawline(pc, y1, y4, x1, x4, scale, scale)
            sectiongraphics.drawline(pc, y2, y3, x2, x3, scale, scale)
            sectiongraphics.drawline(pc, y1, y2, x1, x2, scale, scale)
            sectiongraphics.drawline(pc, y3, y4, x3, x4, scale, scale)
            sectiongraphics.drawline(pc, y1, y3, x1, x3, scale, scale)
            sectiongraphics.drawline(pc, y2, y4, x2, x4, scale, scale)
        End If
    End Sub
    ''' <summary>
    ''' The table file is chosen by typeP, and the first row whose first column equals
    ''' latticeSection is used. No match leaves every field unchanged. Any exception is swallowed,
    ''' and fields set before the failure keep their new values.
    ''' </summary>
    Sub loadDataLatticeInSection(ByRef latticeSection As String, ByRef typeP As Integer)
        Dim filename As String
        If typeP = liningLatticeBeam.latticeType_3bars Then
            filename = ParentDirectory & "TXTdata\latticeGirders\3bar.txt"
        Else
            filename = ParentDirectory & "TXTdata\latticeGirders\4bar.txt"
        End If
        Try
            Using objReader As New System.IO.StreamReader(filename)
            Dim sLine As String = ""
            Dim arrText As String()
            ' The first two lines are read and not used, so data rows start on the third line.
            sLine = objReader.ReadLine
            arrText = sLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            sLine = objReader.ReadLine
            arrText = sLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Do While objReader.EndOfStream = False
                sLine = objReader.ReadLine
                arrText = sLine.Split(New String() {" ", ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If arrText(0) = latticeSection Then

                    ' Column layout differs by table: 3-bar rows hold d2, d1, d3, H, B in columns
                    ' 3 to 7 and Ixx, Iyy in 9 and 10.
                    If typeP = liningLatticeBeam.latticeType_3bars Then

                        d3 = arrText(5)
                        d2 = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars, arrText(3))
                        d1 = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars, arrText(4))
                        B = arrText(7)
                        H = arrText(6)
                        Ixx = arrText(9)
                        Iyy = arrText(10)
                        Exit Do
                    Else

                        d3 = arrText(3)
                        d2 = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars, arrText(4))
                        ' 4-bar rows give one diameter in column 4, so d1 and d2 are the same bar.
                        d1 = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars, arrText(4))
                        Me.B = arrText(6)
                        Me.H = arrText(5)
                        Me.Ixx = arrText(7)
                        Iyy = arrText(8)
                        Exit Do
                    End If
                End If
            Loop
            End Using
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Scalars are written as attributes of latticeGirder, and the rebars go through
    ''' WriteRebarToXML under the names d1 and d2; e and Nbars are not stored.
    ''' </summary>
    Sub WriteToXML(ByRef x As XmlWriter, ByRef id As String)
        x.WriteStartElement("latticeGirder")
        x.WriteAttributeString("name", name)
        x.WriteAttributeString("S", S)
        x.WriteAttributeString("theta", theta)
        x.WriteAttributeString("yc", yc)
        x.WriteAttributeString("type", type)
        x.WriteAttributeString("MatId", MatId)
        x.WriteAttributeString("userdefined", userdefined)
        x.WriteAttributeString("B", B)
        x.WriteAttributeString("H", H)
        x.WriteAttributeString("Ixx", Ixx)
        x.WriteAttributeString("Iyy", Iyy)
        WriteRebarToXML(x, "0", d1, "d1")
        WriteRebarToXML(x, "0", d2, "d2")
        x.WriteAttributeString("d3", d3)
        x.WriteEndElement()
    End Sub
    Sub ReadToXML(ByRef x1 As XmlNode)
        ' Attributes and child nodes are scanned together, so each name matches whether it was
        ' stored as an attribute or an element. Unknown names are ignored, and absent ones keep
        ' their current values.
        For Each x2 As XmlNode In x1.Attributes.Cast(Of XmlNode)().Concat(x1.ChildNodes.Cast(Of XmlNode)())
            Select Case x2.LocalName
                Case "name"
                    name = x2.InnerText
                Case "S"
                    S = x2.InnerText
                Case "theta"
                    theta = x2.InnerText
                Case "yc"
                    yc = x2.InnerText
                Case "type"
                    type = x2.InnerText
                Case "MatId"
                    MatId = x2.InnerText
                Case "userdefined"
                    userdefined = x2.InnerText
                Case "B"
                    B = x2.InnerText
                Case "H"
                    H = x2.InnerText
                Case "Ixx"
                    Ixx = x2.InnerText
                Case "Iyy"
                    Iyy = x2.InnerText
                Case "d1"
                    ReadRebarXML(x2, d1)
                Case "d2"
                    ReadRebarXML(x2, d2)
                Case "d3"
                    d3 = x2.InnerText
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Lengths scale by U.D and second moments by U.I: with U.D=1000, B=0.1 becomes 100. theta and
    ''' MatId are left unchanged.
    ''' </summary>
    Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
        ModifyUnits_Rebar(d1, U, DoRound)
        ModifyUnits_Rebar(d2, U, DoRound)
        S *= U.D
        yc *= U.D
        B *= U.D
        H *= U.D
        d3 *= U.D
        e *= U.D
        Ixx *= U.I
        Iyy *= U.I
    End Sub
End Class
