' Draws the side elevation of one segment of a steel I-section pile, with optional grout and
' external casing, and marks the section cut A-A' when the cut falls inside the segment.
' inputDrawdata stores the dimensions and scales, sets the dashed pen pattern and computes
' MaxDiameter, the widest visible part among the grout, the steel and the casing. draw paints the
' steel first, then the grout and the casing, and uses MaxDiameter to place the cut marker beyond
' the widest part. inputDrawdata must run before draw.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports System.Drawing



Public Class GraphicsSteelIside
Inherits Graphics2D
Public SteelIdI As Integer
Public Hw As Single
Public tw As Single
Public tf As Single
Public bf As Single
Public StrongAxis As Boolean
Public HasGrouting As Boolean
Public D As Single
Public hc As Single
Public hasReinforcement As Boolean
Public Nlong As Single
Public Dlong As Single
Public Nbundle As Single
Public externalcasing As Boolean = False
Public tfex As Single
Public Dex As Single
Public scalex As Single
Public scaley As Single
Public L As Single
Public DL As Single
Public li As Single
Public pointofaxis As Single
Private MaxDiameter As Single
''' <summary>
''' D is stored only when grouting is on, and tfex and Dex only when casing is on; otherwise they
''' keep their earlier values, which are zero on a new instance, so MaxDiameter ignores the parts
''' that are absent.
''' </summary>
Public Sub inputDrawdata(ByVal Pilelength, ByVal DL, ByVal Li, ByVal pointofaxis, ByVal Hw, ByVal tw, ByVal bf, ByVal tf, ByVal strongaxis, ByVal hasgrouting, ByVal D, ByVal externalcasing, ByVal tfex, ByVal dex, ByVal scaleX, ByVal ScaleY)
Me.scalex = scaleX
Me.scaley = ScaleY
L = Pilelength
Me.DL = DL
Me.li = Li
Me.pointofaxis = pointofaxis
Dim pattern As Single() = {5.0F, 5.0F}
dashPen.DashPattern = pattern
Me.Hw = Hw
Me.tw = tw
Me.bf = bf
Me.tf = tf
Me.StrongAxis = strongaxis
Me.HasGrouting = hasgrouting
If hasgrouting Then
Me.D = D
hc = hc
End If
Me.externalcasing = externalcasing
If externalcasing Then
Me.tfex = tfex
Me.Dex = dex
End If
' About the strong axis the visible width is Hw + 2tf, and about the weak axis it is bf, for
' example Hw = 0.3, tf = 0.02, D = 0.4 and no casing give MaxDiameter = 0.4.
If strongaxis Then
MaxDiameter = Math.Max(Me.D, Math.Max(Me.Hw + 2 * Me.tf, Me.Dex))
Else
MaxDiameter = Math.Max(Me.D, Math.Max(Me.bf, Me.Dex))
End If
End Sub
Dim pen As New Pen(Brushes.Black, 1)
Dim dashPen As New Pen(System.Drawing.Color.Black, 1)
Public Overrides Sub draw()
If StrongAxis Then
 ' Flanges are centred at ±(Hw/2 + tf/2) so that their inner faces meet the web, for example Hw =
 ' 0.3 and tf = 0.02 put the centres at ±0.16 and the outer edges at ±0.17.
 drawFillRectangular(pen, Brushes.Gray, tf, DL, scalex, scaley, -Hw / 2 - tf / 2, L / 2 - li - DL / 2)
    drawFillRectangular(pen, Brushes.Gray, Hw, DL, scalex, scaley, 0, L / 2 - li - DL / 2)
    drawFillRectangular(pen, Brushes.Gray, tf, DL, scalex, scaley, Hw / 2 + tf / 2, L / 2 - li - DL / 2)
Else
    drawFillRectangular(pen, Brushes.Gray, bf, DL, scalex, scaley, 0, L / 2 - li - DL / 2)
End If
If D > 0 And HasGrouting = True Then drawFillRectangular(pen, Brushes.LightGray, D, DL, scalex, scaley, 0, L / 2 - li - DL / 2)
If tfex > 0 And externalcasing = True Then drawFillRectangular(pen, Brushes.Gray, Dex, DL, scalex, scaley, 0, L / 2 - li - DL / 2)
' The cut test matches the concrete side view, and -L/2 + pointofaxis*L is the same height as L/2
' - (1 - pointofaxis)*L.
If L - pointofaxis * L >= li And L - pointofaxis * L <= li + DL Then
    ' The margin is measured past MaxDiameter, so the cut marker clears the widest of the steel,
    ' the grout and the casing.
    Dim addw As Single = (Midwidth * 2 - MaxDiameter * scalex) / 2 / scalex
    Dim addh As Single = (Midheight * 2 - L * scaley) / 2 / scaley
    drawline(dashPen, -(MaxDiameter / 2 + addw / 2), (MaxDiameter / 2 + addw / 2), -L / 2 + pointofaxis * L, -L / 2 + pointofaxis * L, scalex, scaley)
    drawline(dashPen, -(MaxDiameter / 2 + addw / 2), -(MaxDiameter / 2 + addw / 2), -L / 2 + pointofaxis * L, -L / 2 + pointofaxis * L + addh / 2, scalex, scaley)
    drawline(dashPen, +(MaxDiameter / 2 + addw / 2), +(MaxDiameter / 2 + addw / 2), -L / 2 + pointofaxis * L, -L / 2 + pointofaxis * L + addh / 2, scalex, scaley)
    drawtext("A", -(MaxDiameter / 2 + addw / 2) - 4 / scalex, -L / 2 + pointofaxis * L + addh / 2 + 12 / scaley, scalex, scaley)
    drawtext("A'", (MaxDiameter / 2 + addw / 2) - 4 / scalex, -L / 2 + pointofaxis * L + addh / 2 + 12 / scaley, scalex, scaley)
End If
End Sub
End Class
