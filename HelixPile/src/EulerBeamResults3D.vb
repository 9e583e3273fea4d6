''' <summary>
''' Keeps running minimum and maximum values of beam results so that a value can be mapped to a
''' color and labelled on one common scale. resetMinMax must run before a pass of updates.
''' updateDuMinMax then widens the six displacement and rotation ranges from one node's values, and
''' updatestressMinMax widens the six force and moment ranges from two values per component.
''' getColor, getMaxAbsValue, getminValue, getmaxValue and getDesctiption all select the same
''' quantity by one integer index: forces and moments at 0 to 5, displacements at 6 to 8 and
''' rotations at 9 to 11.
''' </summary>
Public Class EulerBeamResults3D
    Public Dxmax As Double
    Public Dxmin As Double
    Public Dymax As Double
    Public Dymin As Double
    Public Dzmax As Double
    Public Dzmin As Double
    Public Rxmax As Double
    Public Rxmin As Double
    Public Rymax As Double
    Public Rymin As Double
    Public Rzmax As Double
    Public Rzmin As Double

    Public Nmax As Double
    Public Nmin As Double
    Public Q1max As Double
    Public Q1min As Double
    Public Q2max As Double
    Public Q2min As Double
    Public M1max As Double
    Public M1min As Double
    Public M2max As Double
    Public M2min As Double
    Public Tmax As Double
    Public Tmin As Double
    Public Sub resetMinMax()
        ' Displacement and rotation ranges start inverted, with the maximum at -10000000 and the
        ' minimum at 10000000, so the first updateDuMinMax call replaces both bounds with that
        ' node's value; if no update follows, the minimum stays above the maximum.
        Dxmax = -10000000
        Dxmin = 10000000
        Dymax = -10000000
        Dymin = 10000000
        Dzmax = -10000000
        Dzmin = 10000000
        Rxmax = -10000000
        Rxmin = 10000000
        Rymax = -10000000
        Rymin = 10000000
        Rzmax = -10000000
        Rzmin = 10000000

        ' Force and moment ranges instead start from a fixed band around zero, ±10 for N, Q1 and
        ' Q2 and ±1 for T, M1 and M2, so after any number of updates each range still spans at
        ' least that band; for example, if every axial force lies between 2 and 5, Nmin stays -10
        ' and Nmax stays 10.
        Nmax = 10
        Nmin = -10
        Q1max = 10
        Q1min = -10
        Q2max = 10
        Q2min = -10
        Tmax = 1
        Tmin = -1
        M1max = 1
        M1min = -1
        M2max = 1
        M2min = -1

    End Sub
    ''' <summary>
    ''' Widens each displacement and rotation range by one set of values, comparing each value
    ''' separately, so ux only affects Dxmin and Dxmax and the order of calls does not change the
    ''' result. The arguments are passed by reference but are only read.
    ''' </summary>
    Public Sub updateDuMinMax(ByRef ux As Double, ByRef uy As Double, ByRef uz As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double)
        Dxmin = Math.Min(Dxmin, ux)
        Dymin = Math.Min(Dymin, uy)
        Dzmin = Math.Min(Dzmin, uz)
        Rxmin = Math.Min(Rxmin, rx)
        Rymin = Math.Min(Rymin, ry)
        Rzmin = Math.Min(Rzmin, rz)

        Dxmax = Math.Max(Dxmax, ux)
        Dymax = Math.Max(Dymax, uy)
        Dzmax = Math.Max(Dzmax, uz)
        Rxmax = Math.Max(Rxmax, rx)
        Rymax = Math.Max(Rymax, ry)
        Rzmax = Math.Max(Rzmax, rz)
    End Sub
    ''' <summary>
    ''' Widens each force and moment range using entries 0 and 1 of the matching array, so every
    ''' array must hold at least two values, and later entries are ignored. For example, with Nmin
    ''' at -10 and N = {-25, 4}, Nmin becomes -25 while Nmax stays 10.
    ''' </summary>
    Public Sub updatestressMinMax(ByRef N As Double(), ByRef Q1 As Double(), ByRef Q2 As Double(), ByRef T As Double(), ByRef M1 As Double(), ByRef M2 As Double())
        Nmin = Math.Min(Math.Min(Nmin, N(0)), N(1))
        Q1min = Math.Min(Math.Min(Q1min, Q1(0)), Q1(1))
        Q2min = Math.Min(Math.Min(Q2min, Q2(0)), Q2(1))
        Tmin = Math.Min(Math.Min(Tmin, T(0)), T(1))
        M1min = Math.Min(Math.Min(M1min, M1(0)), M1(1))
        M2min = Math.Min(Math.Min(M2min, M2(0)), M2(1))

        Nmax = Math.Max(Math.Max(Nmax, N(0)), N(1))
        Q1max = Math.Max(Math.Max(Q1max, Q1(0)), Q1(1))
        Q2max = Math.Max(Math.Max(Q2max, Q2(0)), Q2(1))
        Tmax = Math.Max(Math.Max(Tmax, T(0)), T(1))
        M1max = Math.Max(Math.Max(M1max, M1(0)), M1(1))
        M2max = Math.Max(Math.Max(M2max, M2(0)), M2(1))
    End Sub
    ''' <summary>
    ''' Chooses the min and max pair for the requested index and hands v with that pair to
    ''' Coloring.getColor; indices 1 and 2 use Q2 and Q1 in that order, the same order
    ''' getDesctiption labels them.
    ''' </summary>
    Public Function getColor(ByRef v As Double, ByRef resIndex As Integer) As Color
        'return color for given value
        If resIndex = 0 Then
            Return Coloring.getColor(v, Nmin, Nmax, False)
        ElseIf resIndex = 1 Then
            Return Coloring.getColor(v, Q2min, Q2max, False)
        ElseIf resIndex = 2 Then
            Return Coloring.getColor(v, Q1min, Q1max, False)
        ElseIf resIndex = 3 Then
            Return Coloring.getColor(v, Tmin, Tmax, False)
        ElseIf resIndex = 4 Then
            Return Coloring.getColor(v, M1min, M1max, False)
        ElseIf resIndex = 5 Then
            Return Coloring.getColor(v, M2min, M2max, False)
        ElseIf resIndex = 6 Then
            Return Coloring.getColor(v, Dxmin, Dxmax, False)
        ElseIf resIndex = 7 Then
            Return Coloring.getColor(v, Dymin, Dymax, False)
        ElseIf resIndex = 8 Then
            Return Coloring.getColor(v, Dzmin, Dzmax, False)
        ElseIf resIndex = 9 Then
            Return Coloring.getColor(v, Rxmin, Rxmax, False)
        ElseIf resIndex = 10 Then
            Return Coloring.getColor(v, Rymin, Rymax, False)
        ElseIf resIndex = 11 Then
            Return Coloring.getColor(v, Rzmin, Rzmax, False)
        Else
            ' For an index outside 0 to 11 a message box is shown and the function ends without a
            ' Return, so the caller receives the default Color value.
            MsgBox("color not found for beam results.")
        End If

    End Function
    ''' <summary>
    ''' Gives the larger magnitude of the two bounds, which yields a symmetric scale around zero:
    ''' Tmin -3 and Tmax 1.5 give 3. An index outside 0 to 11 falls through and returns 0.
    ''' </summary>
    Public Function getMaxAbsValue(ByRef resIndex As Integer) As Double
        If resIndex = 0 Then
            Return Math.Max(Math.Abs(Nmin), Math.Abs(Nmax))
        ElseIf resIndex = 1 Then
            Return Math.Max(Math.Abs(Q2min), Math.Abs(Q2max))
        ElseIf resIndex = 2 Then
            Return Math.Max(Math.Abs(Q1min), Math.Abs(Q1max))
        ElseIf resIndex = 3 Then
            Return Math.Max(Math.Abs(Tmin), Math.Abs(Tmax))
        ElseIf resIndex = 4 Then
            Return Math.Max(Math.Abs(M1min), Math.Abs(M1max))
        ElseIf resIndex = 5 Then
            Return Math.Max(Math.Abs(M2min), Math.Abs(M2max))
        ElseIf resIndex = 6 Then
            Return Math.Max(Math.Abs(Dxmin), Math.Abs(Dxmax))
        ElseIf resIndex = 7 Then
            Return Math.Max(Math.Abs(Dymin), Math.Abs(Dymax))
        ElseIf resIndex = 8 Then
            Return Math.Max(Math.Abs(Dzmin), Math.Abs(Dzmax))
        ElseIf resIndex = 9 Then
            Return Math.Max(Math.Abs(Rxmin), Math.Abs(Rxmax))
        ElseIf resIndex = 10 Then
            Return Math.Max(Math.Abs(Rymin), Math.Abs(Rymax))
        ElseIf resIndex = 11 Then
            Return Math.Max(Math.Abs(Rzmin), Math.Abs(Rzmax))
        End If
    End Function

    ''' <summary>
    ''' Builds the legend label for an index. N, Q2 and Q1 get the project's force unit, T, M1 and
    ''' M2 its moment unit, and the three global displacements its displacement unit. Rotations are
    ''' labelled in radians, and an unknown index gives an empty string.
    ''' </summary>
    Friend Function getDesctiption(ByRef soilFEMresults As Integer, ByRef project As MOD_3D_Project.Project3D_Deep)
        If soilFEMresults = 0 Then
            Return "N (" & project.GeneralInfo.UnitF & ")"
        ElseIf soilFEMresults = 1 Then
            Return "Q2 (" & project.GeneralInfo.UnitF & ")"
        ElseIf soilFEMresults = 2 Then
            Return "Q1 (" & project.GeneralInfo.UnitF & ")"
        ElseIf soilFEMresults = 3 Then
            Return "T (" & project.GeneralInfo.UnitM & ")"
        ElseIf soilFEMresults = 4 Then
            Return "M1 (" & project.GeneralInfo.UnitM & ")"
        ElseIf soilFEMresults = 5 Then
            Return "M2 (" & project.GeneralInfo.UnitM & ")"
        ElseIf soilFEMresults = 6 Then
            Return "ux_global (" & project.GeneralInfo.UnitD & ")"
        ElseIf soilFEMresults = 7 Then
            Return "uy_global (" & project.GeneralInfo.UnitD & ")"
        ElseIf soilFEMresults = 8 Then
            Return "uz_global (" & project.GeneralInfo.UnitD & ")"
        ElseIf soilFEMresults = 9 Then
            Return "rx_global (rad)"
        ElseIf soilFEMresults = 10 Then
            Return "ry_global (rad)"
        ElseIf soilFEMresults = 11 Then
            Return "rz_global (rad)"
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Returns the stored lower bound for the index with the same mapping as getColor, or 0 when
    ''' the index is outside 0 to 11; the return type is not declared, so the value comes back as
    ''' Object.
    ''' </summary>
    Public Function getminValue(ByRef FEMresults As Integer)
        If FEMresults = 0 Then
            Return Nmin
        ElseIf FEMresults = 1 Then
            Return Q2min
        ElseIf FEMresults = 2 Then
            Return Q1min
        ElseIf FEMresults = 3 Then
            Return Tmin
        ElseIf FEMresults = 4 Then
            Return M1min
        ElseIf FEMresults = 5 Then
            Return M2min
        ElseIf FEMresults = 6 Then
            Return Dxmin
        ElseIf FEMresults = 7 Then
            Return Dymin
        ElseIf FEMresults = 8 Then
            Return Dzmin
        ElseIf FEMresults = 9 Then
            Return Rxmin
        ElseIf FEMresults = 10 Then
            Return Rymin
        ElseIf FEMresults = 11 Then
            Return Rzmin
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Upper-bound counterpart of getminValue, with the same index mapping and the same 0 for an
    ''' unknown index.
    ''' </summary>
    Public Function getmaxValue(ByRef FEMresults As Integer)
        If FEMresults = 0 Then
            Return Nmax
        ElseIf FEMresults = 1 Then
            Return Q2max
        ElseIf FEMresults = 2 Then
            Return Q1max
        ElseIf FEMresults = 3 Then
            Return Tmax
        ElseIf FEMresults = 4 Then
            Return M1max
        ElseIf FEMresults = 5 Then
            Return M2max
        ElseIf FEMresults = 6 Then
            Return Dxmax
        ElseIf FEMresults = 7 Then
            Return Dymax
        ElseIf FEMresults = 8 Then
            Return Dzmax
        ElseIf FEMresults = 9 Then
            Return Rxmax
        ElseIf FEMresults = 10 Then
            Return Rymax
        ElseIf FEMresults = 11 Then
            Return Rzmax
        Else
            Return 0
        End If

    End Function

End Class
