''' <summary>
''' Holds per-node soil results in node-indexed lists, plus a minimum and maximum for each quantity,
''' and maps result codes 0 to 17 to labels and ranges. clearStress sizes the stress-side lists for
''' a node count before SmoothingStresses indexes them by node. SmoothingStresses lets each active
''' element update this object, then divides each active node's entries by its count in
''' counter_average. getDuMinMax and getStressMinMax refresh the range fields from the lists.
''' getminValue and getmaxValue report those fields, so they show whatever the last refresh left.
''' getDesctiption supplies the matching legend text.
''' </summary>
Public Class soilMediumResults3D
    ''' <summary>
    ''' Range fields start at 0 and change only in the two min/max methods. An empty list leaves max
    ''' at -1e7 and min at 1e7.
    ''' </summary>
    Public Dxmax As Double
    Public Dxmin As Double
    Public Dymax As Double
    Public Dymin As Double
    Public Dzmax As Double
    Public Dzmin As Double
    Public UnormMax As Double
    Public UnormMin As Double
    Public sxxmax As Double
    Public sxxmin As Double
    Public syymax As Double
    Public syymin As Double
    Public szzmax As Double
    Public szzmin As Double
    Public txymax As Double
    Public txymin As Double
    Public txzmax As Double
    Public txzmin As Double
    Public tyzmax As Double
    Public tyzmin As Double
    Public PsteadyMax As Double
    Public PsteadyMin As Double
    Public PexcessMax As Double
    Public PexcessMin As Double
    Public HeadMax As Double
    Public HeadMin As Double
    Public qabsMax As Double
    Public qabsMin As Double
    Public qxMax As Double
    Public qxMin As Double
    Public qyMax As Double
    Public qyMin As Double
    ''' <summary>
    ''' Node-indexed lists. clearStress resets every list except Dx, Dy and Dz, which it leaves
    ''' untouched.
    ''' </summary>
    Public Dx As New List(Of Double)
    Public Dy As New List(Of Double)
    Public Dz As New List(Of Double)
    Public sxx As New List(Of Double)
    Public syy As New List(Of Double)
    Public szz As New List(Of Double)
    Public txy As New List(Of Double)
    Public txz As New List(Of Double)
    Public tyz As New List(Of Double)
    Public Psteadystate As New List(Of Double)
    Public Pexcess As New List(Of Double)
    Public Head As New List(Of Double)
    Public qabs As New List(Of Double)
    Public qx As New List(Of Double)
    Public qy As New List(Of Double)
    '''result index (soilFEMresults)
    '''sxx    0
    '''syy.   1
    '''szz.   2
    '''txy.   3
    '''txz.   4
    '''tyz    5
    '''ux.   6
    '''uy.   7
    '''uz.   8
    '''Psteadystate.  9
    '''Pexcess  10
    '''|q|      11
    '''qx      12
    '''qy      13
    '''Head.        14
    '''||u||   15
    '''failure ratio  16
    '''lode angle     17
    Public failureRatio As New List(Of Double)
    ''' <summary>
    ''' Reported failure-ratio range. getStressMinMax ends by fixing it to 0..1.
    ''' </summary>
    Public FailureRatioMax As Double
    Public FailureRatioMin As Double
    Public lodeAngle As New List(Of Double)
    Public lodeAngleMax As Double
    Public lodeAngleMin As Double

    ''' <summary>
    ''' Scans each displacement component independently, then the norm sqrt(Dx²+Dy²+Dz²); for
    ''' example, (3, 4, 0) gives 5. The norm loop runs to Dz.Count but reads Dx and Dy at the same
    ''' index, so both must be at least as long as Dz.
    ''' </summary>
    Sub getDuMinMax()
        Dxmax = -10000000
        Dxmin = 10000000
        For i = 0 To Dx.Count - 1
            Dxmax = Math.Max(Dxmax, Dx(i))
            Dxmin = Math.Min(Dxmin, Dx(i))
        Next
        Dymax = -10000000
        Dymin = 10000000
        For i = 0 To Dy.Count - 1
            Dymax = Math.Max(Dymax, Dy(i))
            Dymin = Math.Min(Dymin, Dy(i))
        Next
        Dzmax = -10000000
        Dzmin = 10000000
        For i = 0 To Dz.Count - 1
            Dzmax = Math.Max(Dzmax, Dz(i))
            Dzmin = Math.Min(Dzmin, Dz(i))
        Next
        UnormMax = -10000000
        UnormMin = 100000000
        For i = 0 To Dz.Count - 1
            UnormMax = Math.Max(UnormMax, Math.Sqrt(Dx(i) ^ 2 + Dy(i) ^ 2 + Dz(i) ^ 2))
            UnormMin = Math.Min(UnormMin, Math.Sqrt(Dx(i) ^ 2 + Dy(i) ^ 2 + Dz(i) ^ 2))
        Next
    End Sub
    ''' <summary>
    ''' Each quantity is scanned on its own, so the lists may differ in length.
    ''' </summary>
    Public Sub getStressMinMax()
        sxxmax = -10000000
        sxxmin = 10000000
        For i = 0 To sxx.Count - 1
            sxxmax = Math.Max(sxxmax, sxx(i))
            sxxmin = Math.Min(sxxmin, sxx(i))
        Next
        syymax = -10000000
        syymin = 10000000
        For i = 0 To syy.Count - 1
            syymax = Math.Max(syymax, syy(i))
            syymin = Math.Min(syymin, syy(i))
        Next
        szzmax = -10000000
        szzmin = 10000000
        For i = 0 To szz.Count - 1
            szzmax = Math.Max(szzmax, szz(i))
            szzmin = Math.Min(szzmin, szz(i))
        Next
        txymax = -10000000
        txymin = 10000000
        For i = 0 To txy.Count - 1
            txymax = Math.Max(txymax, txy(i))
            txymin = Math.Min(txymin, txy(i))
        Next
        txzmax = -10000000
        txzmin = 10000000
        For i = 0 To txz.Count - 1
            txzmax = Math.Max(txzmax, txz(i))
            txzmin = Math.Min(txzmin, txz(i))
        Next
        tyzmax = -10000000
        tyzmin = 10000000
        For i = 0 To tyz.Count - 1
            tyzmax = Math.Max(tyzmax, tyz(i))
            tyzmin = Math.Min(tyzmin, tyz(i))
        Next
        PsteadyMax = -10000000
        PsteadyMin = 10000000
        For i = 0 To Psteadystate.Count - 1
            PsteadyMax = Math.Max(PsteadyMax, Psteadystate(i))
            PsteadyMin = Math.Min(PsteadyMin, Psteadystate(i))
        Next
        PexcessMax = -10000000
        PexcessMin = 10000000
        For i = 0 To Pexcess.Count - 1
            PexcessMax = Math.Max(PexcessMax, Pexcess(i))
            PexcessMin = Math.Min(PexcessMin, Pexcess(i))
        Next
        HeadMax = -10000000
        HeadMin = 10000000
        For i = 0 To Head.Count - 1
            HeadMax = Math.Max(HeadMax, Head(i))
            HeadMin = Math.Min(HeadMin, Head(i))
        Next
        qabsMax = -10000000
        qabsMin = 10000000
        For i = 0 To qabs.Count - 1
            qabsMax = Math.Max(qabsMax, qabs(i))
            qabsMin = Math.Min(qabsMin, qabs(i))
        Next
        qxMax = -10000000
        qxMin = 10000000
        For i = 0 To qx.Count - 1
            qxMax = Math.Max(qxMax, qx(i))
            qxMin = Math.Min(qxMin, qx(i))
        Next
        qyMax = -10000000
        qyMin = 10000000
        For i = 0 To qy.Count - 1
            qyMax = Math.Max(qyMax, qy(i))
            qyMin = Math.Min(qyMin, qy(i))
        Next
        lodeAngleMax = -10000000
        lodeAngleMin = 10000000
        For i = 0 To lodeAngle.Count - 1
            lodeAngleMax = Math.Max(lodeAngleMax, lodeAngle(i))
            lodeAngleMin = Math.Min(lodeAngleMin, lodeAngle(i))
        Next
        FailureRatioMax = -10000000
        FailureRatioMin = 10000000
        For i = 0 To failureRatio.Count - 1
            FailureRatioMax = Math.Max(FailureRatioMax, failureRatio(i))
            FailureRatioMin = Math.Min(FailureRatioMin, failureRatio(i))
        Next
        ' After the scan, the failure-ratio range is set to 0 and 1, so codes 16 in getminValue
        ' and getmaxValue report 0 to 1 whatever the values are.
        FailureRatioMax = 1
        FailureRatioMin = 0
    End Sub
    ''' <summary>
    ''' Resets the stress, pressure, head, flow, failure-ratio and Lode-angle lists to Nnodes zeros
    ''' so that values can be written by node index. A count of 0 or less leaves them empty.
    ''' </summary>
    Public Sub clearStress(ByRef Nnodes As Integer)
        sxx.Clear()
        syy.Clear()
        szz.Clear()
        txy.Clear()
        tyz.Clear()
        txz.Clear()
        Psteadystate.Clear()
        Head.Clear()
        Pexcess.Clear()
        qabs.Clear()
        qx.Clear()
        qy.Clear()
        failureRatio.Clear()
        lodeAngle.Clear()
        For i = 0 To Nnodes - 1
            sxx.Add(0)
            syy.Add(0)
            szz.Add(0)
            txy.Add(0)
            tyz.Add(0)
            txz.Add(0)
            Psteadystate.Add(0)
            Head.Add(0)
            failureRatio.Add(0)
            lodeAngle.Add(0)
            Pexcess.Add(0)
            qabs.Add(0)
            qx.Add(0)
            qy.Add(0)
        Next
    End Sub
    ''' <summary>
    ''' Averages node values for stage stg. counter_average has one slot per node and is passed,
    ''' with this object, to each active element's UpdateStresses. Each active node with a nonzero
    ''' count is then divided by that count: four contributions summing sxx to -400 give -100.
    ''' Inactive nodes, and nodes with a zero count, keep their raw values.
    ''' </summary>
    Public Sub SmoothingStresses(ByRef soilnodes As List(Of FEnode3D), ByRef soilElements As List(Of FEquadTetrahedral3D), ByRef stg As Integer, ByRef updateSteadyWater As Boolean)
        Dim counter_average(soilnodes.Count - 1) As Integer
        For j = 0 To soilElements.Count - 1
            If soilElements(j).Active(stg) Then
                soilElements(j).UpdateStresses(Me, counter_average, updateSteadyWater)
            End If
        Next
        For i = 0 To soilnodes.Count - 1
            If soilnodes(i).Active(stg) And counter_average(i) <> 0 Then
                sxx(i) = sxx(i) / counter_average(i)
                syy(i) = syy(i) / counter_average(i)
                szz(i) = szz(i) / counter_average(i)
                txy(i) = txy(i) / counter_average(i)
                txz(i) = txz(i) / counter_average(i)
                tyz(i) = tyz(i) / counter_average(i)
                ' Steady pressure and head are divided only when updateSteadyWater is set, the
                ' same flag passed to UpdateStresses.
                If updateSteadyWater Then
                    Psteadystate(i) = Psteadystate(i) / counter_average(i)
                    Head(i) = Head(i) / counter_average(i)
                End If
                ' qabs, qx and qy are never divided by the count.
                Pexcess(i) = Pexcess(i) / counter_average(i)
                failureRatio(i) = failureRatio(i) / counter_average(i)
                lodeAngle(i) = lodeAngle(i) / counter_average(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Legend text for a result code. Stresses and pressures use UnitS, displacement components and
    ''' norm use UnitD, flows use UnitL per day, and head uses UnitL. Codes 16 and 17 carry no
    ''' project unit, and unknown codes give an empty string.
    ''' </summary>
    Friend Function getDesctiption(ByRef soilFEMresults As Integer, ByRef project As Project3D_Deep)
        Select Case soilFEMresults
            Case 0
                Return "sxx (" & project.GeneralInfo.UnitS & ")"
            Case 1
                Return "syy (" & project.GeneralInfo.UnitS & ")"
            Case 2
                Return "szz (" & project.GeneralInfo.UnitS & ")"
            Case 3
                Return "txy (" & project.GeneralInfo.UnitS & ")"
            Case 4
                Return "txz (" & project.GeneralInfo.UnitS & ")"
            Case 5
                Return "tyz (" & project.GeneralInfo.UnitS & ")"
            Case 6
                Return "ux (" & project.GeneralInfo.UnitD & ")"
            Case 7
                Return "uy (" & project.GeneralInfo.UnitD & ")"
            Case 8
                Return "uz (" & project.GeneralInfo.UnitD & ")"
            Case 9
                Return "Psteadystate (" & project.GeneralInfo.UnitS & ")"
            Case 10
                Return "Pexcess (" & project.GeneralInfo.UnitS & ")"
            Case 11
                Return " |q| (" & project.GeneralInfo.UnitL & "/day)"
            Case 12
                Return "qx (" & project.GeneralInfo.UnitL & "/day)"
            Case 13
                Return "qy (" & project.GeneralInfo.UnitL & "/day)"
            Case 14
                Return "Head (" & project.GeneralInfo.UnitL & ")"
            Case 15
                Return "||u||  (" & project.GeneralInfo.UnitD & ")"
            Case 16
                Return "FR=tshear/tcap "
            Case 17
                Return "Lode Angle (rad)"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Returns the stored minimum for a result code, following the index table above. Unknown codes
    ''' give 0.
    ''' </summary>
    Function getminValue(ByRef soilFEMresults As Integer)
        Select Case soilFEMresults
            Case 0
                Return (sxxmin)
            Case 1
                Return (syymin)
            Case 2
                Return (szzmin)
            Case 3
                Return (txymin)
            Case 4
                Return (txzmin)
            Case 5
                Return (tyzmin)
            Case 6
                Return (Dxmin)
            Case 7
                Return (Dymin)
            Case 8
                Return (Dzmin)
            Case 9
                Return (PsteadyMin)
            Case 10
                Return (PexcessMin)
            Case 11
                Return (qabsMin)
            Case 12
                Return (qxMin)
            Case 13
                Return (qyMin)
            Case 14
                Return (HeadMin)
            Case 15
                Return (UnormMin)
            Case 16
                Return (FailureRatioMin)
            Case 17
                Return (lodeAngleMin)
            Case Else
                Return (0)
        End Select
    End Function
    ''' <summary>
    ''' Maximum counterpart of getminValue, with the same code mapping and the same 0 for unknown
    ''' codes.
    ''' </summary>
    Function getmaxValue(ByRef soilFEMresults As Integer)
        Select Case soilFEMresults
            Case 0
                Return (sxxmax)
            Case 1
                Return (syymax)
            Case 2
                Return (szzmax)
            Case 3
                Return (txymax)
            Case 4
                Return (txzmax)
            Case 5
                Return (tyzmax)
            Case 6
                Return (Dxmax)
            Case 7
                Return (Dymax)
            Case 8
                Return (Dzmax)
            Case 9
                Return (PsteadyMax)
            Case 10
                Return (PexcessMax)
            Case 11
                Return (qabsMax)
            Case 12
                Return (qxMax)
            Case 13
                Return (qyMax)
            Case 14
                Return (HeadMax)
            Case 15
                Return (UnormMax)
            Case 16
                Return (FailureRatioMax)
            Case 17
                Return (lodeAngleMax)
            Case Else
                Return 0
        End Select
    End Function
End Class
