Friend Class FRM_FEslabVisualizer
    ''' <summary>
    ''' Project whose systematic3d walls fill the slab list and are looked up by tag when the graph
    ''' is drawn.
    ''' </summary>
    Dim Projectref As Project3D_Deep
    ''' <summary>
    ''' Sampled result at each of the sec+1 points along the section line, kept in step with L by
    ''' index and read again by Button1_Click.
    ''' </summary>
    Dim Values() As Double
    ''' <summary>
    ''' Distance of each sample point from the section's start point, the second array handed to the
    ''' graph curve.
    ''' </summary>
    Dim L() As Double
    Public Sub New(ByRef Project As Project3D_Deep)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CorrelationValuePicker1.showPanel(False)
        ' Must be set before UpdateCBX, which reads the wall list from it.
        Projectref = Project
        UpdateCBX()
        If Me.CBX_slabTags.Items.Count > 0 Then
            ' Selecting an item raises CBX_slabTags_SelectedIndexChanged, so the first slab's
            ' graph is drawn here.
            Me.CBX_slabTags.SelectedIndex = 0
        Else
            ' With no walls there is nothing to plot, so the input groups are disabled.
            Me.GroupBox2.Enabled = False
            Me.gr.Enabled = False
            Me.GroupBox4.Enabled = False
        End If
        ' This raises ComboBox2_SelectedIndexChanged, which redraws for the chosen quantity only
        ' if a slab is already selected.
        CBX_displayed.SelectedIndex = 0


    End Sub
    ''' <summary>
    ''' Tags are added in wall index order, and ExportStressGraph finds the slab again from the tag
    ''' through getComponent.
    ''' </summary>
    Sub UpdateCBX()
        Me.CBX_slabTags.Items.Clear()
        For i = 0 To Projectref.systematic3d.walls.Count - 1
            Me.CBX_slabTags.Items.Add(Projectref.systematic3d.walls(i).tag)
        Next
    End Sub

    Private Sub CBX_slabTags_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_slabTags.SelectedIndexChanged

        With CBX_slabTags
            Dim Tag As String = .SelectedItem
            Call ExportStressGraph(Tag)
            .SelectedItem = Tag

        End With

    End Sub
    ''' <summary>
    ''' Samples sec+1 evenly spaced points on a straight line between two points given in the slab's
    ''' own coordinates, evaluates the chosen quantity at each and plots the values against distance
    ''' along the line.
    ''' </summary>
    Sub ExportStressGraph(ByRef tag As String)

        Dim slab As FEslab3D = Projectref.systematic3d.getComponent(tag)
        Dim sec As Integer = 20
        Dim i As Integer

        ' The arrays are resized before the inputs are checked, so on invalid input they hold 21
        ' zeros while the old curve stays on the graph.
        ReDim Values(sec)
        ReDim L(sec)
        Dim VALUES1 As New List(Of Double)
        ' Or evaluates both sides, and both coordinates of each point must be numeric.
        If IsNumeric(txt_x1.Text) = False Or IsNumeric(txt_y1.Text) = False Then Exit Sub
        If IsNumeric(txt_x2.Text) = False Or IsNumeric(txt_y2.Text) = False Then Exit Sub
        ' Global point = slab origin (xp(0), yp(0), zp(0)) + x*dir1 + y*dir2; for example origin
        ' (0,0,0), dir1 (1,0,0), dir2 (0,1,0), x1=2, y1=1 gives (2,1,0). The text is converted
        ' implicitly to Double.
        Dim startx As Double = slab.xp(0) + txt_x1.Text * (slab.dir1(0)) + txt_y1.Text * (slab.dir2(0))
        Dim starty As Double = slab.yp(0) + txt_x1.Text * (slab.dir1(1)) + txt_y1.Text * (slab.dir2(1))
        Dim startz As Double = slab.zp(0) + txt_x1.Text * (slab.dir1(2)) + txt_y1.Text * (slab.dir2(2))

        Dim endx As Double = slab.xp(0) + txt_x2.Text * (slab.dir1(0)) + txt_y2.Text * (slab.dir2(0))
        Dim endy As Double = slab.yp(0) + txt_x2.Text * (slab.dir1(1)) + txt_y2.Text * (slab.dir2(1))
        Dim endz As Double = slab.zp(0) + txt_x2.Text * (slab.dir1(2)) + txt_y2.Text * (slab.dir2(2))


        For i = 0 To sec
            ' Linear interpolation: i=0 is the start, i=sec the end, and with sec=20, i=10 is the
            ' midpoint.
            Dim currentsecX As Double = startx + i * (endx - startx) / sec
            Dim currentsecY As Double = starty + i * (endy - starty) / sec
            Dim currentsecz As Double = startz + i * (endz - startz) / sec

            ' Chosen by the displayed item's text, and the title is set again on every pass. If no
            ' text matches, Values(i) keeps the zero from ReDim.
            If CBX_displayed.SelectedItem = "N11" Then
                CorrelationValuePicker1.XAxisTitle = "Axial Force N11 (" & Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & ")"
                Values(i) = slab.getN11slabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "N22" Then
                CorrelationValuePicker1.XAxisTitle = "Axial Force N22 (" & Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & ")"
                Values(i) = slab.getN22slabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "N12" Then
                CorrelationValuePicker1.XAxisTitle = "Axial Force N12 (" & Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & ")"
                Values(i) = slab.getN12slabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "M11" Then
                CorrelationValuePicker1.XAxisTitle = "Moment M11"
                Values(i) = slab.getM11slabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "M12" Then
                CorrelationValuePicker1.XAxisTitle = "Moment M12"
                Values(i) = slab.getM12slabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "M22" Then
                CorrelationValuePicker1.XAxisTitle = "Moment M22"
                Values(i) = slab.getM22slabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "Q13" Then
                CorrelationValuePicker1.XAxisTitle = "Shear Force Q13 (" & Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & ")"
                Values(i) = slab.getQ1slabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "Q23" Then
                CorrelationValuePicker1.XAxisTitle = "Shear Force Q23 (" & Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & ")"
                Values(i) = slab.getQ2slabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "ux global" Then
                CorrelationValuePicker1.XAxisTitle = "displacement ux_global (" & Project3D.GeneralInfo.UnitD & ")"
                Values(i) = slab.getUxGslabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "uy global" Then
                CorrelationValuePicker1.XAxisTitle = "displacement uy_global (" & Project3D.GeneralInfo.UnitD & ")"
                Values(i) = slab.getUyGslabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "uz global" Then
                CorrelationValuePicker1.XAxisTitle = "displacement uz_global (" & Project3D.GeneralInfo.UnitD & ")"
                Values(i) = slab.getUzGslabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "rx global" Then
                CorrelationValuePicker1.XAxisTitle = "displacement rx_global (rad)"
                Values(i) = slab.getRxGslabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "ry global" Then
                CorrelationValuePicker1.XAxisTitle = "displacement ry_global (rad)"
                Values(i) = slab.getRyGslabValue(currentsecX, currentsecY, currentsecz)

            ElseIf CBX_displayed.SelectedItem = "rz global" Then
                CorrelationValuePicker1.XAxisTitle = "displacement rz_global (rad)"
                Values(i) = slab.getRzGslabValue(currentsecX, currentsecY, currentsecz)

            End If
            ' Straight-line distance from the start. For a start at (2,1,0) and an end at (6,4,0),
            ' L(20)=5 and L(10)=2.5.
            L(i) = Math.Sqrt((currentsecz - startz) ^ 2 + (currentsecX - startx) ^ 2 + (currentsecY - starty) ^ 2)
        Next

        Me.CorrelationValuePicker1.clearCurves()
        ' Values is passed first and L second, matching the X axis title, which names the plotted
        ' quantity.
        Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve("", Color.Black, Me.Values, Me.L))

    End Sub
    Private Sub BTN_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_close.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Redraws only while a slab is selected, so ExportStressGraph always gets a tag.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_displayed.SelectedIndexChanged
        If CBX_slabTags.Items.Count > 0 Then
            If CBX_slabTags.SelectedIndex > -1 Then
                With CBX_slabTags
                    Dim Tag As String = .SelectedItem
                    Call ExportStressGraph(Tag)
                    .SelectedItem = Tag

                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies one "value   distance" pair per line. It relies on ExportStressGraph having already
    ''' allocated Values and L.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim v As String = ""
        For i = 0 To Values.GetUpperBound(0)
            v = v & Values(i) & "   " & L(i) & Environment.NewLine
        Next
        My.Computer.Clipboard.SetText(v)
    End Sub
End Class
