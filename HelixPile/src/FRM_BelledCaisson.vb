''' <summary>
''' Dialog that edits the belled-base dimensions of a helical pile passed in by reference and
''' previews the shape. The constructor sets the unit labels and stores the diameter of the last
''' non-helical section, scaled by ConvDX, in Dinitial. Load fills the four boxes from the pile and
''' Dinitial. Every text change redraws the preview, and the Paint handler repeats that drawing so
''' it survives repaints. OK writes three boxes back to the pile, while TXT_Wo only feeds the
''' preview.
''' </summary>
Public Class FRM_BelledCaisson
    Private BelledGraphics As New GraphicsBelledCaisson
    Private PileRef As New MOD_Helical.Helical_Pile
    Private Dinitial As Single
    Friend Sub New(ByRef pile As MOD_Helical.Helical_Pile)
        InitializeComponent()
        'traduco
        UpdateMyUnits(MOD_3D_Project.GeneralInfo())
        ' Reads the last entry of pile.Li, so an empty Li gives index -1 and fails here.
        Dinitial = MOD_3D_Project.NonHelicalSections(pile.Li(pile.Li.Count - 1).NonHelicalIndex).getD * MOD_3D_Project.GeneralInfo().ConvDX
        PileRef = pile
    End Sub
    Public Sub GraphicsUpdate()

        If IsNumeric(TXT_Ho.Text) And IsNumeric(TXT_H.Text) And IsNumeric(TXT_W.Text) And IsNumeric(TXT_Wo.Text) Then
            ' CDbl is reached only after all four IsNumeric checks pass, so it cannot fail on
            ' text. Text such as "0" is numeric but not positive, so the empty picture is drawn
            ' instead.
            If CDbl(TXT_Ho.Text) > 0 And CDbl(TXT_H.Text) > 0 And CDbl(TXT_W.Text) > 0 And CDbl(TXT_Wo.Text) > 0 Then

                BelledGraphics.define(PictureBox1, PictureBox1.BackColor, False, 0)
                BelledGraphics.inputDrawdata(TXT_Ho.Text, TXT_H.Text, TXT_W.Text, TXT_Wo.Text, 0, 0, False, 0)
                ' CreateGraphics draws once, and the image is lost on the next repaint, which is
                ' why PictureBox1_Paint repeats the same steps.
                Using g As System.Drawing.Graphics = PictureBox1.CreateGraphics
                    BelledGraphics.rendering(g)
                End Using
            Else
                Using g As System.Drawing.Graphics = PictureBox1.CreateGraphics
                    BelledGraphics.DrawEmpty(PictureBox1, g)
                End Using
            End If
        Else
            Using g As System.Drawing.Graphics = PictureBox1.CreateGraphics
                BelledGraphics.DrawEmpty(PictureBox1, g)
            End Using
        End If

    End Sub
    Private Sub PictureBox1_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

        If IsNumeric(TXT_Ho.Text) And IsNumeric(TXT_H.Text) And IsNumeric(TXT_W.Text) And IsNumeric(TXT_Wo.Text) Then
            If CDbl(TXT_Ho.Text) > 0 And CDbl(TXT_H.Text) > 0 And CDbl(TXT_W.Text) > 0 And CDbl(TXT_Wo.Text) > 0 Then
                BelledGraphics.define(PictureBox1, PictureBox1.BackColor, False, 0)
                BelledGraphics.inputDrawdata(TXT_Ho.Text, TXT_H.Text, TXT_W.Text, TXT_Wo.Text, 0, 0, False, 0)
                BelledGraphics.rendering((e.Graphics))
            Else
                BelledGraphics.DrawEmpty(PictureBox1, e.Graphics)
            End If
        Else
            BelledGraphics.DrawEmpty(PictureBox1, e.Graphics)
        End If

    End Sub

    Private Sub TXT_H_TextChanged(sender As System.Object, e As System.EventArgs) Handles TXT_H.TextChanged
        GraphicsUpdate()
    End Sub

    Private Sub TXT_Ho_TextChanged(sender As System.Object, e As System.EventArgs) Handles TXT_Ho.TextChanged
        GraphicsUpdate()
    End Sub

    Private Sub TXT_W_TextChanged(sender As System.Object, e As System.EventArgs) Handles TXT_W.TextChanged
        GraphicsUpdate()
    End Sub

    Private Sub TXT_Wo_TextChanged(sender As System.Object, e As System.EventArgs) Handles TXT_Wo.TextChanged
        GraphicsUpdate()
    End Sub
#Region "TRADUZIONE LINGUA"
    Private Sub UpdateMyUnits(MyI As MODprojectInfo.ProjectInformation)


        LAB_L1.Text = MyI.UnitL
        LAB_L2.Text = MyI.UnitL
        LAB_L3.Text = MyI.UnitL
        LAB_L4.Text = MyI.UnitL
    End Sub

#End Region

    Private Sub BTNOk_Click(sender As System.Object, e As System.EventArgs) Handles BTNOk.Click

        ' TXT_Wo is not checked because it is not saved. Zero or negative values still pass this
        ' check.
        If Not (IsNumeric(TXT_H.Text) And IsNumeric(TXT_Ho.Text) And IsNumeric(TXT_W.Text)) Then Exit Sub
        PileRef.BelledHeight = CDbl(TXT_H.Text)
        PileRef.BelledTbase = CDbl(TXT_Ho.Text)
        PileRef.BelledDiam = CDbl(TXT_W.Text)
        ' Dispose ends the dialog after saving, while Cancel only hides it and leaves the pile
        ' unchanged.
        Me.Dispose()
    End Sub

    Private Sub FRM_BelledCaisson_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Setting each box raises its TextChanged handler, so the preview is redrawn during Load.
        Me.TXT_H.Text = PileRef.BelledHeight
        Me.TXT_Ho.Text = PileRef.BelledTbase
        Me.TXT_W.Text = PileRef.BelledDiam
        Me.TXT_Wo.Text = Dinitial
    End Sub

    Private Sub BTNCancel_Click(sender As System.Object, e As System.EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
End Class
