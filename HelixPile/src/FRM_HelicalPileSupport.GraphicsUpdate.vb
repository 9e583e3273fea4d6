' Redraw of the section sketches: both picture boxes draw in their Paint handlers.
Partial Public Class FRM_HelicalPileSupport
    Public Sub GraphicsUpdate()
        PictureBox1.Invalidate()
        PictureBox2.Invalidate()
    End Sub
End Class
