' Draws surcharge and line-load symbols onto a design-section plot for one construction stage.
' Each routine turns model coordinates into pixels with the graph's scales, the Xo/Yo origin and
' the reverse-axis flags. It styles a pen red (or the caller's colour) when the load is active in
' the stage and dashed gray when not, and optionally applies an alpha level. It then draws arrows
' through DrawLeader, plus two polylines, one joining the arrow tips and one joining the arrow
' bases. Every routine creates its own Pen and SolidBrush and disposes them before returning.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports HelixPile.MODgraphs
Partial Module MOD_DesignSection
    ''' <summary>
    ''' Draws the Line of Surface Surcharges
    ''' </summary>
    Public Sub DrawSurfaceSurcharge(ByRef G As Graphics, ByVal MySU As MOD_StripSurcharges.Surcharge, ByRef ST As List(Of MOD_StageClass.Stage), ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByVal SCLload As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font)

        Dim Xa As Integer
        Dim Xb As Integer
        Dim Ya As Integer
        Dim Yb As Integer
        Dim Xc As Integer
        Dim Xd As Integer
        Dim Xe As Integer
        Dim Xf As Integer
        Dim Xg As Integer
        Dim Xh As Integer
        Dim Xi As Integer
        Dim Xj As Integer

        Dim LoadScale As Double = SCLload
        Dim RAD As Integer = 8

        Dim PenA As New Pen(Color.DimGray)

        Dim RED As New SolidBrush(Color.Red)

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        Dim dirX As Integer
        Dim dirY As Integer
        Dim Xmin As Double
        Dim Ymin As Double

        Dim LOADS As Integer = 0

        ' With ReverseX the offset is measured from Xmax and negated, so Xmax lands on Xo.
        ' Example: Xmin=0, Xmax=10, ScaleX=20, Xo=50, X=4 gives pixel 130 normally and
        ' 50+(10-4)*20=170 when reversed.
        If MyG.ReverseX = False Then
            dirX = 1
            Xmin = MyG.Xmin
        Else
            dirX = -1
            Xmin = MyG.Xmax
        End If

        ' Same mapping for the vertical axis: when ReverseY is set, Ymax becomes the reference at
        ' Yo and the direction flips.
        If MyG.ReverseY = False Then
            dirY = 1
            Ymin = MyG.Ymin
        Else
            dirY = -1
            Ymin = MyG.Ymax
        End If

        Dim X As Double
        Dim Z As Double
        Dim Px As Double
        Dim Pz As Double

        PenA.Width = 1
        Xa = CInt((Xo + (MySU.X1 - Xmin) * dirX * ScaleX))
        Ya = CInt(Yo + (MySU.Q(0).Z1 - Ymin) * dirY * ScaleY)

        PenA.Color = Color.Red
        ' Inactive loads turn gray; the alpha step below keeps the RGB of whichever colour was
        ' chosen and replaces only its alpha with TranLevel.
        If MySU.Q(MyStage).IsActive = False Then
            PenA.Color = Color.DimGray
            RED.Color = Color.DimGray
        End If
        If ShowTransparentB = True Then
            PenA.Color = Color.FromArgb(TranLevel, PenA.Color.R, PenA.Color.G, PenA.Color.B)
            RED.Color = Color.FromArgb(TranLevel, RED.Color.R, RED.Color.G, RED.Color.B)
        End If

        Dim I As Integer

        Dim PX1 As Double
        Dim AX1 As Double
        Dim AZ1 As Double
        Dim PZ1 As Double
        Dim ANGLE1 As Double
        Dim LOAD1 As Double

        Dim SX! = 8          'Tip of arrowhead
        Dim SY! = 4          'distance to tip of arrowhead
        If MySU.IsSurface = True Then

            ' The arrays start with one entry holding the surcharge start point and grow with
            ' ReDim Preserve as surface vertices are added, so index 0 is always the start.
            Dim X1(0) As Double
            Dim Y1(0) As Double
            Dim Qx2(0) As Double
            Dim Qz2(0) As Double
            Dim AlfX As Double
            Dim AlfZ As Double

            X1(0) = MySU.X1
            Y1(0) = MySU.Q(MyStage).Z1
            Qx2(0) = MySU.Q(MyStage).qX1
            Qz2(0) = MySU.Q(MyStage).qZ1

            Dim NumP As Integer

            ' NumP is the upper bound of the stage's surface point array, so the loop visits every
            ' surface vertex of that stage.
            NumP = ST(MyStage).SurfaceL.GetUpperBound(0)
            Try
                ' AlfZ is the change of vertical intensity per unit X across the whole span.
                ' Example: qZ1=10, qZ2=30, X1=0, X2=4 gives AlfZ=5, so a vertex at X=2 gets qZ=20.
                AlfZ = (MySU.Q(MyStage).qZ2 - MySU.Q(MyStage).qZ1) / (MySU.X2 - MySU.X1)
            Catch ex As Exception
                AlfZ = 0.0#
            End Try

            Try
                AlfX = (MySU.Q(MyStage).qX2 - MySU.Q(MyStage).qX1) / (MySU.X2 - MySU.X1)
            Catch ex As Exception
                AlfX = 0.0#
            End Try


            For I = 0 To NumP
                X = ST(MyStage).SurfaceL(I).X
                Z = ST(MyStage).SurfaceL(I).Y

                ' Vertices inside the closed range [X1, X2] are appended in the order they appear
                ' in SurfaceL, and the outline later joins them in that same order.
                If X >= MySU.X1 And X <= MySU.X2 Then
                    LOADS = LOADS + 1
                    ReDim Preserve X1(LOADS)
                    ReDim Preserve Y1(LOADS)
                    ReDim Preserve Qx2(LOADS)
                    ReDim Preserve Qz2(LOADS)
                    X1(LOADS) = X
                    Y1(LOADS) = Z
                    ' The load at the vertex comes from the start value plus slope times the
                    ' distance from X1, not from the neighbouring vertices.
                    Qz2(LOADS) = MySU.Q(MyStage).qZ1 + AlfZ * (X - MySU.X1)
                    Qx2(LOADS) = MySU.Q(MyStage).qX1 + AlfX * (X - MySU.X1)

                End If
            Next

            ' The end point is appended last, so LOADS ends as the index of the X2 entry: start,
            ' interior vertices, end.
            LOADS = LOADS + 1
            ReDim Preserve X1(LOADS)
            ReDim Preserve Y1(LOADS)
            ReDim Preserve Qx2(LOADS)
            ReDim Preserve Qz2(LOADS)
            X1(LOADS) = MySU.X2
            Y1(LOADS) = MySU.Q(MyStage).Z2
            Qz2(LOADS) = MySU.Q(MyStage).qZ2
            Qx2(LOADS) = MySU.Q(MyStage).qX2

            ' Xc/Xd hold the previous arrow tip and Xe/Xf the previous base. Seeding both with the
            ' start base makes the first tip line close the start edge of the block, and the first
            ' base line zero length.
            Xc = CInt((Xo + (X1(0) - Xmin) * dirX * ScaleX))
            Xd = CInt((Yo + (Y1(0) - Ymin) * dirY * ScaleY))

            Xe = Xc
            Xf = Xd

            If MySU.Q(MyStage).IsActive = True Then
                PenA.Color = Color.Red
                PenA.Width = 2
                PenA.DashStyle = Drawing.Drawing2D.DashStyle.Solid
            Else
                PenA.Color = Color.DimGray
                PenA.Width = 1
                PenA.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            End If
            If ShowTransparentB = True Then
                PenA.Color = Color.FromArgb(TranLevel, PenA.Color.R, PenA.Color.G, PenA.Color.B)
            End If

            For I = 0 To LOADS
                Xa = CInt((Xo + (X1(I) - Xmin) * dirX * ScaleX))
                Ya = CInt((Yo + (Y1(I) - Ymin) * dirY * ScaleY))
                ' The tip sits opposite the load components scaled by LoadScale. Example: Qz=10,
                ' LoadScale=2 puts the tip 20 pixels from the base along Y.
                Xb = CInt(Xa - Qx2(I) * LoadScale)
                Yb = CInt(Ya - Qz2(I) * LoadScale)
                ' The leader is drawn at PI/2 minus atan(Qx/Qz), with length equal to the
                ' resultant times LoadScale and the resultant as its label. Example: Qx=3, Qz=4
                ' gives LOAD1=5, ANGLE1≈0.644 and a leader angle ≈0.927 rad; a purely vertical
                ' load gives PI/2.
                ANGLE1 = Math.Atan(Qx2(I) / Qz2(I))
                LOAD1 = Math.Round((Qx2(I) ^ 2 + Qz2(I) ^ 2) ^ 0.5, 3)
                DrawLeader(G, Xa, Ya, LOAD1 * LoadScale, (Math.PI / 2.0) - ANGLE1, RAD, 0.0#, LOAD1, PenA, MyFont)

                ' The first line links this tip to the previous tip (the load outline). The second
                ' links this base to the previous base (the loaded ground line).
                G.DrawLine(PenA, Xb, Yb, Xc, Xd)
                G.DrawLine(PenA, Xa, Ya, Xe, Xf)

                ' The current tip and base become the "previous" pair for the next point.
                Xc = Xb
                Xd = Yb
                Xe = Xa
                Xf = Ya
            Next

            ' MinSU is a pixel length. EndD converts half of it to model units, so filler arrows
            ' sit 50 pixels apart. Example: ScaleX=20 gives EndD=2.5.
            Dim MinSU As Double = 100.0#

            Dim EndD As Double = System.Math.Abs(0.5 * MinSU / ScaleX)
            ' Only ground segments longer than MinSU pixels get filler arrows. Example: a segment
            ' from X=0 to X=10 at ScaleX=20 is 200 pixels long and gets arrows at 2.5, 5.0 and
            ' 7.5.
            For I = 0 To LOADS - 1
                If System.Math.Abs((X1(I + 1) - X1(I)) * dirX * ScaleX) > MinSU Then
                    ' PendX is the ground slope of this segment, used so each filler arrow sits on
                    ' the surface line. EndD is positive, so the inner loop runs zero times when
                    ' X1(I+1) is below X1(I).
                    Dim PendX As Double = (Y1(I + 1) - Y1(I)) / (X1(I + 1) - X1(I))
                    For X = X1(I) + EndD To X1(I + 1) - EndD Step EndD
                        Z = Y1(I) + PendX * (X - X1(I))

                        Xa = CInt((Xo + (X - Xmin) * dirX * ScaleX))
                        Ya = CInt((Yo + (Z - Ymin) * dirY * ScaleY))

                        ' Filler loads use the span-wide slopes AlfZ/AlfX, so they match the
                        ' interpolation used for the labelled vertices.
                        PZ1 = MySU.Q(MyStage).qZ1 + AlfZ * (X - MySU.X1)
                        PX1 = MySU.Q(MyStage).qX1 + AlfX * (X - MySU.X1)

                        Xb = CInt(Xa - PX1 * LoadScale)
                        Yb = CInt(Ya - PZ1 * LoadScale)

                        ANGLE1 = Math.Atan(PX1 / PZ1)
                        LOAD1 = Math.Round((PX1 ^ 2 + PZ1 ^ 2) ^ 0.5, 3)

                        ' The filler arrows get a blank label, so only vertex arrows show numbers.
                        DrawLeader(G, Xa, Ya, LOAD1 * LoadScale, (Math.PI / 2.0) - ANGLE1, RAD, 0.0#, " ", PenA, MyFont)
                    Next
                End If
            Next

        End If

        ' The pen and brush belong to this call and are released on every path that reaches the
        ' end.
        PenA.Dispose()
        RED.Dispose()
    End Sub
    ''' <summary>
    ''' Draws the General Arbitrary Load Block 
    ''' </summary>
    Public Sub DrawSurcharge(ByRef G As Graphics, ByVal MySU As MOD_StripSurcharges.Surcharge, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByVal SCLLoad As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByVal MyColor As Color)

        Dim Xa As Integer
        Dim Xb As Integer
        Dim Ya As Integer
        Dim Yb As Integer
        Dim Xc As Integer
        Dim Xd As Integer
        Dim Xe As Integer
        Dim Xf As Integer
        Dim Xg As Integer
        Dim Xh As Integer
        Dim Xi As Integer
        Dim Xj As Integer

        Dim LoadScale As Double = SCLLoad
        Dim RAD As Integer = 8

        Dim PenA As New Pen(Color.DimGray)

        Dim RED As New SolidBrush(MyColor)

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        Dim dirX As Integer
        Dim dirY As Integer
        Dim Xmin As Double
        Dim Ymin As Double

        If MyG.ReverseX = False Then
            dirX = 1
            Xmin = MyG.Xmin
        Else
            dirX = -1
            Xmin = MyG.Xmax
        End If

        If MyG.ReverseY = False Then
            dirY = 1
            Ymin = MyG.Ymin
        Else
            dirY = -1
            Ymin = MyG.Ymax
        End If

        Dim X As Double
        Dim Z As Double
        Dim Px As Double
        Dim Pz As Double

        PenA.Width = 1
        Xa = CInt((Xo + (MySU.X1 - Xmin) * dirX * ScaleX))
        Ya = CInt(Yo + (MySU.Q(0).Z1 - Ymin) * dirY * ScaleY)

        PenA.Color = MyColor
        If MySU.Q(MyStage).IsActive = False Then
            PenA.Color = Color.DimGray
            RED.Color = Color.DimGray
        End If
        If ShowTransparentB = True Then
            PenA.Color = Color.FromArgb(TranLevel, PenA.Color.R, PenA.Color.G, PenA.Color.B)
            RED.Color = Color.FromArgb(TranLevel, RED.Color.R, RED.Color.G, RED.Color.B)
        End If

        Dim I As Integer

        Dim PX1 As Double
        Dim AX1 As Double
        Dim AZ1 As Double
        Dim PZ1 As Double
        Dim ANGLE1 As Double
        Dim LOAD1 As Double

        Dim SX! = 8          'Tip of arrowhead
        Dim SY! = 4          'distance to tip of arrowhead
        ' Surface and wall surcharges are skipped here; they are handled by DrawSurfaceSurcharge
        ' and DrawWallSurcharge.
        If MySU.IsSurface = False And MySU.IsOnWall = False Then

            ' Two fixed entries: index 0 is the X1 end and index 1 is the X2 end, each with its
            ' own elevation and load components for the stage.
            Dim X1(1) As Double
            Dim Y1(1) As Double
            Dim PX1x(1) As Double
            Dim PZ1x(1) As Double

            X1(0) = MySU.X1
            Y1(0) = MySU.Q(MyStage).Z1
            PX1x(0) = MySU.Q(MyStage).qX1
            PZ1x(0) = MySU.Q(MyStage).qZ1

            X1(1) = MySU.X2
            Y1(1) = MySU.Q(MyStage).Z2
            PZ1x(1) = MySU.Q(MyStage).qZ2
            PX1x(1) = MySU.Q(MyStage).qX2

            ' As in the surface routine, seeding with the first base closes the start edge on the
            ' first pass and makes the first base line zero length.
            Xc = CInt((Xo + (X1(0) - Xmin) * dirX * ScaleX))
            Xd = CInt((Yo + (Y1(0) - Ymin) * dirY * ScaleY))

            Xe = Xc
            Xf = Xd

            ' Unlike the other routines, the active pen takes MyColor rather than fixed red;
            ' inactive stays dashed gray.
            If MySU.Q(MyStage).IsActive = True Then
                PenA.Color = MyColor
                PenA.Width = 2
                PenA.DashStyle = Drawing.Drawing2D.DashStyle.Solid

            Else
                PenA.Color = Color.DimGray
                PenA.Width = 1
                PenA.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            End If

            If ShowTransparentB = True Then
                PenA.Color = Color.FromArgb(TranLevel, PenA.Color.R, PenA.Color.G, PenA.Color.B)
            End If

            For I = 0 To 1
                Xa = CInt((Xo + (X1(I) - Xmin) * dirX * ScaleX))
                Ya = CInt((Yo + (Y1(I) - Ymin) * dirY * ScaleY))
                Xb = CInt(Xa - PX1x(I) * LoadScale)
                Yb = CInt(Ya - PZ1x(I) * LoadScale)
                ANGLE1 = Math.Atan(PX1x(I) / PZ1x(I))
                LOAD1 = Math.Round((PX1x(I) ^ 2 + PZ1x(I) ^ 2) ^ 0.5, 3)

                'a purely vertical load with a negative value (PX1x(I)=0 and PZ1x(I)<0)
                'gets the leader angle reversed
                Dim ANGLELeaderDiag As Double = (Math.PI / 2.0) - ANGLE1
                If PX1x(I) = 0.0# And PZ1x(I) < 0 Then ANGLELeaderDiag = -ANGLELeaderDiag

                ' Each end arrow is labelled with its rounded resultant, and the outline lines are
                ' drawn after it in tip-to-tip and base-to-base pairs.
                DrawLeader(G, Xa, Ya, LOAD1 * LoadScale, ANGLELeaderDiag, RAD, 0.0#, LOAD1, PenA, MyFont)
                G.DrawLine(PenA, Xb, Yb, Xc, Xd)
                G.DrawLine(PenA, Xa, Ya, Xe, Xf)

                Xc = Xb
                Xd = Yb
                Xe = Xa
                Xf = Ya
            Next

            'DRAWS MULTIPLE ARROWS FOR UNIFORM LOADS
            If PX1x(0) = 0.0# And PX1x(1) = 0.0# Then
                ' Filler arrows are added only when both ends have the same elevation and the same
                ' vertical intensity, that is, a level uniform vertical block.
                If Y1(0) = Y1(1) And PZ1x(0) = PZ1x(1) Then
                    I = 0
                    Xb = CInt((Xo + (X1(I) - Xmin) * dirX * ScaleX))
                    Yb = CInt((Yo + (Y1(I) - Ymin) * dirY * ScaleY))
                    ' With zero horizontal load, atan(0/qZ) is 0, so these fillers point at PI/2
                    ' like a plain vertical leader.
                    ANGLE1 = Math.Atan(PX1x(I) / PZ1x(I))
                    Xc = CInt((Xo + (X1(1) - Xmin) * dirX * ScaleX))
                    Ya = Yb
                    LOAD1 = Math.Round((PX1x(0) ^ 2 + PZ1x(0) ^ 2) ^ 0.5, 3)
                    ' Fillers step 50 pixels from 50 inside the start to 50 inside the end.
                    ' Example: Xb=100, Xc=300 gives arrows at 150, 200 and 250. If Xc is left of
                    ' Xb, as with a reversed axis, the positive step runs no iterations.
                    For Xa = Xb + 50 To Xc - 50 Step 50
                        DrawLeader(G, Xa, Ya, LOAD1 * LoadScale, (Math.PI / 2.0) - ANGLE1, RAD, 0.0#, "", PenA, MyFont)
                    Next
                End If

            End If


        End If

        PenA.Dispose()
        RED.Dispose()
    End Sub
    ''' <summary>
    ''' Draws a surcharge flagged IsOnWall as a two-point block with end arrows and outline lines,
    ''' using SCLLOAD directly as the load scale.
    ''' </summary>
    Public Sub DrawWallSurcharge(ByRef G As Graphics, ByRef MySU As MOD_StripSurcharges.Surcharge, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByVal SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font)

        Dim Xa As Integer
        Dim Xb As Integer
        Dim Ya As Integer
        Dim Yb As Integer
        Dim Xc As Integer
        Dim Xd As Integer
        Dim Xe As Integer
        Dim Xf As Integer
        Dim Xg As Integer
        Dim Xh As Integer
        Dim Xi As Integer
        Dim Xj As Integer


        Dim RAD As Integer = 8

        Dim PenA As New Pen(Color.DimGray)

        Dim RED As New SolidBrush(Color.Red)

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        Dim dirX As Integer
        Dim dirY As Integer
        Dim Xmin As Double
        Dim Ymin As Double

        Dim NumP As Integer = 0

        If MyG.ReverseX = False Then
            dirX = 1
            Xmin = MyG.Xmin
        Else
            dirX = -1
            Xmin = MyG.Xmax
        End If

        If MyG.ReverseY = False Then
            dirY = 1
            Ymin = MyG.Ymin
        Else
            dirY = -1
            Ymin = MyG.Ymax
        End If

        Dim X As Double
        Dim Z As Double
        Dim Px As Double
        Dim Pz As Double

        PenA.Width = 1
        Xa = CInt((Xo + (MySU.X1 - Xmin) * dirX * ScaleX))
        Ya = CInt(Yo + (MySU.Q(0).Z1 - Ymin) * dirY * ScaleY)

        PenA.Color = Color.Red
        If MySU.Q(MyStage).IsActive = False Then
            PenA.Color = Color.DimGray
            RED.Color = Color.DimGray
        End If
        If ShowTransparentB = True Then
            PenA.Color = Color.FromArgb(TranLevel, PenA.Color.R, PenA.Color.G, PenA.Color.B)
            RED.Color = Color.FromArgb(TranLevel, RED.Color.R, RED.Color.G, RED.Color.B)
        End If

        Dim I As Integer

        Dim PX1DL As Double
        Dim AX1DL As Double
        Dim AZ1DL As Double
        Dim PZ1DL As Double
        Dim ANGLE1DL As Double
        Dim LOAD1DL As Double

        Dim SX! = 8          'Tip of arrowhead
        Dim SY! = 4          'distance to tip of arrowhead
        If MySU.IsOnWall = True Then

            Dim X1(0) As Double
            Dim Y1(0) As Double
            Dim PX1(0) As Double
            Dim PZ1(0) As Double

            X1(0) = MySU.X1
            Y1(0) = MySU.Q(MyStage).Z1
            PX1(0) = MySU.Q(MyStage).qX1
            PZ1(0) = MySU.Q(MyStage).qZ1

            ' NumP is fixed at 1, so the arrays grow to exactly two entries, start and end, and
            ' the drawing loop runs twice.
            NumP = 1
            ReDim Preserve X1(NumP)
            ReDim Preserve Y1(NumP)
            ReDim Preserve PX1(NumP)
            ReDim Preserve PZ1(NumP)
            X1(NumP) = MySU.X2
            Y1(NumP) = MySU.Q(MyStage).Z2
            PZ1(NumP) = MySU.Q(MyStage).qZ2
            PX1(NumP) = MySU.Q(MyStage).qX2

            Xc = CInt((Xo + (X1(0) - Xmin) * dirX * ScaleX))
            Xd = CInt((Yo + (Y1(0) - Ymin) * dirY * ScaleY))

            Xe = Xc
            Xf = Xd

            If MySU.Q(MyStage).IsActive = True Then
                PenA.Color = Color.Red
                PenA.Width = 2
                PenA.DashStyle = Drawing.Drawing2D.DashStyle.Solid
            Else
                PenA.Color = Color.DimGray
                PenA.Width = 1
                PenA.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            End If
            If ShowTransparentB = True Then
                PenA.Color = Color.FromArgb(TranLevel, PenA.Color.R, PenA.Color.G, PenA.Color.B)
            End If

            ' The loop is the same tip/base chaining as the other routines: each pass draws a
            ' leader, then joins the tip and base to the previous point's tip and base.
            For I = 0 To NumP
                Xa = CInt((Xo + (X1(I) - Xmin) * dirX * ScaleX))
                Ya = CInt((Yo + (Y1(I) - Ymin) * dirY * ScaleY))
                Xb = CInt(Xa - PX1(I) * SCLLOAD)
                Yb = CInt(Ya - PZ1(I) * SCLLOAD)
                ANGLE1DL = Math.Atan(PX1(I) / PZ1(I))
                LOAD1DL = Math.Round((PX1(I) ^ 2 + PZ1(I) ^ 2) ^ 0.5, 3)
                DrawLeader(G, Xa, Ya, LOAD1DL * SCLLOAD, (Math.PI / 2.0) - ANGLE1DL, RAD, 0.0#, LOAD1DL, PenA, MyFont)

                G.DrawLine(PenA, Xb, Yb, Xc, Xd)
                G.DrawLine(PenA, Xa, Ya, Xe, Xf)

                Xc = Xb
                Xd = Yb
                Xe = Xa
                Xf = Ya
            Next

        End If

        PenA.Dispose()
        RED.Dispose()
    End Sub
    ''' <summary>
    ''' Draws all Line Loads at the selected MyStage
    ''' </summary>
    Public Sub DrawLineLoads(ByRef g As Graphics, ByVal MyL As List(Of MOD_LineLoads.LineLoad), ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByVal SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font)

        ' Each line load is drawn on its own; any exception from one is swallowed, so the
        ' remaining loads are still drawn.
        For I = 0 To MyL.Count - 1
            Try
                DrawLineLoad(g, MyL(I), MyStage, Xo, Yo, MyG, MyI, SCLLOAD, ShowTransparentB, TranLevel, MyFont)
            Catch ex As Exception

            End Try

        Next I
    End Sub
    ''' <summary>
    ''' Draw the LineLoad MyL at the selected MyStage
    ''' </summary>
    Public Sub DrawLineLoad(ByRef g As Graphics, ByVal MyL As MOD_LineLoads.LineLoad, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByVal SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font)

        Dim Xa As Integer
        Dim Xb As Integer
        Dim Ya As Integer
        Dim Yb As Integer
        Dim Xc As Integer
        Dim Xd As Integer
        Dim Xe As Integer
        Dim Xf As Integer
        Dim Xg As Integer
        Dim Xh As Integer
        Dim Xi As Integer
        Dim Xj As Integer


        Dim RAD As Integer = 8

        Dim PenA As New Pen(Color.DimGray)

        Dim RED As New SolidBrush(Color.Red)

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        Dim dirX As Integer
        Dim dirY As Integer
        Dim Xmin As Double
        Dim Ymin As Double

        If MyG.ReverseX = False Then
            dirX = 1
            Xmin = MyG.Xmin
        Else
            dirX = -1
            Xmin = MyG.Xmax
        End If

        If MyG.ReverseY = False Then
            dirY = 1
            Ymin = MyG.Ymin
        Else
            dirY = -1
            Ymin = MyG.Ymax
        End If

        Dim X As Double
        Dim Z As Double
        Dim Px As Double
        Dim Pz As Double

        PenA.Width = 1
        ' The horizontal position is fixed, while the elevation is taken per stage from MyL.Z.
        Xa = CInt((Xo + (MyL.X - Xmin) * dirX * ScaleX))
        Ya = CInt((Yo + (MyL.Z(MyStage) - Ymin) * dirY * ScaleY))

        PenA.Color = Color.Red

        Dim aDL As Double

        Dim LOAD1DL As Double

        Dim SX! = 8          'Tip of arrowhead
        Dim SY! = 4          'distance to tip of arrowhead


        Dim ANGLE1 As Double                'Angle of the Sx strip loads
        Dim LOAD1 As Double
        Try
            ' The leader angle comes from FindAnglefromX on the stage components and is passed to
            ' DrawLeader unchanged, unlike the PI/2 minus atan form used for strip loads. If the
            ' call throws, ANGLE1 stays 0.
            ANGLE1 = FindAnglefromX(MyL.Px(MyStage), MyL.Pz(MyStage), 0.0#, 0.0#)
        Catch EX As Exception
        End Try
        ' The marker style is set per activity: the active mark gets a filled white background and
        ' the inactive mark none. MarkSize ends at 4 in both branches, replacing the initial 3.
        Dim MySer As New DataSeriesSettings

        MySer.MarkSize = 3
        If MyL.IsActive(MyStage) = True Then
            PenA.Width = 2
            PenA.Color = Color.Red
            PenA.DashStyle = Drawing.Drawing2D.DashStyle.Solid
            MySer.ForeColor = Color.Red
            MySer.BackColor = Color.White
            MySer.UseBackColor = True
            MySer.MarkSize = 4
            MySer.MarkStyle = MarkStyle.Triangle

        Else
            PenA.Width = 1
            PenA.Color = Color.DimGray
            PenA.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            MySer.ForeColor = Color.DimGray
            MySer.BackColor = Color.White
            MySer.UseBackColor = False
            MySer.MarkSize = 4
            MySer.MarkStyle = MarkStyle.Triangle
        End If
        ' Transparency is applied to the pen only; the mark colours in MySer keep full opacity.
        If ShowTransparentB = True Then
            PenA.Color = Color.FromArgb(TranLevel, PenA.Color.R, PenA.Color.G, PenA.Color.B)
            RED.Color = Color.FromArgb(TranLevel, RED.Color.R, RED.Color.G, RED.Color.B)
        End If

        ' The leader length and label use the resultant of the stage components, rounded to three
        ' decimals. Example: Px=6, Pz=8 gives 10.
        LOAD1 = Math.Round((MyL.Px(MyStage) ^ 2 + MyL.Pz(MyStage) ^ 2) ^ 0.5, 3)

        DrawLeader(g, Xa, Ya, LOAD1 * SCLLOAD, ANGLE1, RAD, 0.0#, LOAD1, PenA, MyFont)
        ' The mark is drawn after the leader, so it sits on top of the arrow's base point.
        DrawMark(g, Xa, Ya, MySer)

        PenA.Dispose()
        RED.Dispose()
    End Sub

End Module
