' Provides 2D geometry helpers for CAD data. An affine transform rotates points or vertices, then
' scales them, then shifts them. A holder keeps translation, rotation and per-axis scale values, a
' polar type pairs a distance with an angle, and a line equation can find where two lines
' intersect. The classes share no state. affineTrans and sLineEquation treat differences below a
' small epsilon as zero, for rotation angles and for slope or x differences respectively.
Imports HelixPile.CalnotoCad

Namespace CalnotoCad

''' <summary>
''' Holds a rotation in degrees, per-axis scales and a shift, applied in that order: rotate about
''' the origin, scale, then add dx and dy.
''' </summary>
Class affineTrans
    Friend dx, dy, scaleX, scaleY, rotation As Double
    Private Const epsilon As Double = 0.0000001
    Sub New(deltaX As Double, deltaY As Double, Optional scale_X As Double = 1.0, Optional scale_Y As Double = 1.0, Optional rotation_p As Double = 0)
        dx = deltaX : dy = deltaY
        scaleX = scale_X : scaleY = scale_Y
        rotation = rotation_p
    End Sub
    Public Function translatePoint2D(x As Double, y As Double, Optional z As Double = 0) As Double()
        Dim outPt(2) As Double
        Dim ox As Double = x, oy As Double = y
        'applica la rotazione sul piano x/y
        If Math.Abs(rotation) > epsilon Then
            ' A rotation below epsilon skips the trigonometry. Otherwise the formula turns points
            ' clockwise by the angle: at 90 degrees (1,0) becomes (0,-1), and with scale 2 and dx
            ' 5 it ends at (5,-2).
            Dim ang As Double = deg2rad(rotation)
            Dim nsin As Double = Math.Sin(ang), ncos As Double = Math.Cos(ang)
            ox = (x * ncos) + (y * nsin)
            oy = -(x * nsin) + (y * ncos)
        End If
        'applica lo scale
        ox *= scaleX : oy *= scaleY
        'applica lo spostamento
        outPt(0) = ox + dx : outPt(1) = oy + dy : outPt(2) = z
        Return outPt
    End Function
    ''' <summary>
    ''' Runs the same steps as translatePoint2D on a vertex and returns a new vertex whose z is
    ''' copied unchanged from the input; the input vertex is never assigned to.
    ''' </summary>
    Public Function translateVertex(inVert As sVertexType) As sVertexType
        Dim outVert As New sVertexType
        Dim ox As Double = inVert.x, oy As Double = inVert.y
        'applica la rotazione sul piano x/y
        If Math.Abs(rotation) > epsilon Then
            Dim ang As Double = deg2rad(rotation)
            Dim nsin As Double = Math.Sin(ang), ncos As Double = Math.Cos(ang)
            ox = (inVert.x * ncos) + (inVert.y * nsin)
            oy = -(inVert.x * nsin) + (inVert.y * ncos)
        End If
        'applica lo scale
        ox *= scaleX : oy *= scaleY
        'applica la traslazione
        outVert.x = ox + dx : outVert.y = oy + dy : outVert.z = inVert.z
        Return outVert
    End Function
    Private Function deg2rad(angle As Double) As Double
        Return angle * Math.PI / 180.0
    End Function
End Class
''' <summary>
''' Scale values are kept per axis; the scale property is a shortcut that sets all three at once.
''' </summary>
Class sTransform
    Property dx As Double
    Property dy As Double
    Property dz As Double
    Property rot As Double
    Private _scale As Double
    Private _scaleX As Double
    Private _scaleY As Double
    Private _scaleZ As Double
    Public Property scale As Double
        Get
            Return _scale
        End Get
        Set(value As Double)
            _scale = value
            ' Writing scale overwrites scaleX, scaleY and scaleZ. Setting one axis afterwards
            ' leaves scale holding the older uniform value, so read the per-axis properties when
            ' they may differ.
            scaleX = value : scaleY = value : scaleZ = value
        End Set
    End Property
    Property scaleX As Double
        Get
            Return _scaleX
        End Get
        Set(value As Double)
            _scaleX = value
        End Set
    End Property
    Property scaleY As Double
        Get
            Return _scaleY
        End Get
        Set(value As Double)
            _scaleY = value
        End Set
    End Property
    Property scaleZ As Double
        Get
            Return _scaleZ
        End Get
        Set(value As Double)
            _scaleZ = value
        End Set
    End Property

    Sub New()
        ' Going through the scale property starts all three axis scales at 1.
        scale = 1.0 : rot = 0 : dx = 0 : dy = 0
    End Sub

End Class
''' <summary>
''' The angle is stored only in radians, and the degree and grad accessors convert on each call:
''' setAngleDeg(90) stores pi/2, and getAngleGrad then returns 100.
''' </summary>
Public Class sPolar
    Property distance As Double
    Private _angleInRad As Double
    Sub New()
    End Sub
    Sub New(dist As Double, angleInRad As Double)
        distance = dist : _angleInRad = angleInRad
    End Sub
    Friend Function getAngleRad() As Double
        Return _angleInRad
    End Function
    Friend Function getAngleDeg() As Double
        Return _angleInRad * 180 / Math.PI
    End Function
    Friend Function getAngleGrad() As Double
        Return _angleInRad * 200 / Math.PI
    End Function
    Friend Sub setAngleRad(angle As Double)
        _angleInRad = angle
    End Sub
    Friend Sub setAngleDeg(angle As Double)
        _angleInRad = angle * Math.PI / 180
    End Sub
    Friend Sub setAngleGrad(angle As Double)
        _angleInRad = angle * Math.PI / 200
    End Sub
End Class

''' <summary>
''' Stores a line as y = k*x + a or, when V is set, as the vertical line x = a.
''' </summary>
Class sLineEquation
    Private Const EPSILON As Double = 0.0000001
    Property k As Double          'coefficente angolare
    Property a As Double          'ordinata al centro
    Property V As Boolean         'indica se la retta e' verticale
    Sub New(ByRef p1 As sVertexType, ByRef p2 As sVertexType)
        Dim numer As Double = p2.y - p1.y, denom As Double = p2.x - p1.x
        ' Points whose x values differ by less than EPSILON give a vertical line. Otherwise (0,1)
        ' and (2,5) give k = 2 and a = 1.
        If Math.Abs(denom) < EPSILON Then
            V = True : k = 0 : a = p1.x
        Else
            V = False : k = numer / denom : a = p1.y - (k * p1.x)
        End If
    End Sub
    Friend Function getY(x As Double) As Double
        Return (k * x) + a
    End Function
    Friend Function getX(y As Double) As Double
        Dim x As Double
        ' For a vertical line the y argument is ignored and the stored x is returned.
        If V Then
            x = a
        Else
            x = (y - a) / k
        End If
        Return x
    End Function
    ''' <summary>
    ''' Returns Nothing when both lines are vertical or their slopes match within EPSILON, which
    ''' includes the same line given twice; any returned vertex has z = 0.
    ''' </summary>
    Friend Function intersectXY(ByRef line2 As sLineEquation) As sVertexType
        Dim vtx As sVertexType
        With Me
            Dim ix As Double, iy As Double
            If line2.V Then
                If .V Then  'due rette verticali non possono intersecarsi
                    vtx = Nothing
                Else
                    ' The argument 1 is arbitrary, since getX on a vertical line ignores it.
                    ix = line2.getX(1)
                    iy = .getY(ix)
                    vtx = New sVertexType(ix, iy, 0)
                End If
            ElseIf .V Then
                ix = .getX(1)
                iy = line2.getY(ix)
                vtx = New sVertexType(ix, iy, 0)
            Else
                If Math.Abs(.k - line2.k) < EPSILON Then
                    vtx = Nothing       'rette //
                Else
                    ' Comes from setting k1*x + a1 equal to k2*x + a2: for y = 2x + 1 and y = -x +
                    ' 4, ix = (4 - 1) / (2 + 1) = 1 and iy = 3.
                    ix = (line2.a - .a) / (.k - line2.k)
                    iy = .getY(ix)
                    vtx = New sVertexType(ix, iy, 0)
                End If
            End If
        End With
        Return vtx
    End Function
End Class
End Namespace
