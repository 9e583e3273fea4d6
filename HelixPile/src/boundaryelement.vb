''' <summary>
''' Holds a four-node OpenSees VS3D4 boundary element with its material values. The constructor
''' derives the shear and P-wave speeds from E, G and rho. getC turns one of these speeds into a
''' coefficient, area × rho × speed.
''' </summary>
Public Class boundaryelement
    Public id As Integer
    Public n1 As Integer
    Public n2 As Integer
    Public n3 As Integer
    Public n4 As Integer
    Public E As Double
    Public G As Double
    Public rho As Double
    Public R As Double
    Public aN As Double
    Public aT As Double

    Public Area As Double
    Public vc As Double
    Public vp As Double
    Public C12 As Double
    Public C3 As Double
    Public SurDir As Double

    Sub New(ByVal id, ByVal n1, ByVal n2, ByVal n3, ByVal n4, ByVal E, ByVal G, ByVal rho, ByVal R, ByVal dir, Optional aN = 1.33, Optional aT = 0.67, Optional Damping = True)
        Me.id = id
        Me.n1 = n1
        Me.n2 = n2
        Me.n3 = n3
        Me.n4 = n4
        Me.E = E
        Me.G = G
        Me.rho = rho
        Me.R = R
        Me.aN = aN
        Me.aT = aT
        ' Poisson's ratio comes from E = 2G(1 + ν). For E = 2.6 and G = 1, ν = 0.3 and vp =
        ' vc·√1.4/√0.4 ≈ 1.87·vc. At ν = 0.5 the division gives infinity, and above 0.5 the result
        ' is NaN. With Damping off, both speeds are 0, so getC returns 0.
        Dim nu As Double = (E / (2 * G)) - 1
        If Damping Then
            vc = Math.Sqrt(G / rho)
            vp = vc * Math.Sqrt(2 * (1 - nu)) / Math.Sqrt(1 - 2 * nu)
        Else
            vc = 0
            vp = 0
        End If
        SurDir = dir
    End Sub

    ''' <summary>
    ''' Uses the P-wave speed when dir equals SurDir, otherwise the shear speed. Area is 0 unless
    ''' the caller sets it.
    ''' </summary>
    Function getC(ByVal dir As Double)
        If SurDir = dir Then
            Return Area * rho * vp
        Else
            Return Area * rho * vc
        End If
    End Function

    Sub record()
        PrintLine(1, "element" & " " & "VS3D4" & " " & id & " " & n1 & " " & n2 & " " & n3 & " " & n4 & " " & E & " " & G & " " & rho & " " & R & " " & aN & " " & aT)
    End Sub
End Class
