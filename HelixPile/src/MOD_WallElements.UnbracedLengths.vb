' Splits one wall, for one stage, into unbraced segments at its bracing points and derives each
' segment's lengths and effective-length factors. WallElementUnbracedLengths collects the wall
' top, the active supports on this wall, the excavation surface and the toe as parallel entries.
' It sorts them from the top down, drops duplicates at one elevation, then fills the ByRef output
' arrays with one entry per point, plus a text echo of each calculation. Find_iAtEL maps an
' elevation to the nearest node index, either on the wall's own elevation array or, in the
' overload, on a results object; the main routine uses it to place supports and the surface.
Partial Module MOD_WallElements


    Partial Public Class WallElement

        ''' <summary>
        ''' All output arrays are resized to the final point count and overwritten. Entry j
        ''' describes the segment from point j down to point j+1, and the last entry describes what
        ''' lies below the lowest point. Point type codes are -3 for the top, -2 for the toe, -1 for
        ''' the excavation surface, and 0 or more for an index into MySP.
        ''' </summary>
        Public Sub WallElementUnbracedLengths(ByVal MyN As Integer,
                                              ByRef MyW As WallElement,
                                              ByRef MyST As Stage,
                                              ByRef MySP As List(Of Support),
                                              ByRef LuX() As Double,
                                              ByRef Lb() As Double,
                                              ByRef LuY() As Double,
                                              ByRef LbBasic As Double,
                                              ByRef LbSubgrade As Double,
                                              ByRef Windex As Integer,
                                              ByRef ELVX() As Double,
                                              ByRef POS() As Double,
                                              ByRef TYPE() As Integer,
                                              ByRef BCODE() As String,
                                              ByRef BETAX() As Double,
                                              ByRef BETAY() As Double,
                                              ByRef BETAT() As Double,
                                              ByRef tempECHO() As String,
                                              ByRef WSEC As Wall,
                                              ByRef MyI As ProjectInformation)

            Dim j As Integer
            Dim k As Integer
            Dim i As Integer = -1
            Dim idel() As Integer
            Dim TYPEdel() As Integer
            Dim ELdel() As Double
            Dim ELex As Double
            ' WJ is the last node index on the wall, used as the toe's node.
            Dim WJ As Integer = MyW.EL.GetUpperBound(0)
            Dim iSurf As Integer


            Dim tempX As Double = 0
            ' tempX is extra length below the excavation, added to a cantilever or lowest-support
            ' segment. It is the wall width times the user factor for wall types 0 to 3 without
            ' reinforcement and for type 5; otherwise it stays 0. For example, W 0.6 and factor 2
            ' give 1.2.
            Select Case WSEC.WallType
                Case 0 To 3
                    If WSEC.UseReinforcement = False Then
                        tempX = WSEC.W * WSEC.LxUnbraced_Subgrade
                    End If
                Case 5
                    tempX = WSEC.W * WSEC.LxUnbraced_Subgrade
            End Select

            Dim tempMSG As String
            ' The echo text is built only when an extra length applies.
            If tempX > 0 Then
                tempMSG = "* Additional unbraced length below excavation considered by user option as: " & vbCrLf
                tempMSG = tempMSG & "*      LxUnbracedAdditional= " & WSEC.LxUnbraced_Subgrade & " x Wall Width = " & WSEC.LxUnbraced_Subgrade & " x " & Math.Round(WSEC.W, 3) & "=  " & Math.Round(tempX, 5) & " " & MyI.UnitL & vbCrLf
            End If


            'add top of wall
            Try
                ' Each point is appended by growing the three parallel arrays together, so index i
                ' stays aligned across node index, type code and elevation.
                i = i + 1
                ReDim Preserve idel(0 To i)
                ReDim Preserve TYPEdel(0 To i)
                ReDim Preserve ELdel(0 To i)
                ELdel(i) = MyW.Top
                TYPEdel(i) = -3
                idel(i) = 0
            Catch ex As Exception
            End Try
            'add supports
            Try
                If MySP.Count > 0 Then
                    For j = 0 To MySP.Count - 1
                        ' A support counts when it is active in stage MyN and attached to this
                        ' wall at either end. Supports exactly at the top or bottom are skipped by
                        ' the next test.
                        If MySP(j).IsActive(MyN) = True AndAlso (MySP(j).WallIndex = Windex Or MySP(j).WallIndexEnd = Windex) Then
                            If MySP(j).Z < MyW.Top And MySP(j).Z > MyW.Bottom Then
                                i = i + 1
                                ReDim Preserve idel(0 To i)
                                ReDim Preserve TYPEdel(0 To i)
                                ReDim Preserve ELdel(0 To i)
                                idel(i) = MyW.Find_iAtEL(MySP(j).Z)
                                TYPEdel(i) = j
                                ELdel(i) = MySP(j).Z
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try

            Try
                'add surface
                iSurf = MyST.SurfaceL.GetUpperBound(0)
                ' The excavation elevation is the lower of the last left-surface point and the
                ' first right-surface point. ELex is read again later to classify segments, and it
                ' stays 0 if this block throws.
                ELex = Math.Min(MyST.SurfaceL(iSurf).Y, MyST.SurfaceR(0).Y)
                If ELex < MyW.Top And ELex > MyW.Bottom Then
                    i = i + 1
                    ReDim Preserve idel(0 To i)
                    ReDim Preserve TYPEdel(0 To i)
                    ReDim Preserve ELdel(0 To i)
                    ELdel(i) = ELex
                    TYPEdel(i) = -1
                    idel(i) = MyW.Find_iAtEL(ELex)
                End If
            Catch ex As Exception
            End Try

            Try
                'add toe
                i = i + 1
                ReDim Preserve idel(0 To i)
                ReDim Preserve TYPEdel(0 To i)
                ReDim Preserve ELdel(0 To i)
                ' The toe always sits at the wall bottom on the last node, WJ.
                ELdel(i) = MyW.Bottom
                TYPEdel(i) = -2
                idel(i) = WJ
            Catch ex As Exception
            End Try

            ' Guarantees at least two points when earlier blocks threw. With no points, a top and
            ' a toe at Top-L are created. With one point, a toe at Top-L is added only if that
            ' point lies above it.
            If i < 1 Then
                If i < 0 Then
                    i = 1
                    ReDim Preserve idel(0 To i)
                    ReDim Preserve TYPEdel(0 To i)
                    ReDim Preserve ELdel(0 To i)
                    'add top of wall
                    i = 0
                    ELdel(i) = MyW.Top
                    TYPEdel(i) = -3
                    idel(i) = 0
                    'add toe
                    i = 1
                    ELdel(i) = MyW.Top - MyW.L
                    TYPEdel(i) = -2
                    idel(i) = WJ
                End If
                If i = 0 Then 'support, toe
                    If ELdel(0) > MyW.Top - MyW.L Then
                        i = 1
                        ReDim Preserve idel(0 To i)
                        ReDim Preserve TYPEdel(0 To i)
                        ReDim Preserve ELdel(0 To i)
                        ELdel(i) = MyW.Top - MyW.L
                        TYPEdel(i) = -2
                        idel(i) = WJ
                    End If
                End If
            End If

            ' SORT TO DESCENDING
            For j = 0 To i - 1
                For k = j + 1 To i
                    ' This exchange sort leaves the highest elevation at index 0, and all three
                    ' arrays are swapped together so their entries stay paired.
                    If ELdel(j) < ELdel(k) Then
                        Mod_Math.SwapValues(idel(j), idel(k))
                        Mod_Math.SwapValues(TYPEdel(j), TYPEdel(k))
                        Mod_Math.SwapValues(ELdel(j), ELdel(k))
                    End If
                Next
            Next

            'REMOVE FOR SAME ELEVATION
LOOP1:
            ' When two points share an elevation, the one with the smaller type code is removed.
            ' So a support beats the surface, the surface beats the toe, and the toe beats the
            ' top; with equal codes the later entry goes. Indices shift after each removal, so the
            ' scan restarts. It runs only with three or more points.
            If i > 1 Then
                For j = 0 To i - 1
                    For k = j + 1 To i
                        If ELdel(k) = ELdel(j) Then
                            Dim itemp As Integer
                            If TYPEdel(j) < TYPEdel(k) Then
                                itemp = j
                            Else
                                itemp = k
                            End If

                            Try
                                Mod_Math.Array_RemoveItem(idel, itemp)
                            Catch ex As Exception
                            End Try
                            Try
                                Mod_Math.Array_RemoveItem(TYPEdel, itemp)
                            Catch ex As Exception
                            End Try
                            Try
                                Mod_Math.Array_RemoveItem(ELdel, itemp)
                            Catch ex As Exception
                            End Try
                            i = ELdel.GetUpperBound(0)
                            GoTo LOOP1
                        End If
                    Next
                Next
            End If

            ReDim LuX(0 To i)
            ReDim LuY(0 To i)
            ReDim Lb(0 To i)
            ReDim POS(0 To i)
            ReDim TYPE(0 To i)
            ReDim ELVX(0 To i)
            ReDim BCODE(0 To i)
            ReDim BETAX(0 To i)
            ReDim BETAY(0 To i)
            ReDim BETAT(0 To i)

            ReDim tempECHO(0 To i)

            For j = 0 To i
                ELVX(j) = ELdel(j)
                ' POS is the depth below the wall top, for example 2.5 for a point at elevation
                ' 7.5 on a wall topped at 10.
                POS(j) = MyW.Top - ELdel(j)
                TYPE(j) = TYPEdel(j)
            Next

            For j = 0 To i - 1
                ' LuX(j) is the distance to the next point down; supports at 10 and 7 give 3.
                ' BETAX starts at 1.
                LuX(j) = Math.Abs(ELdel(j) - ELdel(j + 1))
                BETAX(j) = 1.0# 'default condition
            Next
            LuX(i) = 0
            ' With only two points, both entries take one length: LbBasic when the upper point is
            ' above the excavation, otherwise LbSubgrade. LuX is set to that value rather than to
            ' the segment length.
            If i = 1 Then 'only toe and support
                j = 0
                If ELdel(j) > ELex Then 'support
                    LuX(j) = LbBasic
                    LuY(j) = LbBasic
                    Lb(j) = LbBasic
                    BCODE(j) = "SUPP"
                Else
                    LuX(j) = LbSubgrade
                    LuY(j) = LbSubgrade
                    Lb(j) = LbSubgrade
                    BCODE(j) = "SUPP"
                End If
                LuX(1) = LuX(0)
                LuY(1) = LuY(0)
                Lb(1) = Lb(0)
                BCODE(1) = "SUPP"
            End If
            If i > 1 Then

                For j = 0 To i - 1
                    ' A segment uses LbBasic only if its upper point is strictly above the
                    ' excavation and its lower point is not below it. Any segment reaching below
                    ' takes LbSubgrade.
                    If ELdel(j) > ELex And ELdel(j + 1) >= ELex Then 'support
                        LuY(j) = LbBasic
                        Lb(j) = LbBasic
                    Else
                        LuY(j) = LbSubgrade
                        Lb(j) = LbSubgrade
                    End If
                    BCODE(j) = "SUPP"
                Next
                j = i
                BCODE(j) = "SUPP"
                ' The last entry's LuX is the remaining distance from the lowest point to Top-L.
                ' It is 0 when the lowest point is a toe at that elevation.
                LuX(j) = ELdel(i) - (MyW.Top - MyW.L)

                If ELdel(j) > ELex Then 'support
                    LuY(j) = LbBasic
                    Lb(j) = LbBasic
                Else
                    LuY(j) = LbSubgrade
                    Lb(j) = LbSubgrade
                End If

                'adjust above support from surface
                j = 0
                ' A top segment starting at the free wall top is treated as a cantilever with
                ' BETAX 2. If it runs straight to the excavation, it is lengthened by tempX: LuX 3
                ' and tempX 1.2 give 2 x 4.2 / 3 = 2.8.
                If TYPEdel(j) = -3 Then
                    BCODE(j) = "FREE"
                    BETAX(j) = 2.0#
                    Try
                        If TYPEdel.GetUpperBound(0) > 0 Then
                            If TYPEdel(j + 1) = -1 And LuX(j) <> 0 Then
                                BETAX(j) = 2.0# * (LuX(j) + tempX) / LuX(j)
                                tempECHO(j) = tempECHO(j) & tempMSG
                                tempECHO(j) = tempECHO(j) & "* From top of wall to excavation with cantilever portion with BetaX= 2 x (Lux+ LxBelowExcavation)/Lux= " & vbCrLf
                                tempECHO(j) = tempECHO(j) & "* BetaX= 2 x (" & Math.Round(LuX(j), 3) & " + " & Math.Round(tempX, 3) & ")/" & Math.Round(LuX(j), 3) & " = " & Math.Round(BETAX(j), 3) & vbCrLf
                            Else
                                tempECHO(j) = tempECHO(j) & "* From top of wall to next support cantilever portion with BetaX= 2" & vbCrLf
                            End If
                        End If
                    Catch ex As Exception
                        tempECHO(j) = tempECHO(j) & "* From top of wall to next support cantilever portion with BetaX= 2" & vbCrLf
                    End Try
                End If

                'adjust below surface, between supports
                For j = 1 To i - 1
                    ' Segments starting at or below the excavation get BETAX = LbSubgrade /
                    ' segment length; 1.5 over 3 gives 0.5. A zero-length segment falls back to
                    ' 0.005 instead of dividing by zero.
                    If ELdel(j) <= ELex Then 'support
                        Try
                            Dim TTX As Double
                            TTX = ELdel(j) - ELdel(j + 1)
                            If TTX <> 0 Then
                                BETAX(j) = LbSubgrade / TTX
                                tempECHO(j) = tempECHO(j) & "* Segment is below excavation grade, BetaX= LbSubgrade/Lsegment = " & Math.Round(LbSubgrade, 3) & "/" & Math.Round(TTX, 3) & " = " & BETAX(j) & vbCrLf
                            Else
                                BETAX(j) = 0.005
                                tempECHO(j) = tempECHO(j) & "* actual LuX=0, set small BetaX=" & Math.Round(BETAX(j), 3) & vbCrLf
                            End If
                        Catch ex As Exception
                        End Try
                    Else
                        ' A segment from a support down to excavation grade gets (LuX + tempX) /
                        ' LuX; LuX 4 and tempX 1.2 give 1.3. It stays at 1 when tempX is 0.
                        If TYPEdel(j) >= 0 And TYPEdel(j + 1) = -1 Then 'thus an elastic support at this unbraced length
                            If LuX(j) <> 0 And tempX > 0 Then
                                BETAX(j) = (LuX(j) + tempX) / LuX(j)
                                tempECHO(j) = tempECHO(j) & tempMSG
                                tempECHO(j) = tempECHO(j) & "* From lowest support to excavation with with BetaX= (Lux+ LxBelowExcavation)/Lux= " & vbCrLf
                                tempECHO(j) = tempECHO(j) & "* BetaX= (" & Math.Round(LuX(j), 3) & " + " & Math.Round(tempX, 3) & ")/" & Math.Round(LuX(j), 3) & " = " & Math.Round(BETAX(j), 3) & vbCrLf
                            End If
                        End If
                    End If
                Next

                'BOTTOM SET SMALL BETAX
                j = i
                ' The last entry has no segment below it, so it gets a token factor.
                BETAX(i) = 0.005
                tempECHO(j) = tempECHO(j) & "* LuX= 0, set small BetaX=" & Math.Round(BETAX(j), 3) & vbCrLf
            End If

            For j = 0 To i
                Try
                    ' The label is chosen by comparing LuY with LbSubgrade, so when LbBasic equals
                    ' LbSubgrade every segment is labelled as below excavation.
                    If LuY(j) = LbSubgrade Then
                        tempECHO(j) = tempECHO(j) & "* Segment below excavation use unbraced LbSubgrade= "
                    Else
                        tempECHO(j) = tempECHO(j) & "* Segment above excavation, below wall top use unbaced Lb= "
                    End If
                    tempECHO(j) = tempECHO(j) & " LuY = Lt = " & Math.Round(LuY(j), 3)

                    If LuX(j) <> 0 Then
                        ' LuY 1.5 over LuX 3 gives BetaY 0.5, and BetaT starts equal to it. A zero
                        ' LuX, as at the last point, gives 0.005 instead.
                        BETAY(j) = LuY(j) / LuX(j)
                        BETAT(j) = BETAY(j) 'default
                        tempECHO(j) = tempECHO(j) & ", BetaY = LuY/LuX =  " & Math.Round(LuY(j), 3) & "/" & Math.Round(LuX(j), 3) & "= " & Math.Round(BETAY(j), 3) & vbCrLf
                    Else
                        BETAY(j) = 0.005
                        BETAT(j) = BETAY(j)
                        tempECHO(j) = tempECHO(j) & " LuX=0, set small BetaY= " & Math.Round(BETAY(j), 3) & vbCrLf
                    End If
                    tempECHO(j) = tempECHO(j) & "* Initial BetaT = BetaY however min. code requirements may apply. " & vbCrLf
                Catch ex As Exception
                End Try

            Next
        End Sub

        ''' <summary>
        ''' Expects EL ordered from the top down. It finds the first adjacent pair that brackets the
        ''' elevation and returns the nearer node, with ties going to the upper one. For EL 10, 8, 6
        ''' and elevation 7.2, the pair 8 and 6 gives distances 0.8 and 1.2, so it returns 1.
        ''' Elevations outside the range return -1.
        ''' </summary>
        Public Function Find_iAtEL(ByVal ELtemp As Double) As Integer
            Dim i As Integer

            Dim W1 As Double
            Dim W2 As Double
            Find_iAtEL = -1
            For i = 0 To EL.GetUpperBound(0) - 1
                If ELtemp <= EL(i) And ELtemp >= EL(i + 1) Then
                    W1 = EL(i) - ELtemp
                    W2 = ELtemp - EL(i + 1)
                    If W1 <= W2 Then
                        Find_iAtEL = i
                    Else
                        Find_iAtEL = i + 1
                    End If
                    Exit For
                End If
            Next i

        End Function
        ''' <summary>
        ''' Runs the same search on the results' elevations, scanning Nd pairs, so RES.EL must hold
        ''' at least Nd+1 values.
        ''' </summary>
        Public Function Find_iAtEL(ByRef MyW As WallResults, ByVal ELtemp As Double) As Integer
            Dim i As Integer

            Dim W1 As Double
            Dim W2 As Double
            Find_iAtEL = -1
            For i = 0 To MyW.Nd - 1
                If ELtemp <= MyW.RES.EL(i) And ELtemp >= MyW.RES.EL(i + 1) Then
                    W1 = MyW.RES.EL(i) - ELtemp
                    W2 = ELtemp - MyW.RES.EL(i + 1)
                    If W1 <= W2 Then
                        Find_iAtEL = i
                    Else
                        Find_iAtEL = i + 1
                    End If
                    Exit For
                End If
            Next i

        End Function

    End Class


End Module
