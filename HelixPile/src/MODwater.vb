' Sets up, stores and draws ground-water data for a design section. That data has two parts: the
' project-level GroundWater record and each stage's water elevations Z and Zexc. ResetWater and
' the Set_GroundWaterEL overloads fill Z and Zexc stage by stage. Each stage without a custom
' surface then goes to AdjustWaterElevationsForFlooding. Y_water reads the elevation back at a
' given X, and the drawing routines render it with GDI+ pens and brushes that each routine creates
' and disposes itself.
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports HelixPile.ModMain

Partial Module MODwater
    ''' <summary>
    ''' Returns the water unit weight. Unit system 1 picks 64 for TYPE 1 and 62.4 for any other
    ''' TYPE. Every other unit system starts from a value for system 2 (TYPE 0 gives 10.0, 1 gives
    ''' 10.4, 2 gives 12) and scales it with DetermineUnitConvertorDensity(2, UnitSystem). For
    ''' example, UnitSystem 2 with TYPE 1 returns 10.4 unconverted.
    ''' </summary>
    Function WaterSetDensity(ByRef TYPE As Integer, ByRef MyI As ProjectInformation) As Double
        If MyI.UnitSystem = 1 Then
            Select Case TYPE
                Case 1
                    WaterSetDensity = 64
                Case Else
                    WaterSetDensity = 62.4
            End Select
        Else
            ' The 10.0 default means a TYPE outside 0 to 2 gets the same value as TYPE 0.
            Dim T As Double = 10.0
            Select Case TYPE
                Case 0
                    T = 10.0
                Case 1
                    T = 10.4
                Case 2
                    T = 12
            End Select
            ' Values are only converted when the project is not already in unit system 2.
            If MyI.UnitSystem <> 2 Then T *= DetermineUnitConvertorDensity(2, MyI.UnitSystem)
            WaterSetDensity = T
        End If
    End Function

    ''' <summary>
    ''' Replaces MyW with a fresh GroundWater and resets the water settings of every stage. The
    ''' stage loop is inclusive of Nstages, so DS.Stages must hold Nstages + 1 entries.
    ''' </summary>
    Sub ResetWater(ByRef MyW As GroundWater, ByRef DS As DesignSection, ByRef MyI As ProjectInformation)
        Dim N As Integer = DS.Nstages
        Dim I As Integer

        MyW = New GroundWater
        MyW.X = 0
        MyW.Y = 0
        MyW.g = 62.4
        MyW.Vary = False

        ' The unit conversion runs after X, Y and g are set, so those defaults count as values in
        ' the first unit system. The stage values written below come after this call and do not
        ' pass through it.
        Call ModifyUnits_GroundWater(MyW, DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1)), True, DS)

        For I = 0 To DS.Nstages
            DS.Stages(I).Water.Z = -15
            DS.Stages(I).Water.Mode = 1
            DS.Stages(I).Water.Type = 0
            DS.Stages(I).Water.CustomSurface = New SurfaceLine
            DS.Stages(I).Water.ConstantHead = False
            DS.Stages(I).Water.UsePorePressureLines = False
            DS.Stages(I).Water.UpdatePressures = True
        Next
    End Sub


    ''' <summary>
    ''' Writes one GroundWater element with an ID attribute and one child element per field. The
    ''' numbers and booleans become strings by implicit conversion. ReadGroundWaterXML reads the
    ''' children back by element name.
    ''' </summary>
    Sub WriteGroundWaterToXML(ByRef w As XmlWriter, ByRef GWT As GroundWater, ByRef ID As String)
        w.WriteStartElement("GroundWater")
        w.WriteAttributeString("ID", ID)


        w.WriteElementString("X", GWT.X)
        w.WriteElementString("Y", GWT.Y)
        w.WriteElementString("g", GWT.g)
        w.WriteElementString("Vary", GWT.X)
        w.WriteElementString("OptionDewaterOnBothSides", GWT.OptionDewaterOnBothSides)
        w.WriteElementString("AllowFlowThroughWall", GWT.AllowFlowThroughWall)

        w.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Matches each child node by LocalName and converts its InnerText implicitly into the matching
    ''' field. Unknown names are ignored and missing names leave the existing value. Text that does
    ''' not convert to the field's type throws an InvalidCastException.
    ''' </summary>
    Sub ReadGroundWaterXML(ByRef wn As XmlNodeList, ByRef GWT As GroundWater)
        For Each xnode As XmlNode In wn

            Select Case xnode.LocalName

                Case "X"
                    GWT.X = xnode.InnerText
                Case "Y"
                    GWT.Y = xnode.InnerText
                Case "g"
                    GWT.g = xnode.InnerText
                Case "Vary"
                    GWT.X = xnode.InnerText
                Case "OptionDewaterOnBothSides"
                    GWT.OptionDewaterOnBothSides = xnode.InnerText
                Case "AllowFlowThroughWall"
                    GWT.AllowFlowThroughWall = xnode.InnerText
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Sets both Z and Zexc to the same elevation for stages n1 through n2, inclusive. The upper
    ''' bound is clamped to GetNumberOfStages, so an oversized n2 does not run past the stages.
    ''' Stages that do not use a custom surface are then adjusted for flooding.
    ''' </summary>
    Sub Set_GroundWaterEL(ByRef val As Double,
                          n1 As Integer, n2 As Integer,
                          ByRef DS As DesignSection)
        For I As Integer = n1 To Math.Min(n2, DS.GetNumberOfStages)
            DS.Stages(I).Water.Z = val
            DS.Stages(I).Water.Zexc = val
            If DS.Stages(I).Water.UseCustomSurface = False Then Call AdjustWaterElevationsForFlooding(DS.Stages(I), DS.Stages(I).Water)

        Next
    End Sub
    ''' <summary>
    ''' Recomputes stages n1 through n2 of staging set Windex by calling the per-stage overload.
    ''' Unlike the overload above, n2 is not clamped, so it must be a valid index into S. GWT is
    ''' passed along only for its OptionDewaterOnBothSides flag.
    ''' </summary>
    Sub Set_GroundWaterEL(ByRef GWT As GroundWater,
                          n1 As Integer, n2 As Integer,
                          ByRef DS As DesignSection,
                          ByRef Windex As Integer)
        For I As Integer = n1 To n2
            Call Set_GroundWaterEL(DS.Staging(Windex).S(I).Water, I,
                                   DS.Staging(Windex).S(I),
                                   GWT)
        Next
    End Sub
    ''' <summary>
    ''' Derives one stage's water elevations from its ground surfaces. When DrivingSideBasic returns
    ''' 0 or less, Z is kept and Zexc is derived from SurfaceR. Otherwise Zexc is kept and Z is
    ''' derived from SurfaceL. Types other than 0 and 1 leave both values unchanged and only get the
    ''' flooding adjustment.
    ''' </summary>
    Sub Set_GroundWaterEL(ByRef MyW As GroundWaterStageData,
                          ByRef MyN As Integer,
                          ByRef ST As Stage,
                          ByRef GWT As GroundWater)
        Dim Side As Integer = DrivingSideBasic(ST)

        ' Type 0 clamps the derived elevation to the lowest point of the surface and never lets it
        ' rise above the other side's elevation. Reading element 0 throws if the surface array is
        ' empty.
        If MyW.Type = 0 Then
            If Side <= 0 Then
                MyW.Zexc = ST.SurfaceR(0).Y
                For J As Integer = 0 To ST.SurfaceR.GetUpperBound(0)
                    MyW.Zexc = Math.Min(MyW.Zexc, ST.SurfaceR(J).Y)
                    MyW.Zexc = Math.Min(MyW.Zexc, MyW.Z)
                Next
            Else
                MyW.Z = ST.SurfaceL(0).Y
                For J As Integer = 0 To ST.SurfaceL.GetUpperBound(0)
                    MyW.Z = Math.Min(MyW.Z, ST.SurfaceL(J).Y)
                    MyW.Z = Math.Min(MyW.Zexc, MyW.Z)
                Next
            End If
        End If
        ' Type 1 lowers the derived side by Dexc below the lower of each surface point and the
        ' last point. For example, with Z = -5, SurfaceR Y values 0, -10, -8 and Dexc 2, min(-10,
        ' -8) - 2 gives Zexc = -12. With Z = -15, Zexc stays at -15, because Zexc starts at Z and
        ' can only decrease.
        If MyW.Type = 1 Then        'relative elevation 
            If Side <= 0 Then
                MyW.Zexc = MyW.Z
                If GWT.OptionDewaterOnBothSides Then
                    MyW.Z = MyW.Z
                    MyW.Zexc = MyW.Z
                End If
                For J As Integer = 0 To ST.SurfaceR.GetUpperBound(0)
                    MyW.Zexc = Math.Min(MyW.Zexc, Math.Min(ST.SurfaceR(J).Y, ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).Y) - MyW.Dexc)
                Next
                ' When dewatering on both sides, the driving side is brought down to the computed
                ' excavation level, so Z equals Zexc.
                If GWT.OptionDewaterOnBothSides Then
                    MyW.Z = MyW.Zexc
                End If
            Else
                ' This is the mirror case for the left surface: Z starts from Zexc and is lowered
                ' by Dexc below SurfaceL.
                MyW.Z = MyW.Zexc
                If GWT.OptionDewaterOnBothSides Then
                    MyW.Z = MyW.Z
                    MyW.Zexc = MyW.Z
                End If
                For J As Integer = 0 To ST.SurfaceL.GetUpperBound(0)
                    MyW.Z = Math.Min(MyW.Z, Math.Min(ST.SurfaceL(J).Y, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y) - MyW.Dexc)
                Next
                If GWT.OptionDewaterOnBothSides Then
                    MyW.Zexc = MyW.Z
                End If

            End If

        End If
        ' Flooding adjustment runs last so that it sees the final Z and Zexc. Custom surfaces skip
        ' it because their shape comes from CustomSurface instead.
        If MyW.UseCustomSurface = False Then Call AdjustWaterElevationsForFlooding(ST, MyW)

    End Sub

    ''' <summary>
    ''' Copies g, Vary, X and Y from W1 to W2. Any exception is caught and ignored, so a failure
    ''' partway leaves W2 only partly updated.
    ''' </summary>
    Sub CopyWater(ByRef W1 As GroundWater, ByRef W2 As GroundWater, CopyStageStatus As Boolean, CheckMin1 As Boolean)
        Try
            W2.g = W1.g
            W2.Vary = W1.Vary
            W2.X = W1.X
            W2.Y = W1.Y

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Copies stage water data from DS1 into every stage of DS2. The source index is clamped to
    ''' DS1's stage count. For example, if DS1 has N = 2 and DS2 has 4, DS2 stages 3 and 4 both
    ''' receive DS1 stage 2.
    ''' </summary>
    Sub CopyWaterStageStatus(ByRef DS1 As DesignSection, ByRef DS2 As DesignSection)
        Dim N As Integer = DS1.GetNumberOfStages
        Dim I1 As Integer

        For [iS] = 0 To DS2.GetNumberOfStages
            I1 = Math.Min([iS], N)
            DS1.Stages(I1).Water.CopyTo(DS2.Stages([iS]).Water, True, True)
        Next
    End Sub


    Sub CopyWaterCustomSurfacesFor2ndWall(DS As DesignSection)
        On Error Resume Next

        If DS.UseRightWall Then
        End If
    End Sub

    ''' <summary>
    ''' Returns the flat elevation Z, or the custom surface height at X when UseCustomSurface is
    ''' set. If Y_Surface throws, the exception is swallowed and Z is returned instead.
    ''' </summary>
    Function Y_water(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double, ByVal Xwall As Double) As Double
        Dim TMP As Double = GWT.Z
        Try
            If GWT.UseCustomSurface Then TMP = GWT.CustomSurface.Y_Surface(X)
        Catch ex As Exception

        End Try
        Y_water = TMP
    End Function
    ''' <summary>
    ''' Same lookup as the overload above: custom surface height at X, falling back to Z when the
    ''' surface is not used or fails.
    ''' </summary>
    Function Y_water(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double) As Double
        Dim TMP As Double = GWT.Z
        Try
            If GWT.UseCustomSurface Then TMP = GWT.CustomSurface.Y_Surface(X)
        Catch ex As Exception

        End Try
        Y_water = TMP
    End Function
    ''' <summary>
    ''' Same lookup again, for callers that have no stage number.
    ''' </summary>
    Function Y_water(ByRef GWT As GroundWaterStageData, ByVal X As Double) As Double
        Dim TMP As Double = GWT.Z
        Try
            If GWT.UseCustomSurface Then TMP = GWT.CustomSurface.Y_Surface(X)
        Catch ex As Exception

        End Try
        Y_water = TMP
    End Function

    ''' <summary>
    ''' Draws one stage's water table. A custom surface is drawn by CustomSurface.Draw with the
    ''' first design section's water settings. Otherwise a horizontal line at Z is drawn across the
    ''' graph width, or across XcL1 to XcR1 when UseCustomXLIMs is set, with two water marks on it.
    ''' </summary>
    Sub DrawGroundWaterTable(
                             ByRef g As Graphics,
                             ByVal MyWT As GroundWaterStageData,
                             ByVal MyST As Stage,
                             ByVal MyStage As Integer,
                             ByVal Xo As Integer, ByVal Yo As Integer,
                             ByRef MyG As GraphSetting,
                             ByVal MyI As ProjectInformation,
                             ByRef UseCustomXLIMs As Boolean, ByRef XcL1 As Double, ByRef XcR1 As Double,
                             ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFontC As Font
                             )

        Dim x1 As Integer, y1 As Integer
        Dim x2 As Integer, y2 As Integer
        Dim MyPen As Pen = New Pen(Color.DimGray)
        Dim MyBrush As New SolidBrush(Color.LightBlue)
        Dim MyBrushTextB As New SolidBrush(Color.Blue)

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        ' With transparency on, TranLevel replaces the alpha channel and RGB is kept.
        If ShowTransparentB Then
            MyPen.color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
            MyBrush.color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)

        End If

        ' If Draw throws, the exception is swallowed and Exit Sub is skipped, so the code falls
        ' through and draws the flat line at Z instead.
        Try
            If MyWT.UseCustomSurface Then
                MyWT.CustomSurface.Draw(g, Xo, Yo, MyI, MOD_3D_Project.DesignSections(0).WaterSettings(0), MyG, ModMain.MyFontSmall)
                MyPen.Dispose()
                MyBrush.Dispose()
                MyBrushTextB.Dispose()
                Exit Sub
            End If
        Catch ex As Exception

        End Try
        Dim Xmin As Double
        Dim Ymin As Double
        Dim DirX As Integer, DirY As Integer

        ' With ReverseX, the origin moves to Xmax and the direction flips. For example, with Xo
        ' 50, ScaleX 5 and x = 10, normal mapping from Xmin 0 gives 50 + 10*5 = 100. Reversed from
        ' Xmax 40, it gives 50 + (10-40)*(-1)*5 = 200.
        If Not MyG.ReverseX Then
            DirX = 1
            Xmin = MyG.Xmin
        Else
            DirX = -1
            Xmin = MyG.Xmax
        End If

        If Not MyG.ReverseY Then
            DirY = 1
            Ymin = MyG.Ymin
        Else
            DirY = -1
            Ymin = MyG.Ymax
        End If

        MyPen.Width = 1

        ' Screen X is Xo plus the distance from the chosen origin, times the direction and the
        ' scale. The Double result is rounded into the Integer.
        x1 = Xo + (MyG.Xmin - Xmin) * DirX * ScaleX
        If UseCustomXLIMs Then
            x1 = Xo + (XcL1 - Xmin) * DirX * ScaleX
        End If
        y1 = Yo + (MyWT.Z - Ymin) * DirY * ScaleY

        y2 = y1
        x2 = Xo + (MyG.Xmax - Xmin) * DirX * ScaleX
        If UseCustomXLIMs Then
            x2 = Xo + (XcR1 - Xmin) * DirX * ScaleX
        End If

        ' The pen is recoloured blue here, so alpha must be applied again for transparency.
        MyPen.Color = Color.Blue
        If ShowTransparentB Then
            MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
            MyBrush.color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
            MyBrushTextB.color = Color.FromArgb(TranLevel, MyBrushTextB.Color.R, MyBrushTextB.Color.G, MyBrushTextB.Color.B)

        End If

        ' A table above MyI.Top or below MyI.Bottom is not drawn at all. The early exit still
        ' disposes the pens and brushes.
        If MyWT.Z > MyI.Top Or MyWT.Z < MyI.Bottom Then
            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrushTextB.Dispose()
            Exit Sub
        End If


        ' A dashed line shows that WaterIsPluggedLeft is set.
        If MyST.WaterIsPluggedLeft Then
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
        End If
        g.DrawLine(MyPen, x1, y1, x2, y2)

        'fill mark
        Dim MyW As String
        ' Marks and optional labels sit at one quarter and three quarters of the line's length.
        ' Each label shows Z to one decimal place followed by the length unit.
        Dim MyX As Integer = x1 + (x2 - x1) / 4
        DrawWaterMark(g, MyX, (y1 + y2) / 2, ShowTransparentB, TranLevel)
        If ModMain.Show_WaterElevations Then
            MyW = Math.Round(MyWT.Z, 1) & " " & MyI.UnitL
            g.DrawString(MyW, MyFontC, MyBrushTextB, MyX + 20, y1 - 10)
        End If
        MyX = x1 + (x2 - x1) * 3 / 4
        DrawWaterMark(g, MyX, (y1 + y2) / 2, ShowTransparentB, TranLevel)
        If ModMain.Show_WaterElevations Then
            MyW = Math.Round(MyWT.Z, 1) & " " & MyI.UnitL
            g.DrawString(MyW, MyFontC, MyBrushTextB, MyX + 20, y1 - 10)
        End If
        MyPen.Dispose()
        MyBrush.Dispose()
        MyBrushTextB.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a water symbol: a filled inverted triangle above MyY and three horizontal dashes below
    ''' it. The size is fixed at 20 pixels. The triangle's apex is at MyY - 4 and its top edge is at
    ''' MyY - 14, from MyX - 10 to MyX + 10.
    ''' </summary>
    Sub DrawWaterMark(ByRef g As Graphics, ByVal MyX As Integer, ByVal MyY As Integer,
                      ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer)
        Dim MyPen As New Pen(Color.Blue)
        Dim MyBrush As New SolidBrush(Color.LightBlue)
        Dim I As Integer
        Dim x1 As Integer, y1 As Integer
        Dim x2 As Integer, y2 As Integer
        Dim Hx As Integer = 4
        Dim MyPath As New GraphicsPath

        If ShowTransparentB Then
            MyPen.color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
            MyBrush.color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
        End If
        Dim MyH As Integer = 20
        x1 = MyX - MyH / 2
        x2 = MyX + MyH / 2
        y1 = MyY - MyH / 2 - Hx
        y2 = MyY - Hx
        MyPath.Reset()
        MyPath.AddLine(MyX, y2, x1, y1)
        MyPath.AddLine(x1, y1, x2, y1)
        MyPath.AddLine(MyX, y2, x1, y1)

        ' FillPath closes the open figure, so the filled area is the triangle between the apex and
        ' the top edge.
        g.FillPath(MyBrush, MyPath)
        g.DrawPath(MyPen, MyPath)

        ' The dashes sit at MyY + 4, + 7 and + 10. Each one shrinks by 3 pixels per side, giving
        ' widths of 20, 14 and 8.
        For I = 0 To 2
            y1 = MyY + Hx + 3 * I
            x1 = MyX - MyH / 2 + 3 * I
            x2 = MyX + MyH / 2 - 3 * I
            g.DrawLine(MyPen, x1, y1, x2, y1)

        Next
    End Sub

    ''' <summary>
    ''' Same symbol, scaled to MyWidth and drawn with the caller's pen and brush. With transparency
    ''' on, their alpha is changed in place, so callers see the modified colours afterwards. With
    ''' MyWidth 20, Hx is 4 and the shape matches the fixed-size overload. The dash step stays 3
    ''' pixels at any width.
    ''' </summary>
    Sub DrawWaterMark(ByRef g As Graphics, ByVal MyX As Integer, ByVal MyY As Integer,
                      ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer,
                      ByVal MyPen As System.Drawing.Pen, ByVal MyBrush As SolidBrush, ByRef MyWidth As Integer)

        Dim I As Integer
        Dim x1 As Integer, y1 As Integer
        Dim x2 As Integer, y2 As Integer
        Dim MyH As Integer = MyWidth
        Dim Hx As Integer = MyWidth / 5
        Dim MyPath As New GraphicsPath


        If ShowTransparentB Then
            MyPen.color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
            MyBrush.color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
        End If
        x1 = MyX - MyH / 2
        x2 = MyX + MyH / 2
        y1 = MyY - MyH / 2 - Hx
        y2 = MyY - Hx
        ' The top edge is drawn here as a separate line, in addition to the path outline below.
        g.DrawLine(MyPen, x1, y1, x2, y1)

        MyPath.Reset()
        MyPath.AddLine(MyX, y2, x1, y1)
        MyPath.AddLine(x1, y1, x2, y1)
        MyPath.AddLine(MyX, y2, x1, y1)

        g.FillPath(MyBrush, MyPath)
        g.DrawPath(MyPen, MyPath)

        For I = 0 To 2
            y1 = MyY + Hx + 3 * I
            x1 = MyX - MyH / 2 + 3 * I
            x2 = MyX + MyH / 2 - 3 * I
            g.DrawLine(MyPen, x1, y1, x2, y1)

        Next
    End Sub

    ''' <summary>
    ''' Draws every ground-water grid point as a 4-pixel cross, red if active and gray if not, with
    ''' an "I, J" label. The DrawMyResults flags 11, 12, 15, 16 and 17 choose the value shown. A
    ''' later flag wins when several are set, and flag 14 selects head only when none of them is
    ''' set.
    ''' </summary>
    Sub DrawGroundWaterGrid(ByRef g As Graphics,
                           ByRef Pw(,) As GroundWaterPoint,
                           ByRef MyG As GraphSetting,
                           ByVal MyI As ProjectInformation,
                           ByVal Xo As Integer, ByVal Yo As Integer)
        Dim I As Integer, J As Integer
        Dim MyCount As Integer
        Dim x1 As Integer, y1 As Integer
        Dim MyPen As New Pen(Color.OrangeRed)
        Dim MyBrush As New SolidBrush(Color.Red)
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim DirX As Integer
        Dim Xmin As Double

        Dim MyX As Single, MyY As Single
        Dim MyFont As New Font("Arial", 6, FontStyle.Regular)
        Dim MyPenV As New Pen(Color.DarkRed) With {.Width = 3}
        Dim s As String
        Dim Sum As Double
        Dim DisplayType As Integer = -1
        If DrawMyResults(11) Then DisplayType = 0
        If DrawMyResults(12) Then DisplayType = 1
        If DrawMyResults(15) Then DisplayType = 2
        If DrawMyResults(16) Then DisplayType = 3
        If DrawMyResults(17) Then DisplayType = 4

        If DisplayType = -1 Then
            If DrawMyResults(14) Then DisplayType = 1
        End If

        If Not MyG.ReverseX Then
            DirX = 1
            Xmin = MyG.Xmin
        Else
            DirX = -1
            Xmin = MyG.Xmax
        End If


        MyPen.Width = 1
        For I = 0 To Pw.GetUpperBound(0)
            For J = 0 To Pw.GetUpperBound(1)
                x1 = Xo + (Pw(I, J).X - Xmin) * DirX * ScaleX
                ' Unlike DrawGroundWaterTable, Y is always measured down from Ymax, so ReverseY is
                ' not applied to grid points.
                y1 = Yo + (MyG.Ymax - Pw(I, J).Y) * ScaleY

                If Pw(I, J).IsActive Then
                    MyPen.Color = Color.Red
                Else
                    MyPen.Color = Color.Gray
                End If
                g.DrawLine(MyPen, x1 - 2, y1 - 2, x1 + 2, y1 + 2)
                g.DrawLine(MyPen, x1 - 2, y1 + 2, x1 + 2, y1 - 2)

                MyCount = Pw(I, J).n
                Sum = 0
                If MyCount > 0 Then
                    For K = 0 To MyCount
                        Sum += Pw(I, J).Fr(K)
                    Next
                    Sum = Pw(I, J).Fr(1)

                End If
                ' Active points label pore pressure, head, total stress, effective stress or
                ' FShyd. Labels are red, or blue when the point has a defined head.
                If Pw(I, J).IsActive Then
                    MyBrush.Color = Color.Red
                    MyX = x1 + 2
                    MyY = y1 - 7
                    If Pw(I, J).DefinedHead Then
                        MyBrush.Color = Color.Blue
                    End If
                    Select Case DisplayType
                        Case 0
                            s = CStr(I) & ", " & J & "=" & Math.Round(Pw(I, J).u, Project3D.GeneralInfo.RoundF)
                        Case 1
                            s = CStr(I) & ", " & J & "=" & Math.Round(Pw(I, J).H, 2)
                        Case 2
                            s = CStr(I) & ", " & J & "=" & Math.Round(Pw(I, J).SVT, Project3D.GeneralInfo.RoundF)           'stress total
                        Case 3
                            s = CStr(I) & ", " & J & "=" & Math.Round(Pw(I, J).SVE, Project3D.GeneralInfo.RoundF)           'stress effective
                        Case 4
                            s = CStr(I) & ", " & J & "=" & Math.Round(Pw(I, J).FShyd, 2)
                        Case Else
                            s = CStr(I) & ", " & J
                    End Select
                    g.DrawString(s, MyFont, MyBrush, MyX, MyY)
                Else

                    ' Inactive points show OnWallIndex in green, unless total or effective stress
                    ' is being displayed, in which case that value replaces it.
                    MyX = x1 + 2
                    MyY = y1 - 7
                    s = CStr(I) & ", " & J & "=" & CStr(Pw(I, J).OnWallIndex)
                    Select Case DisplayType
                        Case 2
                            s = CStr(I) & ", " & J & "=" & Math.Round(Pw(I, J).SVT, Project3D.GeneralInfo.RoundF)
                        Case 3
                            s = CStr(I) & ", " & J & "=" & Math.Round(Pw(I, J).SVE, Project3D.GeneralInfo.RoundF)

                    End Select
                    MyBrush.Color = Color.Green
                    g.DrawString(s, MyFont, MyBrush, MyX, MyY)

                End If

            Next
        Next
        MyFont.Dispose()
        MyPen.Dispose()
        MyPenV.Dispose()
        MyBrush.Dispose()


    End Sub

    ''' <summary>
    ''' Draws a single grid point as a cross with MyVal, rounded to RoundDig digits, in yellow below
    ''' and to the right of it. The point is mapped to the screen the same way as in
    ''' DrawGroundWaterGrid.
    ''' </summary>
    Sub DrawGroundWaterGrid_Point(ByRef g As Graphics,
                           ByRef Pw As GroundWaterPoint,
                           ByRef MyG As GraphSetting,
                           ByVal MyI As ProjectInformation,
                           ByVal Xo As Integer, ByVal Yo As Integer,
                           ByVal MyVal As Double, RoundDig As Integer)
        Dim x1 As Integer, y1 As Integer
        Dim MyPen As New Pen(Color.OrangeRed)
        Dim MyBrush As New SolidBrush(Color.Red)
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim DirX As Integer
        Dim Xmin As Double
        Dim MyX As Single, MyY As Single
        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)

        If Not MyG.ReverseX Then
            DirX = 1
            Xmin = MyG.Xmin
        Else
            DirX = -1
            Xmin = MyG.Xmax
        End If
        MyPen.Width = 1
        x1 = Xo + (Pw.X - Xmin) * DirX * ScaleX
        y1 = Yo + (MyG.Ymax - Pw.Y) * ScaleY

        g.DrawLine(MyPen, x1 - 2, y1 - 2, x1 + 2, y1 + 2)
        g.DrawLine(MyPen, x1 - 2, y1 + 2, x1 + 2, y1 - 2)
        MyX = x1 + 2
        MyY = y1 + 2
        MyBrush.Color = Color.Yellow
        g.DrawString(Math.Round(MyVal, RoundDig), MyFont, MyBrush, MyX, MyY)
    End Sub


End Module
