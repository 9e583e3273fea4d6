' Plane geometry helpers that intersect rays, infinite lines and segments with each other, with a
' polyline, a box and a circle, and that interpolate values along sampled curves. A line is given
' either as a point plus a slope or angle, or as two points. Vertical cases, where X values are
' equal, get separate branches because the slope form can't express them. The intersection
' routines return a Boolean and write the crossing into ByRef outputs, often with tolerance from
' Math.Round at chosen decimal places. The segment and ray tests rely on LinesIntersect,
' LinesIntersectWithRounding and Find_VALinBetweenX for the crossing itself, then add their own
' range or direction checks; Find_VALatX hands back a segment index so later calls can resume from
' it.
Imports Clipper2Lib
Imports DeepEx

Partial Module Mod_Math

    ''' <summary>
    ''' Casts a ray from NC at angRAD against segment N1-N2 and writes the crossing into Nint. A ray
    ''' whose cosine is exactly zero is handled on its own, because its slope can't be formed. Every
    ''' other angle is turned into a slope for LinesIntersect, and the direction from NC to the
    ''' crossing is then compared with angRAD.
    ''' </summary>
    Public Function VectorLineSegmentIntersect(ByRef NC As Node3D, ByRef angRAD As Double, ByRef N1 As Node3D, ByRef N2 As Node3D, ByRef Nint As Node3D, Optional OptLookOnlyThisDir As Boolean = True) As Boolean
        Dim VAL As Double
        Dim ANG2 As Double
        Dim M As Double
        If Math.Cos(angRAD) = 0 Then
            ' The vertical ray can only meet the segment where NC.X lies inside the segment's x
            ' span. Outside it, the code falls through to the final Return False and Nint is left
            ' untouched.
            If NC.X <= Math.Max(N1.X, N2.X) And NC.X >= Math.Min(N1.X, N2.X) Then
                If N1.X < N2.X Then
                    ' The ends are passed in ascending X order, so VAL is the segment's height at
                    ' NC.X; e.g. N1=(0,0), N2=(4,8) and NC.X=1 give VAL=2.
                    VAL = Find_VALinBetweenX(NC.X, N1.X, N1.Y, N2.X, N2.Y)
                ElseIf N1.X > N2.X Then
                    VAL = Find_VALinBetweenX(NC.X, N2.X, N2.Y, N1.X, N1.Y)
                Else
                    ' A vertical segment has no single height at NC.X, so it is reported as no
                    ' crossing.
                    Return False
                End If
                If Math.Sin(angRAD) > 0 Then
                    'looking up
                    If VAL > N1.Y Then
                        Nint.X = NC.X
                        Nint.Y = VAL
                        Return True
                    Else
                        Return False
                    End If
                Else
                    'looking down
                    If VAL < N1.Y Then
                        Nint.X = NC.X
                        Nint.Y = VAL
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Else
            ' Tan gives the slope of the infinite line through NC. LinesIntersect is handed a
            ' line, not a ray, so the direction test below decides whether the crossing is
            ' accepted.
            M = Math.Tan(angRAD)
            If LinesIntersect(NC.X, NC.Y, M, N1.X, N1.Y, N2.X, N2.Y, Nint.X, Nint.Y) = True Then
                ' Nint may already hold LinesIntersect's crossing here, even when the direction
                ' test then returns False.
                ANG2 = FindAnglefromX(NC, Nint)
                If OptLookOnlyThisDir = True Then
                    ' In one-way mode, the cos and sin of the direction to Nint must match those
                    ' of angRAD, signs included, to one decimal. A crossing directly behind NC,
                    ' e.g. cos -1 against cos 1 for angRAD = 0, is therefore rejected.
                    If Math.Round(Math.Cos(ANG2), 1) = Math.Round(Math.Cos(angRAD), 1) And Math.Round(Math.Sin(ANG2), 1) = Math.Round(Math.Sin(angRAD), 1) Then
                        Return True
                    End If
                Else
                    ' Both-ways mode compares absolute values, so crossings ahead of and behind NC
                    ' on the same line both pass.
                    If Math.Round(Math.Abs(Math.Cos(ANG2)), 1) = Math.Round(Math.Abs(Math.Cos(angRAD)), 1) And Math.Round(Math.Abs(Math.Sin(ANG2)), 1) = Math.Round(Math.Abs(Math.Sin(angRAD)), 1) Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same steps as the Node3D overload, applied to NODE points. The two bodies match line for
    ''' line, so a change to one belongs in the other.
    ''' </summary>
    Public Function VectorLineSegmentIntersect(ByRef NC As NODE, ByRef angRAD As Double, ByRef N1 As NODE, ByRef N2 As NODE, ByRef Nint As NODE, Optional OptLookOnlyThisDir As Boolean = True) As Boolean
        Dim VAL As Double
        Dim ANG2 As Double
        Dim M As Double
        If Math.Cos(angRAD) = 0 Then
            If NC.X <= Math.Max(N1.X, N2.X) And NC.X >= Math.Min(N1.X, N2.X) Then
                If N1.X < N2.X Then
                    VAL = Find_VALinBetweenX(NC.X, N1.X, N1.Y, N2.X, N2.Y)
                ElseIf N1.X > N2.X Then
                    VAL = Find_VALinBetweenX(NC.X, N2.X, N2.Y, N1.X, N1.Y)
                Else
                    Return False
                End If
                If Math.Sin(angRAD) > 0 Then
                    'looking up
                    If VAL > N1.Y Then
                        Nint.X = NC.X
                        Nint.Y = VAL
                        Return True
                    Else
                        Return False
                    End If
                Else
                    'looking down
                    If VAL < N1.Y Then
                        Nint.X = NC.X
                        Nint.Y = VAL
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Else
            M = Math.Tan(angRAD)
            If LinesIntersect(NC.X, NC.Y, M, N1.X, N1.Y, N2.X, N2.Y, Nint.X, Nint.Y) = True Then
                ANG2 = FindAnglefromX(NC, Nint)
                If OptLookOnlyThisDir = True Then
                    If Math.Round(Math.Cos(ANG2), 1) = Math.Round(Math.Cos(angRAD), 1) And Math.Round(Math.Sin(ANG2), 1) = Math.Round(Math.Sin(angRAD), 1) Then
                        Return True
                    End If
                Else
                    If Math.Round(Math.Abs(Math.Cos(ANG2)), 1) = Math.Round(Math.Abs(Math.Cos(angRAD)), 1) And Math.Round(Math.Abs(Math.Sin(ANG2)), 1) = Math.Round(Math.Abs(Math.Sin(angRAD)), 1) Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Collects the crossings of the ray from NC with each segment of polyline P. Segments are
    ''' visited from the last point back or from the first point on, so the list order follows
    ''' OptLookFromRight. Each hit is a new NODE, and only crossings ahead of NC count, since
    ''' one-way mode is always passed.
    ''' </summary>
    Public Function VectorSurfaceLineIntersect(ByRef NC As NODE, ByRef angRAD As Double, ByRef P() As Dpoint, OptLookFromRight As Boolean) As List(Of NODE)
        Dim L As New List(Of NODE)
        Dim i As Integer
        Dim j As Integer
        Dim N1 As NODE
        Dim N2 As NODE
        Dim NT As NODE
        ' Nothing or a single-point polyline has no segment and yields an empty list, not Nothing.
        If P Is Nothing Then
            Return L
        Else
            i = P.GetUpperBound(0)
        End If
        If i = 0 Then Return L
        N1 = New NODE(False)
        N2 = New NODE(False)
        If OptLookFromRight = True Then
            'look from right to left, to intersect the last side first
            N2.X = P(i).X
            N2.Y = P(i).Y
            For j = i - 1 To 0 Step -1
                N1.X = P(j).X
                N1.Y = P(j).Y
                NT = New NODE(False)
                If VectorLineSegmentIntersect(NC, angRAD, N1, N2, NT, True) Then L.Add(NT)
                ' Copy_Node3D carries the current start vertex into N2, so the next, lower segment
                ' shares it as its end.
                Copy_Node3D(N1, N2)
            Next
        Else
            'look from left to right, to intersect the 1st side first
            N1.X = P(0).X
            N1.Y = P(0).Y
            For j = 1 To i
                N2.X = P(j).X
                N2.Y = P(j).Y
                NT = New NODE(False)
                If VectorLineSegmentIntersect(NC, angRAD, N1, N2, NT, True) Then L.Add(NT)
                ' Carries the end vertex over into N1 as the start of the next segment.
                Copy_Node3D(N2, N1)
            Next
        End If
        Return L
    End Function

    ''' <summary>
    ''' Crosses the infinite line through (X0,Y0) with slope m against segment (x1,y1)-(x2,y2) and
    ''' writes the crossing to Xc,Yc. The range test uses values rounded to iR decimals, so a
    ''' crossing just past an end still counts; e.g. Xc = 4.0004 against an end at 4 with iR = 3.
    ''' </summary>
    Public Function LinesIntersectWithRounding(ByVal X0 As Double, ByVal Y0 As Double, ByVal m As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef iR As Integer) As Boolean
        Dim M2 As Double
        Dim Xmn As Double
        Dim Xmx As Double
        Dim Rtn As Boolean = False

        If x1 <> x2 Then
            M2 = (y2 - y1) / (x2 - x1)

            ' Equates Y0 + m(x - X0) with y1 + M2(x - x1) and solves for x. E.g. X0=Y0=0, m=1 and
            ' segment (0,2)-(4,2) give M2=0, Xc=(0-2-0+0)/(0-1)=2 and Yc=2, which lies inside
            ' [0,4]. Parallel lines divide by zero, which for Double yields infinity or NaN, and
            ' the range test then fails.
            Xc = (Y0 - y1 - m * X0 + M2 * x1) / (M2 - m)
            Yc = y1 + M2 * (Xc - x1)

            Xmn = Math.Min(x1, x2)
            Xmx = Math.Max(x1, x2)

            ' Only the segment's x span is checked, because the line through (X0,Y0) has no ends.
            If Math.Round(Xc, iR) >= Math.Round(Xmn, iR) And Math.Round(Xc, iR) <= Math.Round(Xmx, iR) Then
                Rtn = True
            Else
                'return false
            End If
        Else
            ' A vertical segment fixes Xc at x1, so the line's height there is tested against the
            ' segment's y span, with Xmn and Xmx holding y bounds. E.g. X0=Y0=0, m=1 and the
            ' segment x=2 from y=0 to 5 give Yc=2, a crossing.
            Xc = x1
            Yc = Y0 + m * (Xc - X0)
            Xmn = Math.Min(y1, y2)
            Xmx = Math.Max(y1, y2)

            If Math.Round(Yc, iR) >= Math.Round(Xmn, iR) And Math.Round(Yc, iR) <= Math.Round(Xmx, iR) Then
                Rtn = True
            Else
                'return false
            End If
        End If

        Return Rtn

    End Function

    Public Function LineSegmentsIntesect(ByRef NA1 As NODE, ByRef NA2 As NODE, ByRef NB1 As NODE, ByRef NB2 As NODE, ByRef Ninter As NODE) As Boolean
        ' A missing output node is created so the Double overload has somewhere to write, and the
        ' caller receives it through ByRef.
        If Ninter Is Nothing Then Ninter = New NODE(False)
        Return LineSegmentsIntesect(NA1.X, NA1.Y, NA2.X, NA2.Y, NB1.X, NB1.Y, NB2.X, NB2.Y, Ninter.X, Ninter.Y)
    End Function

    ''' <summary>
    ''' Tests segment A=(Xa,Ya)-(Xb,yb) against segment (x1,y1)-(x2,y2). A non-vertical A is turned
    ''' into a point-and-slope line for LinesIntersect. Any crossing that call accepts is kept only
    ''' if it lies within A's own x span, compared without rounding.
    ''' </summary>
    Public Function LineSegmentsIntesect(ByVal Xa As Double, ByVal Ya As Double, ByVal Xb As Double, ByVal yb As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef Xc As Double, ByRef Yc As Double) As Boolean
        Dim M As Double
        Dim Rtn As Boolean = False
        Dim Y3 As Double

        If Xa <> Xb Then
            M = (yb - Ya) / (Xb - Xa)
            If LinesIntersect(Xa, Ya, M, x1, y1, x2, y2, Xc, Yc) = True Then
                If Xc >= Math.Min(Xa, Xb) And Xc <= Math.Max(Xa, Xb) Then
                    Rtn = True
                End If
            End If
        Else  'Xa=Xb -> the segment A lies on a vertical line
            'Y=VAL1 + (X-X1) * (VAL2-VAL1)/(X2-X1)
            'Then X1   X2   X3=Xa = given and all we have to solve is Y3
            If Math.Min(x1, x2) <= Xa And Math.Max(x1, x2) >= Xa Then
                ' A vertical A is handled by reading the other segment's height at Xa, which needs
                ' Xa inside that segment's x span. The crossing is kept only if that height lies
                ' between Ya and yb.
                Y3 = Find_VALinBetweenX(Xa, x1, y1, x2, y2)
                If Y3 <= Math.Max(Ya, yb) And Y3 >= Math.Min(Ya, yb) Then Xc = Xa : Yc = Y3 : Rtn = True
            End If
        End If

        LineSegmentsIntesect = Rtn
    End Function

    ''' <summary>
    ''' Same steps as the Double overload above, with the four ends given as Dpoint values: PTA-PTB
    ''' plays segment A and PTC-PTD the other segment.
    ''' </summary>
    Public Function LineSegmentsIntesect(ByRef PTA As Dpoint, ByRef PTB As Dpoint, ByRef PTC As Dpoint, ByRef PTD As Dpoint, ByRef Xc As Double, ByRef Yc As Double) As Boolean
        Dim M As Double
        Dim Rtn As Boolean = False
        Dim Y3 As Double

        If PTA.X <> PTB.X Then
            M = (PTB.Y - PTA.Y) / (PTB.X - PTA.X)
            If LinesIntersect(PTA.X, PTA.Y, M, PTC.X, PTC.Y, PTD.X, PTD.Y, Xc, Yc) = True Then
                If Xc >= Math.Min(PTA.X, PTB.X) And Xc <= Math.Max(PTA.X, PTB.X) Then
                    Rtn = True
                End If
            End If
        Else  'Xa=Xb -> the segment A lies on a vertical line
            'Y=VAL1 + (X-X1) * (VAL2-VAL1)/(X2-X1)
            'Then X1   X2   X3=Xa = given and all we have to solve is Y3
            If Math.Min(PTC.X, PTD.X) <= PTA.X And Math.Max(PTC.X, PTD.X) >= PTA.X Then
                Y3 = Find_VALinBetweenX(PTA.X, PTC.X, PTC.Y, PTD.X, PTD.Y)
                If Y3 <= Math.Max(PTA.Y, PTB.Y) And Y3 >= Math.Min(PTA.Y, PTB.Y) Then Xc = PTA.X : Yc = Y3 : Rtn = True
            End If
        End If

        LineSegmentsIntesect = Rtn
    End Function

    ''' <summary>
    ''' Node3D form with tolerance. The non-vertical case goes through LinesIntersectWithRounding at
    ''' 3 decimals. The vertical cases compare heights rounded to 4 decimals and store the rounded
    ''' height in Pint.Y.
    ''' </summary>
    Public Function LineSegmentsIntesect(ByRef PTA As Node3D, ByRef PTB As Node3D, ByRef PTC As Node3D, ByRef PTD As Node3D, ByRef Pint As Node3D) As Boolean
        Dim M As Double
        Dim Rtn As Boolean = False
        Dim Y3 As Double

        If PTA.X <> PTB.X Then
            M = (PTB.Y - PTA.Y) / (PTB.X - PTA.X)
            If LinesIntersectWithRounding(PTA.X, PTA.Y, M, PTC.X, PTC.Y, PTD.X, PTD.Y, Pint.X, Pint.Y, 3) = True Then
                If Pint.X >= Math.Min(PTA.X, PTB.X) And Pint.X <= Math.Max(PTA.X, PTB.X) Then
                    Rtn = True
                End If
            End If
        Else  'Xa=Xb -> the segment A lies on a vertical line
            'Y=VAL1 + (X-X1) * (VAL2-VAL1)/(X2-X1)
            'Then X1   X2   X3=Xa = given and all we have to solve is Y3
            If Math.Min(PTC.X, PTD.X) <= PTA.X And Math.Max(PTC.X, PTD.X) >= PTA.X Then
                ' The Node3D overload of Find_VALinBetweenX returns PTC.Y for a vertical PTC-PTD
                ' instead of dividing by zero. So when both segments are vertical on the same x,
                ' PTC.Y is what gets checked against A's y span.
                Y3 = Find_VALinBetweenX(PTA.X, PTC, PTD)
                If Math.Round(Y3, 4) <= Math.Round(Math.Max(PTA.Y, PTB.Y), 4) And Math.Round(Y3, 4) >= Math.Round(Math.Min(PTA.Y, PTB.Y), 4) Then Pint.X = PTA.X : Pint.Y = Math.Round(Y3, 4) : Rtn = True
            End If
        End If
        ' When PTC-PTD is vertical and nothing was accepted yet, the roles are swapped: A's height
        ' at PTC.X is tested against the vertical segment's y span at 4 decimals.
        If Rtn = False And PTC.X = PTD.X Then
            'ok on some occasions A is vert. but Segment B also could be
            If Math.Min(PTA.X, PTB.X) <= PTC.X And Math.Max(PTA.X, PTB.X) >= PTC.X Then
                Y3 = Find_VALinBetweenX(PTC.X, PTA.X, PTA.Y, PTB.X, PTB.Y)
                If Math.Round(Y3, 4) <= Math.Round(Math.Max(PTC.Y, PTD.Y), 4) And Math.Round(Y3, 4) >= Math.Round(Math.Min(PTC.Y, PTD.Y), 4) Then Pint.X = PTC.X : Pint.Y = Math.Round(Y3, 4) : Rtn = True
            End If
        End If

        LineSegmentsIntesect = Rtn
    End Function

    ''' <summary>
    ''' True only when the segments cross at a point other than (x1,y1), compared after rounding to
    ''' iR decimals. E.g. with iR = 3, a crossing at (2.0001, 0) against a start at (2, 0) counts as
    ''' touching that end and gives False. A crossing at (x2,y2) is not excluded.
    ''' </summary>
    Public Function LineSegmentsIntersectLine1InMiddle(ByVal Xa As Double, ByVal Ya As Double, ByVal Xb As Double, ByVal yb As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal iR As Integer) As Boolean
        Dim Xc As Double
        Dim yc As Double


        If LineSegmentsIntesect(Xa, Ya, Xb, yb, x1, y1, x2, y2, Xc, yc) = True Then
            If Math.Round(Xc, iR) = Math.Round(x1, iR) And Math.Round(yc, iR) = Math.Round(y1, iR) Then
                LineSegmentsIntersectLine1InMiddle = False
            Else
                LineSegmentsIntersectLine1InMiddle = True
            End If
        Else
            LineSegmentsIntersectLine1InMiddle = False
        End If

    End Function

    Public Function LinesInfiniteIntersect(ByVal x1 As Double, ByVal y1 As Double, ByVal m1 As Double, ByVal IsLine1Vert As Boolean, ByVal x2 As Double, ByVal y2 As Double, ByVal m2 As Double, ByRef xi As Double, ByRef yi As Double) As Boolean
        Dim Rtn As Boolean = False
        If m1 <> m2 And IsLine1Vert = False Then
            xi = (y1 - y2 + m2 * x2 - m1 * x1) / (m2 - m1)
            yi = m1 * (xi - x1) + y1
            Rtn = True
        End If
        If IsLine1Vert = True Then
            xi = x1
            yi = m2 * (xi - x2) + y2
            Rtn = True
        End If
        LinesInfiniteIntersect = Rtn
    End Function

    Public Function LinesInfiniteIntersect(ByVal x1 As Double, ByVal y1 As Double, ByVal m1 As Double, ByVal IsLine1Vert As Boolean, ByVal x2 As Double, ByVal y2 As Double, ByVal m2 As Double, ByRef IsLine2Vert As Boolean, ByRef xi As Double, ByRef yi As Double) As Boolean
        ' Identical base points are shared by both lines, so that point is returned before any
        ' slope check, even for parallel or coincident lines.
        If x1 = x2 And y1 = y2 Then xi = x1 : yi = y1 : Return True
        If IsLine1Vert = False And IsLine2Vert = False Then
            If m1 <> m2 Then
                xi = (y1 - y2 + m2 * x2 - m1 * x1) / (m2 - m1)
                yi = m1 * (xi - x1) + y1
                Return True
            Else
                Return False
            End If
        ElseIf IsLine1Vert = True And IsLine2Vert = False Then
            xi = x1
            yi = m2 * (xi - x2) + y2
            Return True
        ElseIf IsLine1Vert = False And IsLine2Vert = True Then
            xi = x2
            yi = m1 * (xi - x1) + y1
            Return True
        Else
            Return False

        End If
    End Function

    ''' <summary>
    ''' Builds each line's slope from its two points and flags the line vertical when their X values
    ''' are equal. The slope of a vertical line stays 0 and is ignored by LinesInfiniteIntersect.
    ''' </summary>
    Public Function LinesInfiniteIntersectWithPointDef(ByVal x1 As Double, ByVal y1 As Double, ByRef x12 As Double, ByRef y12 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef x22 As Double, ByRef y22 As Double, ByRef xi As Double, ByRef yi As Double) As Boolean
        Dim m1 As Double
        Dim IsLine1Vert As Boolean
        Dim m2 As Double
        Dim IsLine2Vert As Boolean
        If x1 = x12 Then IsLine1Vert = True Else m1 = (y12 - y1) / (x12 - x1)
        If x2 = x22 Then IsLine2Vert = True Else m2 = (y22 - y2) / (x22 - x2)
        Return LinesInfiniteIntersect(x1, y1, m1, IsLine1Vert, x2, y2, m2, IsLine2Vert, xi, yi)
    End Function

    ''' <summary>
    ''' Node wrapper: A1-A2 and B1-B2 each define an infinite line, and the crossing goes to PT.X
    ''' and PT.Y.
    ''' </summary>
    Public Function LinesInfiniteIntersectWithNodeDef(ByRef A1 As NODE, ByRef A2 As NODE, ByRef B1 As NODE, ByRef B2 As NODE, ByRef PT As NODE) As Boolean
        Return LinesInfiniteIntersectWithPointDef(A1.X, A1.Y, A2.X, A2.Y, B1.X, B1.Y, B2.X, B2.Y, PT.X, PT.Y)
    End Function

    ''' <summary>
    ''' Intersects the line through (Xo,Yo) at angle THETArad with the box bounds and returns two
    ''' points with side codes: 0 for Ymax, 1 for Xmin, 2 for Ymin, 3 for Xmax, and -1 for unset.
    ''' After the final swap, Xc1,Yc1 is the end reached going along THETArad and Xc2,Yc2 is the one
    ''' behind it.
    ''' </summary>
    Public Function ArrowBoxIntersect(ByRef Xo As Double, ByVal Yo As Double, ByRef THETArad As Double,
                                      ByRef Xmin As Double, ByRef Xmax As Double, ByRef Ymax As Double, ByRef Ymin As Double,
                                      ByRef Xc1 As Double, ByRef Yc1 As Double, ByRef IsSide1 As Integer, ByRef Xc2 As Double, ByRef Yc2 As Double, ByRef IsSide2 As Integer) As Boolean
        Dim Rtn As Boolean = False
        Dim Y3 As Double
        Dim M As Double
        Dim X3 As Double
        Dim Y4 As Double

        IsSide1 = -1 : IsSide2 = -1

        'Test simple directions
        Select Case Math.Round(Math.Sin(THETArad), 5)
            ' A sine that rounds to exactly 1 or -1 at 5 decimals is treated as vertical, because
            ' its tangent can't be used. When Xo is outside the box's x span, these cases fall
            ' through to the slope path.
            Case Is = 1
                If Xo >= Xmin And Xo <= Xmax Then
                    Xc1 = Xo : Yc1 = Ymax : IsSide1 = 0
                    Xc2 = Xo : Yc2 = Ymin : IsSide2 = 2
                    Return True
                End If
            Case Is = -1
                If Xo >= Xmin And Xo <= Xmax Then
                    Xc1 = Xo : Yc1 = Ymin : IsSide1 = 2
                    Xc2 = Xo : Yc2 = Ymax : IsSide2 = 0
                    Return True
                End If
        End Select

        M = Math.Tan(THETArad)
        ' The line's heights at the left and right sides decide each end. Inside [Ymin,Ymax] the
        ' end sits on that side; otherwise it sits on the bottom or top, where the line reaches
        ' that height. E.g. Xo=Yo=0, 45 degrees, x in [-1,2] and y in [-1,1]: Y3=-1 gives (-1,-1)
        ' on side 1, and Y4=2 gives (1,1) on side 0.
        Y3 = Yo + M * (Xmin - Xo)
        Y4 = Yo + M * (Xmax - Xo)

        If Y3 <= Ymax And Y3 >= Ymin Then
            Xc1 = Xmin : Yc1 = Y3 : IsSide1 = 1 : Rtn = True
        ElseIf Y3 < Ymin Then
            Xc1 = Xo + (Ymin - Yo) / M : Yc1 = Ymin : IsSide1 = 2 : Rtn = True
        ElseIf Y3 > Ymax Then
            Xc1 = Xo + (Ymax - Yo) / M : Yc1 = Ymax : IsSide1 = 0 : Rtn = True
        End If

        If Y4 <= Ymax And Y4 >= Ymin Then
            Xc2 = Xmax : Yc2 = Y4 : IsSide2 = 3 : Rtn = True
        ElseIf Y4 < Ymin Then
            Xc2 = Xo + (Ymin - Yo) / M : Yc2 = Ymin : IsSide2 = 2 : Rtn = True
        ElseIf Y4 > Ymax Then
            Xc2 = Xo + (Ymax - Yo) / M : Yc2 = Ymax : IsSide2 = 0 : Rtn = True
        End If
        'swapping in 1st and 4th arrows
        X3 = Math.Cos(THETArad)
        Y4 = Math.Sin(THETArad)
        ' X3 and Y4 now hold cos and sin. Pointing right (cos > 0, or cos = 0 with sin >= 0), the
        ' forward end is on the right, so the pair is swapped; the example then yields (1,1) on
        ' side 0 first and (-1,-1) on side 1 second. Pointing left, the left end is already first.
        If X3 >= 0 And Y4 >= 0 Then
            'arrow 1st
            SwapValues(Xc1, Xc2)
            SwapValues(Yc1, Yc2)
            ' M is borrowed as a temporary to swap the side codes.
            M = IsSide1 : IsSide1 = IsSide2 : IsSide2 = CInt(M)
        ElseIf X3 < 0 And Y4 >= 0 Then
            'arrow 2nd
        ElseIf X3 <= 0 And Y4 < 0 Then
            'arrow 3rd
        ElseIf X3 >= 0 And Y4 < 0 Then
            'arrow 4rth
            SwapValues(Xc1, Xc2)
            SwapValues(Yc1, Yc2)
            M = IsSide1 : IsSide1 = IsSide2 : IsSide2 = CInt(M)
        End If


        Return Rtn
    End Function

    ''' <summary>
    ''' True when every (X(i),Y(i)) lies on segment (X1,Y1)-(X2,Y2) according to PointBelongsToLine.
    ''' An empty X array passes, and any exception, such as Y shorter than X or a Nothing array,
    ''' gives False.
    ''' </summary>
    Public Function PointsBelongToLine(ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef X() As Double, ByRef Y() As Double, ByVal SigDigits As Integer) As Boolean
        Dim i As Integer
        Try
            For i = 0 To X.GetUpperBound(0)
                If PointBelongsToLine(X1, Y1, X2, Y2, X(i), Y(i), SigDigits) = False Then Return False
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' For a vertical segment, the point must share X1 exactly and lie within the y span. Otherwise
    ''' X must lie in the x span, unrounded, and the line's height at X must equal Y after
    ''' Math.Round to SigDigits decimal places. E.g. (0,0)-(10,5) with point (4, 2.0004) and
    ''' SigDigits 3 gives 2.000 on both sides, so True.
    ''' </summary>
    Public Function PointBelongsToLine(ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef X As Double, ByRef Y As Double, ByVal SigDigits As Integer) As Boolean
        Dim M As Double
        If X1 = X2 Then
            If X = X1 And Y <= Math.Max(Y1, Y2) And Y >= Math.Min(Y1, Y2) Then Return True
        End If
        If X >= Math.Min(X1, X2) And X <= Math.Max(X1, X2) Then
            ' A vertical segment reaches this line only when X = X1 but Y is off it. The slope is
            ' then infinite or NaN, the height is NaN, and the comparison is False.
            M = (Y2 - Y1) / (X2 - X1)
            If Math.Round(Y1 + M * (X - X1), SigDigits) = Math.Round(Y, SigDigits) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Node overloads compare only X and Y.
    ''' </summary>
    Public Function PointBelongsToLine(ByVal N1 As NODE, ByVal N2 As NODE, ByRef NP As NODE, ByVal SigDigits As Integer) As Boolean
        Return PointBelongsToLine(N1.X, N1.Y, N2.X, N2.Y, NP.X, NP.Y, SigDigits)
    End Function

    Public Function PointBelongsToLine(ByVal N1 As Node3D, ByVal N2 As Node3D, ByRef NP As Node3D, ByVal SigDigits As Integer) As Boolean
        Return PointBelongsToLine(N1.X, N1.Y, N2.X, N2.Y, NP.X, NP.Y, SigDigits)
    End Function

    ''' <summary>
    ''' Collapses runs of consecutive equal points, matched by exact X and Y, to their first point.
    ''' The loop runs from the end so RemoveAt only shifts items already visited. The first and last
    ''' points are not compared with each other.
    ''' </summary>
    Public Sub PointListRemoveSequentialDuplicates(ByRef v As List(Of Dpoint))
        If v.Count > 1 Then
            For i = v.Count - 1 To 1 Step -1
                If v(i).X = v(i - 1).X And v(i).Y = v(i - 1).Y Then
                    v.RemoveAt(i)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same for Node3D lists; only X and Y are compared, and any other member is ignored.
    ''' </summary>
    Public Sub PointListRemoveSequentialDuplicates(ByRef v As List(Of Node3D))
        If v.Count > 1 Then
            For i = v.Count - 1 To 1 Step -1
                If v(i).X = v(i - 1).X And v(i).Y = v(i - 1).Y Then
                    v.RemoveAt(i)
                End If
            Next
        End If
    End Sub

    Public Function LineCircleIntersect(ByRef x1 As Double, ByRef y1 As Double, ByRef THETArad As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef r As Double, ByRef Xp1 As Double, ByRef Yp1 As Double) As Boolean
        'check if line intersects circle with center (Xc,Yc), radius R, sloping using TETHA and passing by a node(x1,y1)
        'creates Also the projected point on the line from the circle's center which has the shortest distance to the center
        Projection_PointToLine(x1, y1, THETArad, Xc, Yc, Xp1, Yp1)
        ' True when the projected point lies within r of the centre, so a tangent line counts as a
        ' hit.
        If Math.Sqrt((Xp1 - Xc) ^ 2 + (Yp1 - Yc) ^ 2) <= r Then
            Return True
        Else
            ' Otherwise the projection is repeated with the angle turned by pi. Xp1,Yp1 keep the
            ' last projection computed, also when False is returned.
            Projection_PointToLine(x1, y1, THETArad + Math.PI, Xc, Yc, Xp1, Yp1)
            If Math.Sqrt((Xp1 - Xc) ^ 2 + (Yp1 - Yc) ^ 2) <= r Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns how far VAL falls from the lower-valued end toward the higher one, as a fraction,
    ''' and writes the matching point. A result of -1 means VAL lies outside the two values, and
    ''' Xi,Yi are then left untouched.
    ''' </summary>
    Public Function Find_InterValPoint(ByRef VAL As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef Val1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef VAL2 As Double, ByRef Xi As Double, ByRef Yi As Double) As Double
        'finds point coords xi,yi, with value val, between X1,Y1,Val1 and X2,Y2, Val2
        Dim Rtn As Double
        Rtn = -1
        ' Val1 >= VAL2 means point 2 has the lower value, so the fraction runs from point 2. E.g.
        ' Val1=10 at (0,0), VAL2=0 at (10,0) and VAL=2.5 give Rtn=0.25 and Xi=10+0.25*(0-10)=7.5.
        If Val1 >= VAL2 Then
            If VAL <= Val1 And VAL >= VAL2 Then
                If Val1 <> VAL2 Then
                    If VAL2 > Val1 Then
                        Rtn = (VAL - Val1) / (VAL2 - Val1)
                        Xi = X1 + Rtn * (X2 - X1)
                        Yi = Y1 + Rtn * (Y2 - Y1)
                    ElseIf Val1 > VAL2 Then
                        Rtn = (VAL - VAL2) / (Val1 - VAL2)
                        Xi = X2 + Rtn * (X1 - X2)
                        Yi = Y2 + Rtn * (Y1 - Y2)
                    End If
                Else
                    ' Equal end values give no direction to interpolate in, so the midpoint is
                    ' returned with fraction 0.
                    Xi = (X1 + X2) / 2
                    Yi = (Y1 + Y2) / 2
                    Rtn = 0
                End If
            End If
        Else 'val2>val1
            ' VAL2 > Val1: point 1 is the lower end, and the fraction runs from it.
            If VAL >= Val1 And VAL <= VAL2 Then
                If Val1 <> VAL2 Then
                    If VAL2 > Val1 Then
                        Rtn = (VAL - Val1) / (VAL2 - Val1)
                        Xi = X1 + Rtn * (X2 - X1)
                        Yi = Y1 + Rtn * (Y2 - Y1)
                    ElseIf Val1 > VAL2 Then
                        Rtn = (VAL - VAL2) / (Val1 - VAL2)
                        Xi = X2 + Rtn * (X1 - X2)
                        Yi = Y2 + Rtn * (Y1 - Y2)
                    End If
                Else
                    Xi = (X1 + X2) / 2
                    Yi = (Y1 + Y2) / 2
                    Rtn = 0
                End If
            End If
        End If
        Return Rtn
    End Function

    ''' <summary>
    ''' Straight-line interpolation of the value at Xi, or extrapolation outside [X1,X2]; e.g. (0,0)
    ''' and (4,8) at Xi=1 give 2. Equal X1 and X2 divide by zero, giving infinity or NaN rather than
    ''' an error.
    ''' </summary>
    Public Function Find_VALinBetweenX(ByRef Xi As Double, ByRef X1 As Double, ByRef VAL1 As Double, ByRef X2 As Double, ByRef VAL2 As Double) As Double
        Return VAL1 + (Xi - X1) * (VAL2 - VAL1) / (X2 - X1)
    End Function
    Public Function Find_VALinBetweenX(ByRef Xi As Double, ByRef PT1 As Dpoint, ByRef PT2 As Dpoint) As Double
        Return PT1.Y + (Xi - PT1.X) * (PT2.Y - PT1.Y) / (PT2.X - PT1.X)
    End Function
    ''' <summary>
    ''' Unlike the other overloads, a vertical pair returns PT1.Y instead of dividing by zero.
    ''' </summary>
    Public Function Find_VALinBetweenX(ByRef Xi As Double, ByRef PT1 As Node3D, ByRef PT2 As Node3D) As Double
        If PT2.X <> PT1.X Then
            Return PT1.Y + (Xi - PT1.X) * (PT2.Y - PT1.Y) / (PT2.X - PT1.X)
        Else
            Return PT1.Y
        End If
    End Function
    ''' <summary>
    ''' Inverse interpolation: the X at height Yi on the line through the two points. Equal Y values
    ''' divide by zero.
    ''' </summary>
    Public Function Find_xVALinBetweenY(ByRef Yi As Double, ByRef PT1 As Node3D, ByRef PT2 As Node3D) As Double
        Return PT1.X + (Yi - PT1.Y) * (PT2.X - PT1.X) / (PT2.Y - PT1.Y)
    End Function
    Public Function Find_xVALinBetweenY(ByRef Yi As Double, ByRef PT1 As Dpoint, ByRef PT2 As Dpoint) As Double
        Return PT1.X + (Yi - PT1.Y) * (PT2.X - PT1.X) / (PT2.Y - PT1.Y)
    End Function

    ''' <summary>
    ''' Scans the polyline segments (X(I),Y(I))-(X(I+1),Y(I+1)) from StartI and stops at the first
    ''' whose x span contains Xi1, interpolating there. StartI comes back as that segment's index,
    ''' so calls with rising x can resume from it. When nothing is found, VAL is 0, StartI is
    ''' unchanged and False is returned. E.g. X={0,1,2}, Y={0,4,6} and Xi1=1.5 give VAL=5 and
    ''' StartI=1.
    ''' </summary>
    Public Function Find_VALatX(ByRef X() As Double, ByRef Y() As Double, ByRef Xi1 As Double, ByRef VAL As Double, Optional ByRef StartI As Integer = 0) As Boolean
        'find value from vector X,Y at a defined x point, (Xi1).
        'Note : the process starts at index StartI and gives the final index in StartI 
        Dim I As Integer
        Dim IM As Integer
        Dim OptFound As Boolean = False
        Dim Xc As Double = 0
        IM = X.GetUpperBound(0)
        ' Errors such as Y being shorter than X are swallowed. The result is then whatever was
        ' found before the error, normally False with VAL 0.
        Try
            For I = Math.Max(StartI, 0) To IM - 1
                If X(I) <> X(I + 1) Then
                    If Xi1 >= Math.Min(X(I), X(I + 1)) And Xi1 <= Math.Max(X(I), X(I + 1)) Then
                        Xc = Find_VALinBetweenX(Xi1, X(I), Y(I), X(I + 1), Y(I + 1))
                        OptFound = True : StartI = I : Exit For
                    End If
                Else
                    ' A vertical step at Xi1 has two values, and the one with the larger magnitude
                    ' is returned. Such a step is reached only if no earlier segment already
                    ' contains Xi1, because a segment's span includes its ends.
                    If Xi1 = X(I) Then
                        If Math.Abs(Y(I)) >= Math.Abs(Y(I + 1)) Then
                            Xc = Y(I)
                            OptFound = True : StartI = I : Exit For
                        Else
                            StartI = I
                            Xc = Y(I + 1) : OptFound = True : Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

        VAL = Xc
        Return OptFound
    End Function
    ''' <summary>
    ''' Same scan, reading the values from column j2 of the two-dimensional Y.
    ''' </summary>
    Public Function Find_VALatX(ByRef X() As Double, ByRef Y(,) As Double, ByRef j2 As Integer, ByRef Xi1 As Double, ByRef VAL As Double, ByRef StartI As Integer) As Boolean
        'find value from vector X,Y at a defined x point, (Xi1).
        'Note : the process starts at index StartI and gives the final index in StartI 
        Dim I As Integer
        Dim IM As Integer
        Dim OptFound As Boolean = False
        Dim Xc As Double = 0
        I = Math.Max(StartI, 0)
        IM = X.GetUpperBound(0)

        Try
            For I = I To IM - 1
                If X(I) <> X(I + 1) Then
                    If Xi1 >= Math.Min(X(I), X(I + 1)) And Xi1 <= Math.Max(X(I), X(I + 1)) Then
                        Xc = Find_VALinBetweenX(Xi1, X(I), Y(I, j2), X(I + 1), Y(I + 1, j2))
                        OptFound = True : StartI = I : Exit For
                    End If
                Else
                    If Xi1 = X(I) Then
                        If Math.Abs(Y(I, j2)) >= Math.Abs(Y(I + 1, j2)) Then
                            Xc = Y(I, j2)
                            OptFound = True : StartI = I : Exit For
                        Else
                            StartI = I
                            Xc = Y(I + 1, j2) : OptFound = True : Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        VAL = Xc
        Return OptFound
    End Function

    ''' <summary>
    ''' List form of the same scan. StartI is not clamped at 0 here; an index out of range raises an
    ''' error inside the Try, and the call ends with False.
    ''' </summary>
    Public Function Find_VALatX(ByRef L As List(Of Dpoint), ByRef Xi1 As Double, ByRef VAL As Double, ByRef StartI As Integer) As Boolean
        'find value from vector X,Y at a defined x point, (Xi1).
        'Note : the process starts at index StartI and gives the final index in StartI 
        Dim I As Integer
        Dim IM As Integer
        Dim OptFound As Boolean = False
        Dim Xc As Double = 0
        IM = L.Count - 1
        Try
            For I = StartI To IM - 1
                If L(I).X <> L(I + 1).X Then
                    If Xi1 >= Math.Min(L(I).X, L(I + 1).X) And Xi1 <= Math.Max(L(I).X, L(I + 1).X) Then
                        Xc = Find_VALinBetweenX(Xi1, L(I).X, L(I).Y, L(I + 1).X, L(I + 1).Y)
                        OptFound = True : StartI = I : Exit For
                    End If
                Else
                    If Xi1 = L(I).X Then
                        If Math.Abs(L(I).Y) >= Math.Abs(L(I + 1).Y) Then
                            Xc = L(I).Y
                            OptFound = True : StartI = I : Exit For
                        Else
                            StartI = I
                            Xc = L(I + 1).Y : OptFound = True : Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        VAL = Xc
        Return OptFound
    End Function

End Module
