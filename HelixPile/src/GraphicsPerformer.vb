''' <summary>
''' Chooses and feeds the drawing class for a pile's cross-section or side view, picked by
''' section.SectionType, and finds which stored length segment holds a position. addL must run
''' first: it stores the free and fixed lengths and turns the relative position into the distance
''' Lposition. DrawSectionPlot tests Lposition against the grout, excavation and concrete lengths to
''' decide which layers exist at the cut. Absent layers are switched off by zeroing their sizes,
''' directly or through 0/1 factors, so the drawing classes skip them. addLandIndex stores the
''' segment list read by SectionIndex and Lindex.
''' </summary>
Friend Class GraphicsPerformer
    Dim Lfree As Single
    Dim Lfixed As Single
    Dim position As Single
    Dim Lposition As Single
    Dim Li As New List(Of Lsection)
    Dim Lpile As Single = 0.0F
    Sub addL(ByVal Lfree As Single, ByVal Lfixed As Single, ByVal position As Single)
        Me.Lfree = Lfree
        Me.Lfixed = Lfixed
        Me.position = position
        ' Example: Lfree 2, Lfixed 8 and position 0.25 give Lposition = 0.25 * 10 = 2.5.
        Lposition = position * (Lfree + Lfixed)
    End Sub

    Sub DrawSectionPlot(ByRef section As Helical_Anchor, ByRef illustration As System.Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics, ByVal HasGrout As Boolean, ByVal HasDifferentLgrout As Boolean, ByVal Dgrout As Single, ByVal Lgrout As Single, ByVal Lex As Single, ByVal LrcONLY As Double)
        Dim conv As Double = MOD_3D_Project.GeneralInfo.ConvDX
        Dim Dforscale As Single = section.Dp
        If HasGrout Then
            ' The scale takes the grout diameter before the cut test may zero it, so sections
            ' along the same pile keep one scale whether or not grout shows.
            Dforscale = Math.Max(Dgrout, section.Dp)
            If HasDifferentLgrout Then
                ' With its own grout length, grout shows only where Lgrout <= Lposition <= Lfixed;
                ' otherwise it shows up to Lfixed.
                If Lposition > Lfixed Or Lposition < Lgrout Then
                    Dgrout = 0.0F
                End If
            Else
                If Lposition > Lfixed Then
                    Dgrout = 0.0F
                End If
            End If
        Else
            Dgrout = 0.0F
        End If
        Dim noExcavation As Single = 1.0F
        Dim noRc As Single = 1.0F
        ' Read before the branch below; the factor noExcavation zeroes it in the drawing inputs
        ' when the outer pipe is absent at this cut.
        Dim DexNoRC As Double = section.ExternalPipe.Dp
        Dim Dpipe As Double = section.Dp
        If section.HasExternalPipe Then
            noRc = 0.0F
            Dforscale = Math.Max(Dforscale, section.ExternalPipe.Dp)
            ' The outer pipe exists only in the last Lex of the pile. With total length 10 and Lex
            ' 3 the threshold is 7, so Lposition 2.5 draws no pipe.
            If Lposition < Lfree + Lfixed - Lex Then
                noExcavation = 0.0F
            End If
        ElseIf section.HasExternalRC Then
            noExcavation = 0.0F
            Dforscale = Math.Max(Dforscale, section.RC.H)
            ' Concrete uses the same last-Lex rule; below the threshold, noRc zeroes its diameter,
            ' cover, bar count and bar size, so draw skips the disc and the loop draws no bars.
            If Lposition < Lfree + Lfixed - Lex Then
                noRc = 0.0F
            End If
            ' Near the end, inside LrcONLY, only concrete is drawn. Total 10, LrcONLY 1.5 and
            ' Lposition 9 leave 1 < 1.5, so the pile core is zeroed.
            If LrcONLY > 0 AndAlso Lfree + Lfixed - Lposition < LrcONLY Then
                Dpipe = 0.0
            End If
        Else
            noRc = 0.0F
            noExcavation = 0.0F
        End If
        Dim s As Integer = section.SectionType
' Each case follows the same order: define binds the picture box, inputDrawdata and the optional
' concrete data fill the fields, and then rendering paints. Only the first RStop entry supplies
' the concrete cover, bar count and bar size. Lengths are multiplied by conv only here, after all
' comparisons were made in pile units.
Select Case s
            Case 0
                Dim myPipe As New GraphicsHelicalPipe
                myPipe.define(illustration, illustration.BackColor, False, 0)
                myPipe.inputDrawdata(Dforscale * conv, Dpipe * conv, section.Tp * conv, Dgrout * conv, noExcavation * DexNoRC * conv, noExcavation * section.ExternalPipe.Tp * conv)
                If section.HasExternalRC Then myPipe.inputDrawdata_RC(noRc * section.RC.H * conv, noRc * section.RC.RStop(0).C * conv, noRc * section.RC.RStop(0).N, noRc * section.RC.RStop(0).R.D * conv)
                myPipe.rendering(graphics)
            Case 1
                Dim mySolidBox As New GraphicsHelicalSolidSquare
                mySolidBox.define(illustration, illustration.BackColor, False, 0)
                ' The solid square takes no wall thickness, so section.Tp is not passed.
                mySolidBox.inputDrawdata(Dforscale * conv, Dpipe * conv, Dgrout * conv, noExcavation * DexNoRC * conv, noExcavation * section.ExternalPipe.Tp * conv)
                If section.HasExternalRC Then mySolidBox.inputDrawdata_RC(noRc * section.RC.H * conv, noRc * section.RC.RStop(0).C * conv, noRc * section.RC.RStop(0).N, noRc * section.RC.RStop(0).R.D * conv)
                mySolidBox.rendering(graphics)
            Case 2
                Dim myHollowBox As New GraphicsHelicalHollowSquare
                myHollowBox.define(illustration, illustration.BackColor, False, 0)
                myHollowBox.inputDrawdata(Dforscale * conv, Dpipe * conv, section.Tp * conv, Dgrout * conv, noExcavation * DexNoRC * conv, noExcavation * section.ExternalPipe.Tp * conv)
                If section.HasExternalRC Then myHollowBox.inputDrawdata_RC(noRc * section.RC.H * conv, noRc * section.RC.RStop(0).C * conv, noRc * section.RC.RStop(0).N, noRc * section.RC.RStop(0).R.D * conv)
                myHollowBox.rendering(graphics)
        End Select
    End Sub

    Sub DrawSidePlot(ByRef section As Helical_Anchor, ByRef illustration As System.Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics, ByVal HasGrout As Boolean, ByVal HasDifferentLgrout As Boolean, ByVal Dgrout As Single, ByVal Lgrout As Single, ByVal Lex As Single, ByVal scaletofit As Boolean)
        Dim conv As Double = MOD_3D_Project.GeneralInfo.ConvDX
        Dim i As Integer
        Dim Dforscale As Single = section.Dp
        ' Helix plates widen the side view, each counted at 0.6 of its diameter. When MyPlates has
        ' an upper bound of 1 or less, plate 0 stands in for every helix. If Nhelix is zero, the
        ' loop does not run.
        For i = 1 To section.Nhelix
            If UBound(section.MyPlates) > 1 Then
                Dforscale = Math.Max(Dforscale, 0.6 * section.MyPlates(i - 1).Dh)
            Else
                Dforscale = Math.Max(Dforscale, 0.6 * section.MyPlates(0).Dh)
            End If
        Next
        If HasGrout = False Then
            Dgrout = 0.0F
        Else
            Dforscale = Math.Max(Dforscale, Math.Max(Dgrout, section.Dp))
        End If
        Dim noExcavation As Single = 1.0F
        Dim noRc As Single = 1.0F
        ' Unlike the cross-section, the side view switches the outer pipe and concrete on by
        ' presence alone; where they start along the pile is left to Lex inside the drawing class.
        If section.HasExternalPipe = False Then noExcavation = 0.0F Else Dforscale = Math.Max(Dforscale, section.ExternalPipe.Dp)
        If section.HasExternalRC = False Then noRc = 0.0F Else Dforscale = Math.Max(Dforscale, section.RC.H)
        If HasDifferentLgrout = False Then Lgrout = 0.0F
        ' The full pile length spans 80% of the picture height. A height of 500 and a length of 10
        ' give 40 pixels per unit.
        Dim scaleL As Single = 0.8 * illustration.Height / (Lfree + Lfixed)
        Dim scaleD As Single
        ' Fit mode makes the widest part span a quarter of the picture width. Otherwise, widths
        ' use the length scale, so proportions stay true.
        If scaletofit = True Then
            scaleD = 0.25 * illustration.Width / (Dforscale * conv)
        Else
            scaleD = scaleL
        End If

        Select Case section.SectionType
            Case 2
                Dim myPipe As New GraphicsHelicalHollowSquareSide
                myPipe.define(illustration, illustration.BackColor, False, 0)
                ' Lengths go in unconverted while diameters and thicknesses are multiplied by
                ' conv, matching scaleL and scaleD.
                myPipe.inputDrawdata(section.Dp * conv, Lfree, Lfixed, position, section.Tp * conv, Dgrout * conv, Lgrout, noExcavation * section.ExternalPipe.Dp * conv, noExcavation * section.ExternalPipe.Tp * conv, Lex, noRc * section.RC.H * conv, scaleD, scaleL, section.InitialOffset, section.MyPlates, section.Nhelix)
                myPipe.rendering(graphics)
            Case 1
                Dim myPipe As New GraphicsHelicalSolidSquareSide
                myPipe.define(illustration, illustration.BackColor, False, 0)
                myPipe.inputDrawdata(section.Dp * conv, Lfree, Lfixed, position, Dgrout * conv, Lgrout, noExcavation * section.ExternalPipe.Dp * conv, noExcavation * section.ExternalPipe.Tp * conv, Lex, noRc * section.RC.H * conv, scaleD, scaleL, section.InitialOffset, section.MyPlates, section.Nhelix)
                myPipe.rendering(graphics)
            Case 0
                Dim myPipe As New GraphicsHelicalPipeSide
                myPipe.define(illustration, illustration.BackColor, False, 0)
                myPipe.inputDrawdata(section.Dp * conv, Lfree, Lfixed, position, section.Tp * conv, Dgrout * conv, Lgrout, noExcavation * section.ExternalPipe.Dp * conv, noExcavation * section.ExternalPipe.Tp * conv, Lex, noRc * section.RC.H * conv, scaleD, scaleL, section.InitialOffset, section.MyPlates, section.Nhelix)
                myPipe.rendering(graphics)
        End Select
    End Sub

    Sub addLandIndex(ByVal L As List(Of Lsection))
        ' Stores the caller's list itself, so later changes to it show here. Lpile becomes the sum
        ' of all segment lengths dL, and an empty list gives 0.
        Li = L
        Lpile = 0.0F
        For i = 1 To Li.Count
            Lpile = Li(i - 1).dL + Lpile
        Next
    End Sub
    ''' <summary>
    ''' Returns NonHelicalIndex of the first segment whose inclusive range [Li, Lf] holds the
    ''' position, so a shared boundary matches the earlier segment. If none matches, the untyped
    ''' result stays Nothing.
    ''' </summary>
    Function SectionIndex(lposition)
        For i = 1 To Li.Count
            If lposition <= Li(i - 1).Lf And lposition >= Li(i - 1).Li Then
                SectionIndex = Li(i - 1).NonHelicalIndex
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Same search as SectionIndex, but returns the zero-based list index of the match, or Nothing
    ''' if none matches.
    ''' </summary>
    Function Lindex(lposition)
        For i = 1 To Li.Count
            If lposition <= Li(i - 1).Lf And lposition >= Li(i - 1).Li Then
                Lindex = i - 1
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Late-bound overload: it works for any object that has a DrawSection method taking the
    ''' picture box and graphics.
    ''' </summary>
    Sub DrawSectionPlot(ByRef section As Object, ByRef illustration As Object, ByRef graphics As Object)
        section.DrawSection(illustration, graphics)
    End Sub
    Sub DrawEmpty(ByRef illustration As System.Windows.Forms.PictureBox, ByRef graphics As System.Drawing.Graphics)
        ' Fills the whole drawing surface with the picture box's background colour, leaving a
        ' blank view.
        graphics.Clear(illustration.BackColor)
    End Sub
End Class
