Public Class ElasticSection
    Inherits Section

    Dim A, Iy, Iz, id, J, E As Single
    Dim G As Single
    Dim v As Single = 0.3
    Dim mass As Double
    Public Overrides Sub inputElastic(ID, Area, youngmodulus, Iy, Iz, mass, D, Optional ByVal Dy = 0)

        A = Area
        Me.mass = mass

        Me.Iy = Iy
        Me.Iz = Iz

        ' J is ten times the larger of Iy and Iz, so Iy=2, Iz=5 gives J=50.
        Me.J = Math.Max(Iy, Iz) * 10

        Me.id = ID
        E = youngmodulus
        ' Shear modulus from E with Poisson ratio v=0.3, so G = E/2.6.
        G = E / 2 / (1 + v)
        Me.d = D

        d_x = D
        d_y = D
        ' d_y keeps D unless a positive Dy is given.
        If Dy > 0 Then
            d_y = Dy
        End If

    End Sub

    Public Overrides Sub elementRecorder(ByVal id, ByVal nodei, ByVal nodej)
        ' Writes to file number 1, which must already be open.
        PrintLine(1, "element" & Chr(9) & "elasticBeamColumn " & id & " " & nodei & " " & nodej & " " & A & " " & E & " " & Iy & " 1 " & " -mass " & mass)
    End Sub

    Public Overrides Sub elementRecorder3D(id, nodei, nodej, geotrid)
        ' The 3D line adds G and J, lists Iz before Iy, and appends geotrid.
        PrintLine(1, "element" & Chr(9) & "elasticBeamColumn " & id & " " & nodei & " " & nodej & " " & A & " " & E & " " & G & " " & J & " " & Iz & " " & Iy & " " & geotrid & " -mass " & mass)
    End Sub

    Public Overrides Function getIy()
        Return Iy
    End Function

    Public Overrides Function GetIz()
        Return Iz
    End Function

    Public Overrides Function getA()
        Return A
    End Function

    Public Overrides Function getE()
        Return E
    End Function

End Class
