' Works out the soil bearing stress under a wall base (or along a stress line) from a resultant
' vertical force and a moment, and writes it into one load-step column of an RT_Line's nodal
' stress arrays. Each function finds the eccentricity eXX of the resultant. It then picks a
' trapezoidal distribution when eXX lies within ±B/6, or a triangular one with a shortened contact
' length otherwise. DR_Side decides which end carries the peak. The contact extents, the minimum
' ordinate and the peak are passed back through ByRef arguments and the return value. Every step
' is also logged to MyScratch when one is given.
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Works in plan x along the base. B comes from LBASE, the distribution is placed between Xmin
    ''' and Xmax, and each node of R.xp inside it gets an ordinate in column MyN of R.sy and R.st.
    ''' On return, Xmin and Xmax hold the loaded extents, MyQmin holds qMin, and the result is the
    ''' larger end ordinate.
    ''' </summary>
    Public Function Calc_RT_Wall_BaseStressesOnRTLine(ByRef MyN As Integer, ByRef R As MOD_RT_Line.RT_Line,
                                         ByRef DR_Side As Integer, ByRef Mdr As Double, ByRef Mres As Double, ByRef Nres As Double, ByRef Xmin As Double, ByRef Xmax As Double, ByRef MyQmin As Double, ByRef LBASE As Double,
                                                      ByRef MyScratch As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        'Diese procedure berechnet Beitrag für die wand auf die stressen unterschiedlichen nummernschritten

        Dim B As Double
        Dim eXX As Double
        Dim qMax As Double
        Dim qMin As Double
        Dim q2 As Double
        Dim qL As Double
        Dim qR As Double
        Dim xL As Double
        Dim xR As Double
        Dim SPN As Integer
        Dim S As Double

        ' Width into the page is fixed at 1, so every "/ S" below leaves the value unchanged.
        S = 1

        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText(" ")
        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Calculation bearing stresses under wall or stress line:")


        'Basepunkte bestimmen
        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The base point coordinates of the stress are: Xmin = " & Xmin & " and Xmax = " & Xmax)
        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Loads are distributed over s= " & Math.Round(S, 3) & MyI.UnitL & " into the page.")


        ' B is taken as passed in LBASE. Xmin and Xmax only decide where the distribution sits.
        B = LBASE
        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("B = Xmax - Xmin = " & Math.Round(B, 3) & MyI.UnitL)

        ' By default the load covers the full Xmin..Xmax. The triangular branches move one of
        ' these ends.
        xR = Xmax
        xL = Xmin


        '50 eXX berechnen

        eXX = (B / 2 - (Mres - Mdr) / Nres)
        ' Clamping means a large resisting moment ends in the trapezoid branch at its limit.
        ' Example: with B = 3, an eXX of −0.8 becomes −0.5, which gives qMax = 0 and qMin =
        ' 2·Nres/B.
        If (eXX < -B / 6) Then
            If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Eccentricity from wall centroid X is smaller than -B/6 due to large resisting forces. Set to -B/6 to permit computations, eXX.init = " & Math.Round(eXX, 3))
            eXX = -B / 6
        End If


        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Eccentricity from wall centroid X: eXX = B / 2 - (Mres - Mdr) / Nres = " & Math.Round(eXX, 3))


        ' DR_Side of zero or less puts the peak ordinate at the right end (xR). Any positive value
        ' puts it at the left end.
        If (DR_Side <= 0) Then
            If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Left side is driving so right side base stress is greatest")

            ' Middle-third case. Example: B = 3, Nres = 90, eXX = 0.25 gives Nres/B = 30 and
            ' 6·eXX/B = 0.5, so qMax = 45 and qMin = 15. For a negative eXX the value named qMax
            ' is the smaller one.
            If (eXX <= (B / 6) And eXX >= (-B / 6)) Then
                qMax = (Nres / B * (1 + (6 * eXX / B))) / S
                qMin = (Nres / B * (1 - (6 * eXX / B))) / S
                qL = qMin
                qR = qMax

                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the wall is a trapezoidal distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (Nres / B) * (1 + 6 * eXX / B)/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = (Nres / B) * (1 - 6 * eXX / B)/S = " & Math.Round(qMin, 3))

            ElseIf (eXX > (B / 6)) Then
                ' Example: B = 3, Nres = 90, eXX = 1.0 gives qMax = 360 / (3·1) = 120.
                qMax = ((4 * Nres / (3 * (B - (2 * eXX)))) / S)
                qMin = 0
                ' lx = 2·Nres/qMax simplifies to 3·(B/2 − eXX). That is 1.5 in the example, so xL
                ' = Xmax − 1.5 while the peak stays at Xmax.
                Dim lx As Double = (2 * Nres / qMax) / S
                xR = Xmax
                xL = xR - lx
                qL = qMin
                qR = qMax
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = " & qMin)

            Else

                ' Reached when neither test above holds. The formula uses |eXX| and puts the peak
                ' at Xmin.
                qMax = ((4 * Nres / (3 * (B - (2 * Math.Abs(eXX)))))) /
                    S 'Einheit        [kN/m]
                qMin = 0 'Einheit [kN/m]

                xL = Xmin

                ' Here lx = Nres/(2·qMax), which equals 3·(B − 2·|eXX|)/8, and is measured from
                ' Xmin.
                Dim lx As Double = (Nres / (2 * qMax)) / S
                xR = xL + lx
                qL = qMax
                qR = qMin

                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (4 * Nres / (3 * (B - 2 * Abs(eXX))))/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = " & qMin)


            End If
        Else
            ' Mirror of the branch above, with the peak at the left end.
            If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Right side is driving so left side base stress is greatest")

            If (eXX <= (B / 6) And eXX >= (-B / 6)) Then

                qMax = (Nres / B * (1 + (6 * eXX / B))) / S
                qMin = (Nres / B * (1 - (6 * eXX / B))) / S

                ' Same ordinates as the left-driving trapezoid, with the ends swapped.
                qL = qMax
                qR = qMin

                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the wall is a trapezoidal distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (Nres / B) * (1 + 6 * eXX / B)/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = (Nres / B) * (1 - 6 * eXX / B)/S = " & Math.Round(qMin, 3))

            ElseIf (eXX > (B / 6)) Then

                qMax = ((4 * Nres / (3 * (B - (2 * eXX))))) / S
                qMin = 0
                ' This triangle starts at Xmin, so xR = Xmin + 3·(B/2 − eXX) and the peak sits at
                ' xL.
                xL = Xmin
                Dim lx As Double = (2 * Nres / qMax) / S
                xR = xL + lx
                qL = qMax
                qR = qMin

                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = " & qMin)


            Else

                qMax = ((4 * Nres / (3 * (B - (2 * Math.Abs(eXX))))) / S) 'Einheit        [kN/m]
                qMin = 0 'Einheit [kN/m]
                ' This triangle ends at Xmax and runs back by lx = 2·Nres/qMax.
                xR = Xmax
                Dim lx As Double = (2 * Nres / qMax) / S  '[m]

                xL = xR - lx
                qR = qMax
                qL = qMin

                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the wall is a triangular distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = " & qMin)

            End If

        End If

        '100 Stressline aufstocken
        Try
            ' Fills column MyN for every node. Nodes inside [xL, xR], bounds included, get the
            ' ordinate that Find_VALinBetweenX returns between (xL, qL) and (xR, qR). All other
            ' nodes get 0. When the first and last xp are equal, the column is left as it was. An
            ' exception stops the filling part-way, yet the outputs below are still set.
            If (R.xp IsNot Nothing) Then
                SPN = R.xp.GetUpperBound(0)
                If (R.xp(0) <> R.xp(SPN)) Then
                    For i = 0 To SPN
                        If (R.xp(i) >= xL And R.xp(i) <= xR) Then
                            q2 = Find_VALinBetweenX(R.xp(i), xL, qL, xR, qR)
                            ' R.sy and R.st receive the same value.
                            R.sy(i, MyN) = q2
                            R.st(i, MyN) = q2
                        Else 'This node is not inside the wall 
                            R.sy(i, MyN) = 0
                            R.st(i, MyN) = 0
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        ' The caller's Xmin and Xmax are replaced by the loaded extents, which can be narrower
        ' than the base in the triangular cases.
        Xmin = xL
        Xmax = xR
        MyQmin = qMin

        ' Equal to qMax in the triangular cases. In the trapezoidal case it is the larger of qMax
        ' and qMin, whichever sign eXX has.
        Calc_RT_Wall_BaseStressesOnRTLine = Math.Max(qL, qR)


    End Function

    ''' <summary>
    ''' Same distribution logic, but in a coordinate running along the line from node 0. B is the
    ''' straight distance from the first node to the last, eXX is |Mnet/Nres|, only R.st is filled,
    ''' and eXX is stored in R.ecc(MyN). The Xmin and Xmax returned are distances from node 0, not
    ''' plan x.
    ''' </summary>
    Public Function Calc_RT_Wall_BaseStressesOnRTLineInclined(ByRef MyN As Integer, ByRef R As MOD_RT_Line.RT_Line, ByRef DR_Side As Integer,
                                                         ByRef Mnet As Double, ByRef Nres As Double,
                                                         ByRef Xmin As Double, ByRef Xmax As Double,
                                                         ByRef MyQmin As Double, ByRef MyScratch As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation,
                                                         Optional ByVal DescribeItem As String = "wall") As Double
        'Diese procedure berechnet Beitrag für die wand auf die stressen unterschiedlichen nummernschritten

        Dim B As Double
        Dim eXX As Double
        Dim qMax As Double
        Dim qMin As Double
        Dim q2 As Double
        Dim qL As Double
        Dim qR As Double
        Dim xL As Double
        Dim xR As Double
        Dim SPN As Integer
        Dim Xn As Double
        Dim S As Double

        Dim drx As Double
        Dim dry As Double

        ' Unit width into the page, so "/ S" changes nothing.
        S = 1

        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText(" ")
        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Calculation bearing stresses under " & DescribeItem & "  or stress line:")


        'Basepunkte bestimmen
        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The base point coordinates of the stress are: Xmin = " & Xmin & " and Xmax = " & Xmax)
        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Loads are distributed over s= " & Math.Round(S, 3) & MyI.UnitL & " into the page.")

        ' R.xp and R.yp must already hold the nodes, since B is read from them here, outside the
        ' Try. Example: end nodes 3 apart in x and 4 apart in y give B = 5.
        SPN = R.xp.GetUpperBound(0)
        drx = R.xp(SPN) - R.xp(0)
        dry = R.yp(SPN) - R.yp(0)
        B = Math.Sqrt((drx ^ 2 + dry ^ 2))
        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("B = Xmax - Xmin = " & Math.Round(B, 3) & MyI.UnitL)


        ' The incoming Xmin and Xmax are only logged. From here on they are the local ends 0 and
        ' B.
        Xmin = 0
        Xmax = B

        xR = Xmax
        xL = Xmin


        '50 eXX berechnen

        eXX = Math.Abs(Mnet / Nres)

        If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Eccentricity from " & DescribeItem & "  centroid X: eXX = B / 2 - (Mres - Mdr) / Nres = " & Math.Round(eXX, 3))


        ' eXX above is |Mnet/Nres| and never negative, so the sign of Mnet does not choose the
        ' side. Only DR_Side does.
        If (DR_Side <= 0) Then
            If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Left side is driving so right side base stress is greatest")

            ' With eXX ≥ 0 this reduces to eXX ≤ B/6. Example: B = 5, Nres = 100, eXX = 0.5 gives
            ' 20·(1 ± 0.6), so qMax = 32 and qMin = 8.
            If (eXX <= (B / 6) And eXX >= (-B / 6)) Then
                qMax = (Nres / B * (1 + (6 * eXX / B))) / S
                qMin = (Nres / B * (1 - (6 * eXX / B))) / S
                qL = qMin
                qR = qMax

                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the " & DescribeItem & "  is a trapezoidal distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (Nres / B) * (1 + 6 * eXX / B)/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = (Nres / B) * (1 - 6 * eXX / B)/S = " & Math.Round(qMin, 3))

            ElseIf (eXX > (B / 6)) Then
                qMax = ((4 * Nres / (3 * (B - (2 * eXX))))) / S
                qMin = 0
                ' Contact length 3·(B/2 − eXX), measured back from the far end B.
                Dim lx As Double = (2 * Nres / qMax) / S
                xR = Xmax
                xL = xR - lx
                qL = qMin
                qR = qMax
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the " & DescribeItem & "  is a triangular distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = " & qMin)

            Else

                qMax = ((4 * Nres / (3 * (B - (2 * Math.Abs(eXX))))) / S)
                qMin = 0
                xL = Xmin
                ' Here lx = Nres/(2·qMax), measured from node 0.
                Dim lx As Double = (Nres / (2 * qMax)) / S
                xR = xL + lx
                qL = qMax
                qR = qMin
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the " & DescribeItem & "  is a triangular distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (4 * Nres / (3 * (B - 2 * Abs(eXX))))/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = " & qMin)


            End If
        Else
            If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("Right side is driving so left side base stress is greatest")

            ' Mirror case, with the peak at node 0.
            If (eXX <= (B / 6) And eXX >= (-B / 6)) Then

                qMax = (Nres / B * (1 + (6 * eXX / B))) / S
                qMin = (Nres / B * (1 - (6 * eXX / B))) / S

                qL = qMax
                qR = qMin

                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the " & DescribeItem & "  is a trapezoidal distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (Nres / B) * (1 + 6 * eXX / B)/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = (Nres / B) * (1 - 6 * eXX / B)/S = " & Math.Round(qMin, 3))

            ElseIf (eXX > (B / 6)) Then

                qMax = ((4 * Nres / (3 * (B - (2 * eXX))))) / S
                qMin = 0
                ' Triangle anchored at node 0 with length 3·(B/2 − eXX).
                xL = Xmin
                Dim lx As Double = (2 * Nres / qMax) / S
                xR = xL + lx
                qL = qMax
                qR = qMin

                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the " & DescribeItem & "  is a triangular distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = " & qMin)


            Else

                qMax = ((4 * Nres / (3 * (B - (2 * Math.Abs(eXX))))) / S) 'Einheit        [kN/m]
                qMin = 0 'Einheit [kN/m]
                ' Triangle anchored at the far end B.
                xR = Xmax
                Dim lx As Double = (2 * Nres / qMax) / S  '[m]

                xL = xR - lx
                qR = qMax
                qL = qMin

                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("The reaction under the base of the " & DescribeItem & "  is a triangular distributed load. The base point coordinates are: Xleft = " & xL & " and Xright = " & xR)
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMax = (4 * Nres / (3 * (B - 2 * eXX)))/S = " & Math.Round(qMax, 3))
                If (MyScratch IsNot Nothing) Then MyScratch.Add_SimpleText("qMin = " & qMin)

            End If

        End If

        '100 Stressline aufstocken
        Try
            ' Each node is placed by its straight distance Xn from node 0, not by its x. Nodes
            ' outside [xL, xR] get 0. R.sy is not touched.
            If (R.xp IsNot Nothing) Then
                SPN = R.xp.GetUpperBound(0)
                For i = 0 To SPN
                    drx = R.xp(i) - R.xp(0)
                    dry = R.yp(i) - R.yp(0)
                    Xn = Math.Sqrt((drx ^ 2 + dry ^ 2))
                    If (Xn >= xL And Xn <= xR) Then
                        q2 = Find_VALinBetweenX(Xn, xL, qL, xR, qR)
                        R.st(i, MyN) = q2
                    Else 'This node is not inside the wall 
                        R.st(i, MyN) = 0
                    End If
                Next
                ' Only reached once every node has been filled without an exception.
                R.ecc(MyN) = eXX
            End If
        Catch ex As Exception

        End Try

        ' These are local distances along the line, in the same units as B.
        Xmin = xL
        Xmax = xR
        MyQmin = qMin

        ' The larger end ordinate, which is the peak of the distribution.
        Calc_RT_Wall_BaseStressesOnRTLineInclined = Math.Max(qL, qR)


    End Function

End Module
