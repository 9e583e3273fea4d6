''' <summary>
''' Accumulates running minimum and maximum values of shell results and displacements across calls,
''' then maps a value at one of sixteen result indices to a color, a legend label or its stored
''' bounds. resetMinMax must run first. updateDuMinMax and updatestressMinMax are then called once
''' per set of values, in any order. Besides the individual components, it also tracks two derived
''' magnitudes, the combined length of s11 and s22 at index 14 and the in-plane length of ux and uy
''' at index 15. getColor, getDesctiption, getminValue and getmaxValue share one index mapping.
''' </summary>
Public Class shellResultsCoordinator
    Public Dmax As Double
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
    Public s11max As Double
    Public s11min As Double
    Public s22max As Double
    Public s22min As Double
    Public s12max As Double
    Public s12min As Double
    Public m11max As Double
    Public m11min As Double
    Public m22max As Double
    Public m22min As Double
    Public m12max As Double
    Public m12min As Double
    Public q1max As Double
    Public q1min As Double
    Public q2max As Double
    Public q2min As Double
    Public s11_22Combmax As Double
    Public s11_22Combmin As Double
    Public ux_ycombmax As Double
    Public ux_ycombmin As Double

    Public Sub resetMinMax()
        ' Every range starts inverted, with the maximum at -10000000 and the minimum at 10000000,
        ' so the first update sets both bounds to the value supplied; a range that never receives
        ' an update keeps its minimum above its maximum.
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
        s11max = -10000000
        s11min = 10000000
        s22max = -10000000
        s22min = 10000000
        s12max = -10000000
        s12min = 10000000
        m11max = -10000000
        m11min = 10000000
        m22max = -10000000
        m22min = 10000000
        m12max = -10000000
        m12min = 10000000
        q1max = -10000000
        q1min = 10000000
        q2max = -10000000
        q2min = 10000000
        ' The two derived magnitudes are reset the same way even though a square root is never
        ' negative.
        s11_22Combmin = 10000000
        s11_22Combmax = -10000000
        ux_ycombmin = 10000000
        ux_ycombmax = -10000000

    End Sub
    ''' <summary>
    ''' Widens the six displacement and rotation ranges by one set of values and also tracks the
    ''' horizontal displacement length; for ux = 3 and uy = 4 that length is Math.Sqrt(9 + 16) = 5,
    ''' which then bounds ux_ycombmin and ux_ycombmax.
    ''' </summary>
    Public Sub updateDuMinMax(ByRef ux As Double, ByRef uy As Double, ByRef uz As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double)
        Dxmin = Math.Min(Dxmin, ux)
        Dymin = Math.Min(Dymin, uy)
        Dzmin = Math.Min(Dzmin, uz)
        Rxmin = Math.Min(Rxmin, rx)
        Rymin = Math.Min(Rymin, ry)
        Rzmin = Math.Min(Rzmin, rz)
        ' Squaring drops the sign, so ux = -3 with uy = 4 gives the same 5 as ux = 3 with uy = 4.
        ux_ycombmin = Math.Min(ux_ycombmin, Math.Sqrt(ux ^ 2 + uy ^ 2))

        Dxmax = Math.Max(Dxmax, ux)
        Dymax = Math.Max(Dymax, uy)
        Dzmax = Math.Max(Dzmax, uz)
        Rxmax = Math.Max(Rxmax, rx)
        Rymax = Math.Max(Rymax, ry)
        Rzmax = Math.Max(Rzmax, rz)
        ux_ycombmax = Math.Max(ux_ycombmax, Math.Sqrt(ux ^ 2 + uy ^ 2))
    End Sub
    ''' <summary>
    ''' Widens each of the eight shell result ranges with a single value and tracks sqrt(s11^2 +
    ''' s22^2); for s11 = -6 and s22 = 8 the combined value is 10 whatever the signs. The arguments
    ''' are passed by reference but are only read.
    ''' </summary>
    Public Sub updatestressMinMax(ByRef s11 As Double, ByRef s22 As Double, ByRef s12 As Double, ByRef m11 As Double, ByRef m22 As Double, ByRef m12 As Double, ByRef q1 As Double, ByRef q2 As Double)
        s11min = Math.Min(s11min, s11)
        s22min = Math.Min(s22min, s22)
        s12min = Math.Min(s12min, s12)
        m11min = Math.Min(m11min, m11)
        m22min = Math.Min(m22min, m22)
        m12min = Math.Min(m12min, m12)
        q1min = Math.Min(q1min, q1)
        q2min = Math.Min(q2min, q2)
        s11_22Combmin = Math.Min(s11_22Combmin, Math.Sqrt(s11 ^ 2 + s22 ^ 2))

        s11max = Math.Max(s11max, s11)
        s22max = Math.Max(s22max, s22)
        s12max = Math.Max(s12max, s12)
        m11max = Math.Max(m11max, m11)
        m22max = Math.Max(m22max, m22)
        m12max = Math.Max(m12max, m12)
        q1max = Math.Max(q1max, q1)
        q2max = Math.Max(q2max, q2)
        s11_22Combmax = Math.Max(s11_22Combmax, Math.Sqrt(s11 ^ 2 + s22 ^ 2))

    End Sub
    ''' <summary>
    ''' Chooses the bounds for the index and passes v with them to Coloring.getColor. Indices 0 to 7
    ''' are s11, s22, s12, m11, m22, m12, q1 and q2, and 8 to 13 are the three displacements and
    ''' three rotations. Index 14 is the combined s11 and s22 length, and 15 is the combined ux and
    ''' uy length.
    ''' </summary>
    Public Function getColor(ByRef v As Double, ByRef resIndex As Integer) As Color
        'return color for given value
        'return color for given value
        If resIndex = 0 Then
            Return Coloring.getColor(v, s11min, s11max, False)
        ElseIf resIndex = 1 Then
            Return Coloring.getColor(v, s22min, s22max, False)
        ElseIf resIndex = 2 Then
            Return Coloring.getColor(v, s12min, s12max, False)
        ElseIf resIndex = 3 Then
            Return Coloring.getColor(v, m11min, m11max, False)
        ElseIf resIndex = 4 Then
            Return Coloring.getColor(v, m22min, m22max, False)
        ElseIf resIndex = 5 Then
            Return Coloring.getColor(v, m12min, m12max, False)
        ElseIf resIndex = 6 Then
            Return Coloring.getColor(v, q1min, q1max, False)
        ElseIf resIndex = 7 Then
            Return Coloring.getColor(v, q2min, q2max, False)
        ElseIf resIndex = 8 Then
            Return Coloring.getColor(v, Dxmin, Dxmax, False)
        ElseIf resIndex = 9 Then
            Return Coloring.getColor(v, Dymin, Dymax, False)
        ElseIf resIndex = 10 Then
            Return Coloring.getColor(v, Dzmin, Dzmax, False)
        ElseIf resIndex = 11 Then
            Return Coloring.getColor(v, Rxmin, Rxmax, False)
        ElseIf resIndex = 12 Then
            Return Coloring.getColor(v, Rymin, Rymax, False)
        ElseIf resIndex = 13 Then
            Return Coloring.getColor(v, Rzmin, Rzmax, False)
        ElseIf resIndex = 14 Then
            Return Coloring.getColor(v, s11_22Combmin, s11_22Combmax, False)
        ElseIf resIndex = 15 Then
            Return Coloring.getColor(v, ux_ycombmin, ux_ycombmax, False)
        Else
            ' An index outside 0 to 15 shows a message box and leaves the function without a
            ' Return, so the default Color value comes back.
            MsgBox("color not found for beam results.")
        End If
    End Function

    ''' <summary>
    ''' Builds the legend label. The s and q components get the project's force unit per length
    ''' unit, and the m components its moment unit per length unit. Displacements and the ux and uy
    ''' length get its displacement unit, and rotations are in radians. Unknown indices give an
    ''' empty string.
    ''' </summary>
    Friend Function getDesctiption(ByRef shellFEMresults As Integer, ByRef project As MOD_3D_Project.Project3D_Deep)
        If shellFEMresults = 0 Then
            Return "s11 (" & project.GeneralInfo.UnitF & "/  " & project.GeneralInfo.UnitL & ")"
        ElseIf shellFEMresults = 1 Then
            Return "s22 (" & project.GeneralInfo.UnitF & "/  " & project.GeneralInfo.UnitL & ")"
        ElseIf shellFEMresults = 2 Then
            Return "s12 (" & project.GeneralInfo.UnitF & "/  " & project.GeneralInfo.UnitL & ")"
        ElseIf shellFEMresults = 3 Then
            Return "m11 (" & project.GeneralInfo.UnitM & "/  " & project.GeneralInfo.UnitL & ")"
        ElseIf shellFEMresults = 4 Then
            Return "m22 (" & project.GeneralInfo.UnitM & "/  " & project.GeneralInfo.UnitL & ")"
        ElseIf shellFEMresults = 5 Then
            Return "m12 (" & project.GeneralInfo.UnitM & "/  " & project.GeneralInfo.UnitL & ")"
        ElseIf shellFEMresults = 6 Then
            Return "Q1 (" & project.GeneralInfo.UnitF & "/  " & project.GeneralInfo.UnitL & ")"
        ElseIf shellFEMresults = 7 Then
            Return "Q2 (" & project.GeneralInfo.UnitF & "/  " & project.GeneralInfo.UnitL & ")"
        ElseIf shellFEMresults = 8 Then
            Return "ux (" & project.GeneralInfo.UnitD & ")"
        ElseIf shellFEMresults = 9 Then
            Return "uy (" & project.GeneralInfo.UnitD & ")"
        ElseIf shellFEMresults = 10 Then
            Return "uz (" & project.GeneralInfo.UnitD & ")"
        ElseIf shellFEMresults = 11 Then
            Return "rx (rad)"
        ElseIf shellFEMresults = 12 Then
            Return "ry (rad)"
        ElseIf shellFEMresults = 13 Then
            Return "rz (rad)"
        ElseIf shellFEMresults = 14 Then
            Return "sqrt(s22^2+s11^2) (" & project.GeneralInfo.UnitF & "/  " & project.GeneralInfo.UnitL & ")"
        ElseIf shellFEMresults = 15 Then
            Return "sqrt(ux^2+uy^2) (" & project.GeneralInfo.UnitD & ")"
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Returns the stored lower bound with the same mapping as getColor, or 0 for an index outside
    ''' 0 to 15; the undeclared return type makes the result an Object.
    ''' </summary>
    Public Function getminValue(ByRef FEMresults As Integer)
        If FEMresults = 0 Then
            Return s11min
        ElseIf FEMresults = 1 Then
            Return s22min
        ElseIf FEMresults = 2 Then
            Return s12min
        ElseIf FEMresults = 3 Then
            Return m11min
        ElseIf FEMresults = 4 Then
            Return m22min
        ElseIf FEMresults = 5 Then
            Return m12min
        ElseIf FEMresults = 6 Then
            Return q1min
        ElseIf FEMresults = 7 Then
            Return q2min
        ElseIf FEMresults = 8 Then
            Return Dxmin
        ElseIf FEMresults = 9 Then
            Return Dymin
        ElseIf FEMresults = 10 Then
            Return Dzmin
        ElseIf FEMresults = 11 Then
            Return Rxmin
        ElseIf FEMresults = 12 Then
            Return Rymin
        ElseIf FEMresults = 13 Then
            Return Rzmin
        ElseIf FEMresults = 14 Then
            Return s11_22Combmin
        ElseIf FEMresults = 15 Then
            Return ux_ycombmin
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Upper-bound counterpart of getminValue; for a range never updated since resetMinMax this
    ''' returns -10000000 while getminValue returns 10000000.
    ''' </summary>
    Public Function getmaxValue(ByRef FEMresults As Integer)
        If FEMresults = 0 Then
            Return s11max
        ElseIf FEMresults = 1 Then
            Return s22max
        ElseIf FEMresults = 2 Then
            Return s12max
        ElseIf FEMresults = 3 Then
            Return m11max
        ElseIf FEMresults = 4 Then
            Return m22max
        ElseIf FEMresults = 5 Then
            Return m12max
        ElseIf FEMresults = 6 Then
            Return q1max
        ElseIf FEMresults = 7 Then
            Return q2max
        ElseIf FEMresults = 8 Then
            Return Dxmax
        ElseIf FEMresults = 9 Then
            Return Dymax
        ElseIf FEMresults = 10 Then
            Return Dzmax
        ElseIf FEMresults = 11 Then
            Return Rxmax
        ElseIf FEMresults = 12 Then
            Return Rymax
        ElseIf FEMresults = 13 Then
            Return Rzmax
        ElseIf FEMresults = 14 Then
            Return s11_22Combmax
        ElseIf FEMresults = 15 Then
            Return ux_ycombmax
        Else
            Return 0
        End If

    End Function

End Class
