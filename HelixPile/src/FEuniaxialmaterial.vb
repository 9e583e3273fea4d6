' Defines uniaxial material models that each write one material command line to a solver input
' stream, plus a spatial factor field. The base class holds the material id, writes nothing in
' record, and returns Nothing from copyFactored unless a subclass overrides it; of the classes
' here, only the multilinear elastic material does. Each subclass writes its own keyword followed
' by its id and its parameters, separated by spaces.
Imports System.IO

Public Class FEuniaxialmaterial
    Public MatID As Integer
    Overridable Sub record(ByRef outputfile As StreamWriter)


    End Sub
    Overridable Function copyFactored(ByRef nmatid As Integer, ByRef Factor As Double) As FEuniaxialmaterial

    End Function
End Class
Public Class FEUniaxialMultiLinearElastic
    Inherits FEuniaxialmaterial
    Public Stress() As Double
    Public Strain() As Double
    Sub New(ByRef Matid As Integer, ByRef strain() As Double, ByRef stress() As Double)
        Me.MatID = Matid
        Me.Stress = stress
        Me.Strain = strain

    End Sub
    ''' <summary>
    ''' Strain and stress points are joined with spaces in matching order; Stress is indexed with
    ''' Strain's bounds, so both arrays need the same length.
    ''' </summary>
    Overrides Sub record(ByRef outputfile As StreamWriter)
        Dim Strain_str As String = Strain(0)
        Dim Stress_str As String = Stress(0)
        For i = 1 To Strain.GetUpperBound(0)
            Strain_str = Strain_str & " " & Strain(i)
            Stress_str = Stress_str & " " & Stress(i)

        Next

        outputfile.WriteLine("uniaxialMultilinearElastic " & MatID & " -strain " & Strain_str & " -stress " & Stress_str)
    End Sub
    ''' <summary>
    ''' Returns a copy under a new id with every stress scaled by Factor and the strains kept as
    ''' they are, so stresses 10 and 20 with a factor of 0.5 become 5 and 10.
    ''' </summary>
    Overrides Function copyFactored(ByRef nmatid As Integer, ByRef Factor As Double) As FEuniaxialmaterial
        Dim Stress(Me.Stress.GetUpperBound(0)) As Double
        Dim Strain(Me.Stress.GetUpperBound(0)) As Double
        For i = 0 To Me.Stress.GetUpperBound(0)
            Stress(i) = Factor * Me.Stress(i)
            Strain(i) = Me.Strain(i)
        Next


        Return New FEUniaxialMultiLinearElastic(nmatid, Strain, Stress)
    End Function

End Class
Public Class FEuniaxialParkKentConcrete
    Inherits FEuniaxialmaterial
    Public Fc As Double
    Public Ec As Double
    Public Fcu As Double
    Public eu As Double
    Public Ft As Double
    Public PostUltimateFail As Boolean
    Sub New(ByRef Matid As Integer, ByRef Fc As Double, ByRef Ec As Double, ByRef Ft As Double, ByRef Fcu As Double, ByRef eu As Double, ByRef Postultimatefail As Boolean)
        Me.MatID = Matid
        Me.Fc = Fc
        Me.Ec = Ec
        Me.Fcu = Fcu
        Me.eu = eu
        Me.Ft = Ft
        Me.PostUltimateFail = Postultimatefail
        ' Signs are normalized whatever the caller passes: the compressive strength, crushing
        ' strength and ultimate strain are stored negative, and the tensile strength and modulus
        ' positive, so an Fc given as 30 is stored as -30.
        If Me.eu > 0.0R Then
            Me.eu = -Me.eu
        End If
        If Me.Fc > 0.0R Then
            Me.Fc = -Me.Fc
        End If


        If Me.Fcu > 0.0R Then
            Me.Fcu = -Me.Fcu
        End If

        If Me.Ft < 0.0R Then
            Me.Ft = -Me.Ft
        End If
        If Me.Ec < 0.0 Then
            Me.Ec = -Ec
        End If

    End Sub
    Overrides Sub record(ByRef outputfile As StreamWriter)
        ' A nonzero tensile strength selects the tension variant, which has no PostUltimateFail
        ' field; the other variant writes that flag in its Boolean string form.
        If Ft <> 0.0R Then

            outputfile.WriteLine("uniaxialConcreteKentParkTension " & MatID & " " & Fc & " " & Ec & " " & Ft & " " & Fcu & " " & eu)
        Else
            outputfile.WriteLine("uniaxialConcreteKentPark " & MatID & " " & Fc & " " & Ec & " " & Fcu & " " & eu & " " & PostUltimateFail)
        End If
    End Sub

End Class
Public Class FEuniaxialSteelbilinear
    Inherits FEuniaxialmaterial
    Public fy As Double
    Public Es As Double
    Public b As Double
    Sub New(ByRef Matid As Integer, ByRef fy As Double, ByRef Es As Double, ByRef b As Double)
        Me.MatID = Matid
        Me.fy = fy
        Me.Es = Es
        Me.b = b

    End Sub
    Overrides Sub record(ByRef outputfile As StreamWriter)

        outputfile.WriteLine("uniaxialSteelBilinear " & MatID & " " & fy & " " & Es & " " & b)
    End Sub

End Class

Public Class FEFactorField3D

    ''' <summary>
    ''' The base field returns a factor of 0 at every point unless a subclass overrides it.
    ''' </summary>
    Overridable Function getFactor(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double
        Return 0.0R
    End Function
End Class
