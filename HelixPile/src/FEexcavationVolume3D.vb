''' <summary>
''' Soil volume removed in a stage (e.g. a tunnel advance): the body extruded between two
''' perimeters, whose elements are deactivated where isActive is False.
''' </summary>
Public Class FEexcavationVolume3D
    Inherits FEgenericExtrudedVolume3D

    Public Sub New(ByRef tag As String, ByRef Xi() As Double, ByRef Yi() As Double, ByRef Zi() As Double, ByRef Xf() As Double, ByRef Yf() As Double, ByRef Zf() As Double,
                   ByRef isactive() As Boolean, ByRef EmbeddedInSoil As Boolean)
        MyBase.New(tag, Xi, Yi, Zi, Xf, Yf, Zf, isactive, EmbeddedInSoil)
    End Sub
End Class
