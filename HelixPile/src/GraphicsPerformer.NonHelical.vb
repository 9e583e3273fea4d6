''' <summary>
''' Section and side views of non-helical piles (sections from NonHelicalSections) and stone columns
''' (Project3D.StoneColumnSections), built from the pile's Lsection list as the helical views are.
''' </summary>
Partial Friend Class GraphicsPerformer
    ''' <summary>
    ''' Cross-section at depth fraction position of the pile length (0 head, 1 tip); tapered
    ''' segments are drawn at the local fraction of their length.
    ''' </summary>
    Sub DrawSectionPlotNH(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByVal position As Single, ByRef SP As MOD_Helical.Helical_Pile)
        If Li Is Nothing OrElse Li.Count = 0 OrElse Lpile <= 0 Then DrawEmpty(illustration, graphics) : Exit Sub
        Dim depth As Single = Math.Max(0.0F, Math.Min(Lpile, position * Lpile))
        Dim k As Integer = Lindex(depth)
        Dim s As Lsection = Li(k)
        Dim pct As Single = If(s.dL > 0, (depth - s.Li) / s.dL, 1.0F)
        MOD_3D_Project.NonHelicalSections(s.NonHelicalIndex).DrawSection(illustration, graphics, pct, s.PreviousSection, s.IsTampered)
    End Sub

    Sub DrawSidePlotNH(ByRef SP As MOD_Helical.Helical_Pile, ByRef illustration As PictureBox, ByRef graphics As Graphics, ByVal L As List(Of Lsection), ByVal position As Single, ByVal scaletofit As Boolean)
        DrawSideSegments(illustration, graphics, L, position, scaletofit, False)
    End Sub

    Sub DrawSidePlotStoneC(ByRef SP As MOD_Helical.Helical_Pile, ByRef illustration As PictureBox, ByRef graphics As Graphics, ByVal L As List(Of Lsection), ByVal position As Single, ByVal scaletofit As Boolean)
        DrawSideSegments(illustration, graphics, L, position, scaletofit, True)
    End Sub

    ''' <summary>
    ''' Draws every segment into one shared buffer, head at the top, length over 80% of the height;
    ''' the width takes 25% of the picture with scaletofit, else the length scale (as DrawSidePlot).
    ''' </summary>
    Private Sub DrawSideSegments(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByVal L As List(Of Lsection), ByVal position As Single, ByVal scaletofit As Boolean, ByVal IsStoneColumn As Boolean)
        addLandIndex(L)
        If Li Is Nothing OrElse Li.Count = 0 OrElse Lpile <= 0 Then DrawEmpty(illustration, graphics) : Exit Sub
        Dim conv As Double = MOD_3D_Project.GeneralInfo.ConvDX
        Dim Dmax As Single = 0
        For Each s As Lsection In Li
            If IsStoneColumn Then
                Dmax = Math.Max(Dmax, CSng(MOD_3D_Project.Project3D.StoneColumnSections(s.NonHelicalIndex).D))
            Else
                Dmax = Math.Max(Dmax, CSng(MOD_3D_Project.NonHelicalSections(s.NonHelicalIndex).getDside * conv))
            End If
        Next
        Dim scaleL As Single = 0.8 * illustration.Height / Lpile
        Dim scaleD As Single = scaleL
        If scaletofit AndAlso Dmax > 0 Then scaleD = 0.25 * illustration.Width / Dmax
        Dim buf As BufferedGraphics = BufferedGraphicsManager.Current.Allocate(graphics, illustration.DisplayRectangle)
        buf.Graphics.Clear(illustration.BackColor)
        buf.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        For Each s As Lsection In Li
            If IsStoneColumn Then
                ' Stone columns are drawn as plain circular columns, as GeotextileStoneCol does.
                Dim side As New GraphicsTimberCircSide
                side.define(illustration, illustration.BackColor, True, buf)
                Dim SC = MOD_3D_Project.Project3D.StoneColumnSections
                side.inputDrawdata(Lpile, s.dL, s.Li, SC(s.NonHelicalIndex).D, position, scaleD, scaleL, s.IsTampered, If(s.IsTampered, SC(s.PreviousSection).D, 0))
                side.draw()
            Else
                MOD_3D_Project.NonHelicalSections(s.NonHelicalIndex).DrawSide(illustration, graphics, buf, Lpile, s.dL, s.Li, scaleD, scaleL, position, s.IsTampered, s.PreviousSection)
            End If
        Next
        buf.Render(graphics)
        buf.Dispose()
    End Sub
End Class
