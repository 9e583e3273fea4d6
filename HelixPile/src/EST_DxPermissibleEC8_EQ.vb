''' <summary>
''' EN 1998-5 7.3.2.2, table 7.1: the reduction factor r of the seismic coefficient kh = a.S/r
''' from the displacement the wall may take: r = 2 for dr = 300.a.S mm, 1.5 for 200.a.S mm,
''' 1 for none. Here a.S is the unreduced peak acceleration Abase.S.St.I of the seismic screen.
''' The base acceleration may be edited too; Result, MyR, DX (project deflection units) and
''' MyAbase are read after Accept.
''' </summary>
Public Class EST_DxPermissibleEC8_EQ
    Inherits ESTform_Base

    Public MyR As Double = 1
    Public DX As Double
    Public MyAbase As Double
    Private S, St, I As Double

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Dx 0 starts from the displacement that the current r needs.</summary>
    Public Sub New(ByVal Dx0 As Double, ByVal r As Double, ByVal S As Double, ByVal St As Double, ByVal Abase As Double, ByVal I As Double)
        Me.S = S : Me.St = St : Me.I = I
        MyR = r : MyAbase = Abase
        Setup()
        If Dx0 <= 0 Then Dx0 = Dr_mm(r, Abase) / ToMM()
        DX = Dx0
        If Estimate(Math.Round(Dx0, 3), Abase) Then
            MyR = Value : DX = Inputs(0) : MyAbase = Inputs(1)
        End If
    End Sub

    Private Sub Setup()
        Me.Name = "EST_DxPermissibleEC8_EQ"
        Dim u As String = ""
        Try
            u = Project3D.GeneralInfo.UnitD
        Catch ex As Exception
        End Try
        Init("Admittable displacement (EN 1998-5)", "Reduction factor r of EN 1998-5 table 7.1 from the permissible wall displacement dr: r = 2 for dr >= 300 a S mm, 1.5 for dr >= 200 a S mm, otherwise 1; a S = Abase x S x St x I (S, St, I of the seismic screen).",
             {"Permissible displacement dr (" & u & ")", "Base acceleration Abase (g)"}, "Reduction factor r")
    End Sub

    ''' <summary>Millimetres per project deflection unit (as SeismicWallResultCalculator.R_SeismicFromDallow).</summary>
    Private Function ToMM() As Double
        Try
            Return UnitConvert(UnitSystem() - 1).Dx / UnitConvert(1).Dx * 10
        Catch ex As Exception
            Return 10
        End Try
    End Function

    ''' <summary>Table 7.1 displacement (mm) a wall needs for factor r.</summary>
    Private Function Dr_mm(ByVal r As Double, ByVal Abase As Double) As Double
        Dim accS As Double = Abase * S * St * I
        If r >= 2 Then Return 300 * accS
        If r >= 1.5 Then Return 200 * accS
        Return 0
    End Function

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Dim accS As Double = v(1) * S * St * I
        If accS <= 0 Then Return 1
        Dim dr As Double = v(0) * ToMM()
        If dr >= 300 * accS - 0.000001 Then Return 2
        If dr >= 200 * accS - 0.000001 Then Return 1.5
        Return 1
    End Function
End Class
