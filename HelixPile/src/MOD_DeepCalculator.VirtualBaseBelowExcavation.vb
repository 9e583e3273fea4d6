Imports System.Math
Imports System.Xml.XPath
Imports System.Xml.Serialization

Imports HelixPile.HysSoilType
Imports HelixPile.MODgeology
Imports HelixPile.MOD_WallResults

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Returns the node index of the virtual support below the excavation. DR_Side -1 looks for
    ''' non-positive net pressure and 1 for non-negative; any other value falls through to a free
    ''' toe.
    ''' </summary>
    Public Function Find_VirtualBaseBelowExcavation(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef n As Integer, ByRef wi() As Double, ByRef wj() As Double, ByRef MyXML As MyXML_Result, ByRef OptRecordXML As Boolean, ByRef BaseIsFree As Boolean, ByRef MyI As ProjectInformation) As Integer
        Dim i As Integer, j As Integer
        Dim zBase As Double

        If OptRecordXML = True Then
            MyXML.Add_SimpleText("Establish virtual support below excavation at point where net loading is zero (approximately):")
        End If

        'Identify fixed level;
        If DR_Side = -1 Then
            'first check that the free earth pressure exceeds the passive resistance pressure (excavation below wall base)
            For j = Max(1, MyW.RES.iExc(MyN)) To n
                ' The loop starts at Max(1, iExc) so wi(j - 1) stays in range, and j < n keeps
                ' wi(j + 1) and wj(j + 1) in range.
                If wj(j) <= 0 And j < n Then 'net pressure less than zero indicates positive loading (exceeding the 'at-rest' state)
                    If Abs(wj(j)) <= Abs(wi(j - 1)) Then ' if net load is less than the over-consolidation loading
                        i = j
                        ' A zero wi or a sign change at the next node skips this node and the
                        ' search continues deeper.
                        If wi(j + 1) = 0 OrElse wj(j + 1) > 0 Then Continue For '(if net load is zero or net load decreases next time)
                        zBase = MyW.RES.EL(i)
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("EL", "base", Math.Round(zBase, 3), MyI.UnitL & " (virtual fixity point)")
                        Return i

                    Else ' if net load is greater than the over-consolidation loading (use simple triangular method instead)
                        ' Steps back to the node above the one where net load exceeds the
                        ' over-consolidation loading.
                        i = Min(j - 1, n)
                        If i < n AndAlso wi(i + 1) = 0 Then i = i + 1 'get below the water table line
                        zBase = MyW.RES.EL(i)
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("EL", "base", Math.Round(zBase, 3), MyI.UnitL & " (virtual fixity point)")
                        Return i
                    End If

                End If
            Next
        End If
        If DR_Side = 1 Then
            'first check that the free earth pressure exceeds the passive resistance pressure
            For j = Max(1, MyW.RES.iExc(MyN)) To n
                If wj(j) >= 0 And j < n Then 'net pressure more than zero indicates positive loading (exceeding the 'at-rest' state)
                    If Abs(wj(j)) <= Abs(wi(j - 1)) Then ' if net load is less than the over-consolidation loading
                        i = j
                        zBase = MyW.RES.EL(i)
                        If wi(j + 1) = 0 OrElse wj(j + 1) < 0 Then Continue For '(if net load is zero or net load decreases next time)
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("EL", "base", Math.Round(zBase, 3), MyI.UnitL & " (virtual fixity point)")
                        Return i
                    Else ' if net load is greater than the over-consolidation loading (use simple triangular method instead)
                        i = Min(j - 1, n)
                        If i < n AndAlso wi(i + 1) = 0 Then i = i + 1 'get below the water table line
                        zBase = MyW.RES.EL(i)
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("EL", "base", Math.Round(zBase, 3), MyI.UnitL & " (virtual fixity point)")
                        Return i
                    End If
                End If
            Next
        End If
        ' This function only ever sets BaseIsFree to True and never clears it.
        BaseIsFree = True
        ' Falls back to the wall toe node MyW.Nd rather than n.
        i = MyW.Nd
        If OptRecordXML = True Then
            MyXML.Add_SimpleText("Virtual fixity point cannot be established, wall toe is free to move.")
        End If

        Return i
    End Function

End Module
