' Draws a design section's stage view with GDI+. It prints a stage title and hands the sketch to
' UpdateExcavationStages, draws the ground surface series, fills a closed polygon from coordinate
' arrays, centres a section name, and renders the piles and pile caps for the current stage. Pile
' drawing branches on the helical flag and the pile type, and passes each Pile method the matching
' section table: HelicalAnchors, NonHelicalSections or Project3D.StoneColumnSections. Several
' routines read module-level switches such as OptionDrawPaperStyle, Show_XY, Show_Dimensions and
' the Show_Result flags, so these must be set before drawing.
Option Strict Off
Option Explicit On

Imports System.Math
Imports DevExpress.XtraReports.Parameters

Partial Module MOD_DesignSection


    ''' <summary>
    ''' Prints the heading "Stage : N" offset 70 and 30 pixels from the origin, then gives the area
    ''' below it to UpdateExcavationStages.
    ''' </summary>
    Public Sub PrintStageSketch(ByRef MyF As System.Drawing.Printing.PrintPageEventArgs, ByVal MyN As Integer, ByRef MyS As Stage,
                                ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting,
                                ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyWidth As Integer, ByRef MyHeight As Integer,
                                ByVal Show_Env As Boolean, ByVal Fill_Env As Boolean, ByRef DS As DesignSection, ByRef Show_InfoOnSideB As Boolean, ByVal Show_AssumtionsInBottomB As Boolean, ByRef MyDrawMyResults As Boolean(), ByRef DSindex As Integer, ByVal OptShowY As Boolean)

        Dim MyFont As New Font("Arial", 10, FontStyle.Underline)
        Dim MyPen As New Pen(Color.Black)
        Dim TempS As String
        Dim MyBrush As New SolidBrush(Color.Black)

        Dim tmpX, tmpZ As Single


        tmpX = Xo + 70
        tmpZ = Zo + 30
        TempS = "Stage : " & MyN
        MyF.Graphics.DrawString(TempS, MyFont, MyBrush, tmpX, tmpZ)
        MyFont.Dispose()
        MyPen.Dispose()
        MyBrush.Dispose()
        ' Zo is ByRef, so the caller's origin also moves down by 20 pixels; this leaves room for
        ' the title before the sketch's top edge is taken.
        Zo += 20

        Dim X2, Z2 As Integer

        ' The bottom-right corner is computed after the shift. For example, Zo=100 and
        ' MyHeight=500 give Zo=120 and Z2=620, so the sketch keeps its full height below the
        ' title.
        X2 = Xo + MyWidth
        Z2 = Zo + MyHeight

        ' b is the top edge of the sketch and h is a left margin 30 pixels past Xo, kept for the
        ' grid.
        Dim h, b As Integer 'h = space for the grid
        b = Zo
        h = 30 + Xo

        ' The True argument and the trailing False, 0.0, 0.0 are fixed by this caller. The display
        ' flags, result flags and DSindex pass through unchanged.
        UpdateExcavationStages(DS, MyF.Graphics,
                        X2, Z2, MyS, MyI, MyG, MyN, h, b,
                         Show_InfoOnSideB, Show_AssumtionsInBottomB, True, MyDrawMyResults, DSindex, OptShowY, False, 0.0, 0.0)

    End Sub


    ''' <summary>
    ''' Sets the flags on DS.SurfaceSettings(0) before drawing, and those settings stay on DS after
    ''' the call. The X/Y value labels follow the global Show_XY, and paper style forces unmarked
    ''' points.
    ''' </summary>
    Public Sub DrawStageSurface(ByRef g As Graphics,
                              ByVal MyXo As Integer, ByVal MyZo As Integer,
                              ByRef MyS As Stage, ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef DS As DesignSection, ByRef MyFont As Font)

        'draws the Surface

        Dim i As Integer
        Dim imax As Integer

        If Show_XY Then
            DS.SurfaceSettings(0).ShowYvalues = True
            DS.SurfaceSettings(0).ShowXvalues = True
        Else
            DS.SurfaceSettings(0).ShowYvalues = False
            DS.SurfaceSettings(0).ShowXvalues = False
        End If

        ' imax is the upper bound, not the count: a five-point SurfaceL gives 4. DrawDataSeries
        ' receives this last index.
        imax = MyS.SurfaceL.GetUpperBound(0)
        ' MarkStyle is only ever set to no_mark here and is not restored, so it stays that way for
        ' later screen drawings of this section.
        If OptionDrawPaperStyle Then DS.SurfaceSettings(0).MarkStyle = MarkStyleType.no_mark
        DrawDataSeries(g, MyXo, MyZo, DS.SurfaceSettings(0), MyG, MyS.SurfaceL, imax, MyFont)

    End Sub

    ''' <summary>
    ''' Builds a closed path through points 0..nData and fills it with MyFillColor. nData is the
    ''' last index, so Xval and Yval each need nData+1 entries.
    ''' </summary>
    Public Sub FillDataSeries(ByRef g As Graphics, ByRef target As Object,
                              ByVal Xo As Double, ByVal Yo As Double,
                              ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting,
                              ByRef Xval() As Double, ByRef Yval() As Double,
                              ByVal nData As Integer, ByVal MyFillColor As System.Drawing.Color)


        Dim i As Integer
        ' Pixel coordinates are Integers, so with Option Strict Off each converted Double is
        ' implicitly rounded to the nearest whole pixel, halves to even.
        Dim X1, X2, Y1, Y2, X0, Y0 As Integer
        Dim Zoom As Double
        Dim Zoomy As Double
        Zoom = MyG.ScaleX
        Zoomy = MyG.ScaleY

        Dim Xdirection, Ydirection As Integer
        Dim XstartG, YstartG As Double

        Dim Brush1 As New System.Drawing.SolidBrush(Color.Black)

        Try
            Brush1.Color = MyFillColor

            ' A reversed axis starts at its maximum and runs negative. For example, Xmax=10,
            ' Xval=4, Zoom=5 and Xo=100 give X = 100 + (4-10)·(-1)·5 = 130.
            If MyG.ReverseX = False Then
                Xdirection = 1
                XstartG = MyG.Xmin
            Else
                Xdirection = -1
                XstartG = MyG.Xmax
            End If

            If MyG.ReverseY = False Then
                Ydirection = 1
                YstartG = MyG.Ymin
            Else
                Ydirection = -1
                YstartG = MyG.Ymax
            End If

            X1 = Xo + (Xval(0) - XstartG) * Xdirection * Zoom
            Y1 = Yo + (Yval(0) - YstartG) * Ydirection * Zoomy

            ' The first point is kept so that the path can be closed back to it after the loop.
            X0 = X1
            Y0 = Y1

            Dim MyPath1 As New System.Drawing.Drawing2D.GraphicsPath()
            ' Runs from 1 to nData inclusive. With nData=0 only the closing segment from the point
            ' to itself is added, so nothing visible is filled.
            For i = 1 To nData
                X2 = Xo + (Xval(i) - XstartG) * Xdirection * Zoom
                Y2 = Yo + (Yval(i) - YstartG) * Ydirection * Zoomy

                'draw
                MyPath1.AddLine(X1, Y1, X2, Y2)

                'swap
                X1 = X2
                Y1 = Y2
            Next i

            'close the line
            MyPath1.AddLine(X1, Y1, X0, Y0)
            ' FillPath closes the outline itself; the explicit closing line above just makes the
            ' last edge part of the path.
            g.FillPath(Brush1, MyPath1)
            MyPath1.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Brush1.Dispose()
    End Sub

    ''' <summary>
    ''' Centres the text horizontally over a span of MyWidth starting at myXo-20, 60 pixels above
    ''' MyYo. For example, myXo=100, MyWidth=400 and a text width of 80 give tmpX = 80+200-40 = 240.
    ''' </summary>
    Public Sub DrawSectionName(ByRef g As System.Drawing.Graphics, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByVal myXo As Integer, ByVal MyYo As Integer, ByRef TempS As String, ByRef MyFont As Font)
        Dim myBrush As New SolidBrush(Color.Black)
        Dim tmpSize As SizeF
        Dim tmpX As Integer
        Dim tmpY As Integer

        tmpSize = g.MeasureString(TempS, MyFont)

        tmpY = MyYo - 60
        ' MyWidth / 2 is floating-point division, and the total is rounded when stored in the
        ' Integer.
        tmpX = (myXo - 20) + (MyWidth / 2) - (tmpSize.Width / 2)

        g.DrawString(TempS, MyFont, myBrush, tmpX, tmpY)
        myBrush.Dispose()
    End Sub


    ''' <summary>
    ''' For each pile it draws in this order: the cylinder result overlay, the body and plate
    ''' overlay by type, the stone-column stress check, corrosion, capacity, and dimensions. Each
    ''' later layer is painted over the earlier ones.
    ''' </summary>
    Public Sub DrawPileSupports(ByRef g As Graphics, ByRef MySP As List(Of Pile), ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation,
                                ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal SCLLOAD As Double, ByRef StageCur As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection)

        Dim TransparentLevelLocal As Double
        Dim i As Integer

        ' Transparency never goes below ShowTransparentMinSupports. For example, a minimum of 60
        ' with TranLevel1=40 gives 60.
        TransparentLevelLocal = Max(ShowTransparentMinSupports, TranLevel1)

        For i = 0 To MySP.Count - 1
            ' In paper style the transparency becomes 150 and piles inactive in the current stage
            ' are skipped. On screen, inactive piles are still drawn.
            If OptionDrawPaperStyle Then
                'draw piles with transparency: 
                TransparentLevelLocal = 150
                If Not MySP(i).MyPile.IsActive(StageCur) Then
                    Continue For
                End If
            End If

            ' The cylinder overlay is chosen by IsHelical, but the body by GeneralType. A
            ' GeneralType outside the three cases still gets the overlay, corrosion, capacity and
            ' dimensions, but no body or plate drawing.
            If MySP(i).IsHelical Then
                MySP(i).ControlResultDrawingsCylinder(g, HelicalAnchors(MySP(i).MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates)
            Else
                ' Non-helical piles also index HelicalAnchors by MyPile.Index, so that list needs
                ' an entry at every pile's index.
                MySP(i).ControlResultDrawingsCylinderNH(g, HelicalAnchors(MySP(i).MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates)
            End If

            Select Case MySP(i).MyPile.GeneralType
                Case PileType.Helical_Pile
                    MySP(i).Draw(g, HelicalAnchors(MySP(i).MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)
                    MySP(i).ControlResultDrawingsPlates(g, HelicalAnchors(MySP(i).MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates)
                Case PileType.Auger_cast_pile
                    ' Auger-cast bodies come from the NonHelicalSections table rather than
                    ' HelicalAnchors.
                    MySP(i).MyPile.DrawNH(g, NonHelicalSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)
                    MySP(i).ControlResultDrawingsPlatesNH(g, HelicalAnchors(MySP(i).MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates)
                Case PileType.StoneColumn
                    MySP(i).MyPile.DrawStoneColumn(g, Project3D.StoneColumnSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)

                    ' The stone-column stress check needs both the design section and this stage
                    ' to be calculated, because it draws from the pile's MyRes results.
                    If ShowStressCheckB Then
                        If DS.IsCalculated And DS.Stages(StageCur).IsCalculated Then
                            MySP(i).MyPile.DrawStoneColumnStressCheck(g, MySP(i).MyRes, StageCur, MyXo, MyYo, MyG, MyFont)
                        End If
                    End If
                    MySP(i).ControlResultDrawingsPlatesNH(g, HelicalAnchors(MySP(i).MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates)
            End Select

            'Draw Corrosion
            If DS.IsCalculated Then
                MySP(i).DrawCorrosion(g, HelicalAnchors(MySP(i).MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)
            End If

            MySP(i).DrawCapacity(g, HelicalAnchors(MySP(i).MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates, False, Show_ResultAllGEOvalues)

            ' The dimension routine and its section table follow IsHelical, not GeneralType.
            If Show_Dimensions Then
                If MySP(i).IsHelical Then
                    MySP(i).MyPile.DrawDimensions(g, HelicalAnchors(MySP(i).MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)
                Else
                    MySP(i).MyPile.DrawDimensionsNH(g, NonHelicalSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)
                End If
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Draws every footing for the current stage. The y-limit options and bounds are forwarded to
    ''' Footing.Draw, together with a fixed False argument and DS.
    ''' </summary>
    Public Sub DrawPileCaps(ByRef g As Graphics, ByRef MyFT As List(Of Footing), ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation,
                                ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal SCLLOAD As Double, ByRef StageCur As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection, ByRef OptConsiderYlims As Boolean, ByRef y1Min As Double, ByRef y1Max As Double)

        'draw footing
        If MyFT.Count <> 0 Then
            For i As Integer = 0 To MyFT.Count - 1
                MyFT(i).Draw(g, MyG, StageCur, MyXo, MyYo, MyI, OptConsiderYlims, y1Min, y1Max, False, DS)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Draws a single pile using the same layering as DrawPileSupports, but branches only on
    ''' IsHelical, so stone columns take the non-helical path. No stress check or corrosion is
    ''' drawn, and the capacity drawing uses the caller's critical-failure and all-GEO options.
    ''' </summary>
    Public Sub DrawPile(ByRef g As Graphics, ByVal MySP As Pile, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation,
                        ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal SCLLOAD As Double, ByRef StageCur As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection, ByRef OptShowOnlyCriticalFailureB As Boolean, ByRef OptShow_AllGEOvalues As Boolean)

        Dim TransparentLevelLocal As Double

        TransparentLevelLocal = Max(ShowTransparentMinSupports, TranLevel1)
        If OptionDrawPaperStyle Then
            'draw piles with transparency: 
            TransparentLevelLocal = 150
            ' In paper style an inactive pile ends the call before anything is drawn.
            If Not MySP.MyPile.IsActive(StageCur) Then
                Exit Sub
            End If
        End If

        If MySP.IsHelical Then
            MySP.ControlResultDrawingsCylinder(g, HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates)
            MySP.Draw(g, HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)
            MySP.ControlResultDrawingsPlates(g, HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates)
        Else
            MySP.ControlResultDrawingsCylinderNH(g, HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates)
            MySP.MyPile.DrawNH(g, NonHelicalSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)
            MySP.ControlResultDrawingsPlatesNH(g, HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates)
        End If

        MySP.DrawCapacity(g, HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, MyFont, SCLLOAD, DS, Show_ResultTension, Show_ResultCylinder, Show_ResultPlates, OptShowOnlyCriticalFailureB, OptShow_AllGEOvalues)

        If Show_Dimensions Then
            If MySP.IsHelical Then
                MySP.MyPile.DrawDimensions(g, HelicalAnchors(MySP.MyPile.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)
            Else
                MySP.MyPile.DrawDimensionsNH(g, NonHelicalSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TransparentLevelLocal, ShowStressCheckB, ResultOptionB, MyFont)
            End If
        End If

    End Sub



End Module
