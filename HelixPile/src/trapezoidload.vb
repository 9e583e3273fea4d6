''' <summary>
''' Stores start and finish values of a distributed load in X, Y and Z, together with its start and
''' finish positions Ls and Lf.
''' </summary>
Public Class trapezoidload

    'X start
    'X finishing
    'Z start
    'Z finishing
    Public QXs, QXf, QZs, QZf, QYs, QYf As Double

    Public Ls, Lf As Single
    ''' <summary>
    ''' The Y values come last in the parameter list, after Ls and Lf.
    ''' </summary>
    Public Sub New(ByVal Qxs, ByVal Qxf, ByVal Qzs, ByVal Qzf, ByVal Ls, ByVal Lf, ByVal Qys, ByVal Qyf)
        MyBase.New()
        Me.QXs = Qxs
        Me.QXf = Qxf
        Me.QZs = Qzs
        Me.QZf = Qzf
        Me.QYs = Qys
        Me.QYf = Qyf
        Me.Ls = Ls
        Me.Lf = Lf
    End Sub

End Class
