' Post-processes support forces for each construction stage and computes a wall moment.
' Place_SupportReactions_FINAL sets each support's stage force Fx from its start and end forces
' FxST and FxEND, adds thermal load for some types, and zeroes all three for stages where the
' support is inactive. RedistributeSharedReactions averages totals in FXTOTAL among supports
' linked through SharedSupportIndex. It reads only the original totals, so the result does not
' depend on visit order. Mtop_about_i_WallResults adds the moments of distributed and point loads
' on the wall segments above a level to a starting moment.
Imports System.Math
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_Supports
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Stages run from 0 to nST inclusive, so the per-stage arrays need nST+1 entries. Any
    ''' exception is caught and ignored: stages already processed keep their new values and later
    ''' ones keep their old values.
    ''' </summary>
    Public Sub Place_SupportReactions_FINAL(ByRef MySP As List(Of Support), nST As Integer)

        If MySP.Count = 0 Then Exit Sub
        Try
            For jStage As Integer = 0 To nST
                For i As Integer = 0 To MySP.Count - 1
                    If MySP(i).IsActive(jStage) Then
                        If MySP(i).WallIndex >= 0 Then
                            ' Fx starts as FxST. The two angle tests below assign that same value,
                            ' so the angle does not change the result here.
                            MySP(i).Fx(jStage) = MySP(i).FxST(jStage)
                            If MySP(i).Angle > -90 And MySP(i).Angle < 90 Then
                                MySP(i).Fx(jStage) = MySP(i).FxST(jStage)
                            End If

                            If MySP(i).Angle < -90 Or MySP(i).Angle > 90 Then
                                MySP(i).Fx(jStage) = MySP(i).FxST(jStage)
                            End If
                            ' Type 2 gets its thermal load before FxEND is combined in, while Type
                            ' 1 gets it after the combination below.
                            If MySP(i).Type = 2 Then
                                MySP(i).Fx(jStage) += MySP(i).Pthermal(jStage)
                            End If
                            If MySP(i).Type = 1 Or MySP(i).Type = 3 Then
                                If (MySP(i).WallIndexEnd < 0 And MySP(i).Angle = 0) Then
                                    'neizmenno
                                Else
                                    'neizmenno
                                End If
                            End If

                            ' FxEND is combined with Fx only when the end wall index is at or past
                            ' the start wall index; otherwise Fx keeps FxST, plus thermal load for
                            ' Type 2.
                            If MySP(i).WallIndexEnd >= MySP(i).WallIndex Then


                                ' Non-zero types pick between Fx and FxEND or its negation by sign
                                ' case. Examples: Fx=-5 and FxEND=3 gives Min(-5,-3)=-5; Fx=0 and
                                ' FxEND=4 gives -4; Fx=2 and FxEND=-3 falls to the last case and
                                ' gives Max(2,3)=3.
                                If MySP(i).Type <> 0 Then
                                    If MySP(i).Fx(jStage) < 0 And -MySP(i).FxEND(jStage) < 0 Then
                                        MySP(i).Fx(jStage) = Min(MySP(i).Fx(jStage), -MySP(i).FxEND(jStage))
                                    ElseIf MySP(i).Fx(jStage) = 0 And MySP(i).FxEND(jStage) > 0 Then
                                        MySP(i).Fx(jStage) = Min(MySP(i).Fx(jStage), -MySP(i).FxEND(jStage))
                                    ElseIf MySP(i).Fx(jStage) = 0 And MySP(i).FxEND(jStage) < 0 Then
                                        MySP(i).Fx(jStage) = Min(MySP(i).Fx(jStage), MySP(i).FxEND(jStage))
                                    ElseIf MySP(i).Fx(jStage) < 0 And MySP(i).FxEND(jStage) < 0 Then
                                        MySP(i).Fx(jStage) = Min(MySP(i).Fx(jStage), MySP(i).FxEND(jStage))
                                    ElseIf MySP(i).Fx(jStage) < 0 And MySP(i).FxEND(jStage) = 0 Then
                                        MySP(i).Fx(jStage) = Min(MySP(i).Fx(jStage), MySP(i).FxEND(jStage))
                                    Else
                                        MySP(i).Fx(jStage) = Max(MySP(i).Fx(jStage), -MySP(i).FxEND(jStage))
                                    End If
                                    If MySP(i).Type = 1 Then
                                        MySP(i).Fx(jStage) += MySP(i).Pthermal(jStage)
                                    End If
                                Else
                                    ' Type 0 takes the larger of the negated Fx and FxEND. For
                                    ' example, Fx=5 and FxEND=2 gives Max(-5,2)=2.
                                    If MySP(i).Type = 0 Then
                                        MySP(i).Fx(jStage) = Max(-MySP(i).Fx(jStage), MySP(i).FxEND(jStage))
                                    Else
                                        MySP(i).Fx(jStage) = Max(MySP(i).Fx(jStage), MySP(i).FxEND(jStage))
                                    End If
                                End If

                            End If

                        ElseIf MySP(i).WallIndex = 1 And MySP(i).WallIndexEnd < 0 Then

                            MySP(i).Fx(jStage) = -MySP(i).FxST(jStage)
                            If MySP(i).Angle > -90 And MySP(i).Angle < 90 Then
                                MySP(i).Fx(jStage) = MySP(i).FxST(jStage)
                            End If

                            If MySP(i).Angle < -90 Or MySP(i).Angle > 90 Then
                                MySP(i).Fx(jStage) = MySP(i).FxST(jStage)
                            End If
                            If MySP(i).WallIndexEnd = 0 Then
                                MySP(i).Fx(jStage) = Abs(Max(MySP(i).Fx(jStage), -MySP(i).FxEND(jStage)))
                            End If
                            If MySP(i).Type = 1 Or MySP(i).Type = 3 Then
                                If (MySP(i).WallIndexEnd < 0 And MySP(i).Angle = 0) Then
                                    'neizmenno
                                Else
                                    'neizmenno
                                End If
                            End If

                            If MySP(i).Type = 2 Then
                                MySP(i).Fx(jStage) += MySP(i).Pthermal(jStage)
                            End If

                        End If

                    Else
                        ' Inactive supports carry no force in that stage, so the start, end and
                        ' final values are all cleared.
                        MySP(i).Fx(jStage) = 0
                        MySP(i).FxST(jStage) = 0
                        MySP(i).FxEND(jStage) = 0
                    End If
                Next
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' N_SP maps each position to a support index in MySP, and negative entries mean no support.
    ''' FXTOTAL is indexed by the same positions and is overwritten in place.
    ''' </summary>
    Public Sub RedistributeSharedReactions(ByRef N_SP() As Integer, ByRef MySP As List(Of Support), ByRef FXTOTAL() As Double)

        Dim Mypr As Integer = N_SP.GetUpperBound(0)

        ' A single position has nothing to share with. The check below also exits early when no
        ' listed support has ShareReactionload set.
        If Mypr = 0 Then Exit Sub
        Dim test As Boolean = True
        For i As Integer = 0 To Mypr

            If N_SP(i) >= 0 Then
                If MySP(N_SP(i)).ShareReactionload Then test = False

            End If
        Next
        If test Then Exit Sub


        Dim MyList As List(Of Integer)

        MyList = New List(Of Integer)

        ' Sums go into a copy so that every position reads the original totals; averaging in place
        ' would let an already averaged value feed later positions.
        Dim FXTOTAL_Copy() As Double
        Call Array_Copy(FXTOTAL, FXTOTAL_Copy, -1)

        ' counter(i) counts how many totals are summed for position i, starting with its own.
        Dim counter() As Integer = New Integer(Mypr) {}
        Dim i0 As Integer

        For i As Integer = 0 To Mypr
            MyList.Add(N_SP(i))
            counter(i) = 1


        Next

        For i As Integer = 0 To Mypr

            i0 = N_SP(i)
            If i0 >= 0 Then
                ' A sharing support adds the total of the position that holds its partner.
                ' SharedSupportIndex is compared with the support indices taken from N_SP, not
                ' with positions.
                If MySP(i0).ShareReactionload And MySP(i0).SharedSupportIndex >= 0 And MySP(i0).SharedSupportIndex <> i0 Then
                    If MyList.Contains(MySP(i0).SharedSupportIndex) Then
                        Dim index As Integer
                        For j As Integer = 0 To MyList.Count - 1
                            If MyList(j) = MySP(i0).SharedSupportIndex And j <> i Then
                                index = j : Exit For
                            End If
                        Next

                        counter(i) += 1
                        FXTOTAL_Copy(i) += FXTOTAL(index)

                    End If
                Else
                    ' A support that fails the test above collects the totals of every other
                    ' listed support that names it as partner. Example: positions 0 and 1 hold
                    ' supports 4 and 7, support 4 shares with 7, and FXTOTAL={10,20}. Both
                    ' positions get counter 2 and sum 30, so both become 15.
                    For jj As Integer = 0 To Mypr
                        If jj <> i And N_SP(jj) >= 0 Then
                            If MySP(N_SP(jj)).ShareReactionload And MySP(N_SP(jj)).SharedSupportIndex = i0 And MySP(N_SP(jj)).SharedSupportIndex >= 0 Then
                                counter(i) += 1
                                FXTOTAL_Copy(i) += FXTOTAL(jj)

                            End If
                        End If
                    Next
                End If
            End If
        Next
        For i As Integer = 0 To Mypr
            ' Positions with no partner keep their total unchanged.
            If counter(i) > 1 Then FXTOTAL(i) = FXTOTAL_Copy(i) / counter(i)

        Next

    End Sub

    ''' <summary>
    ''' Returns Mtop plus the moment about level iSP of the loads on each segment from level i0 to
    ''' iSP, using column MyN of WJ, WI and QL. If i0 &gt;= iSP the loop does not run and Mtop is
    ''' returned as given.
    ''' </summary>
    Public Function Mtop_about_i_WallResults(ByVal iSP As Integer, ByVal i0 As Integer, ByRef MyW As WallResults, ByVal Mtop As Double, ByVal DR_Side As Integer, ByRef MyWi As WallInstance, ByRef MyN As Integer) As Double
        Dim i As Integer
        Dim FRONT As Integer
        Dim Mpart As Double
        Dim x1 As Double
        Dim x2 As Double
        Dim iend As Integer
        Dim ELup As Double
        Dim ELdown As Double
        Dim Mypr As Integer = MyW.RES.EL.GetUpperBound(0)

        Mtop_about_i_WallResults = Mtop
        If MyWi.WallIsInclined Then
            ' For an inclined wall, elevation differences are multiplied by the reciprocal of
            ' ReturnWallInclinedCosSine, and both lever arms and segment lengths are scaled the
            ' same way.
            Dim SIN1 As Double = 1 / ReturnWallInclinedCosSine(MyWi)


            For i = i0 To iSP - 1
                ELup = (MyW.RES.EL(i) - MyW.RES.EL(iSP)) * SIN1
                ELdown = (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * SIN1

                x2 = ELdown


                ' The segment load varies linearly from WJ(i) at level i to WI(i+1) at level i+1.
                ' It splits into a rectangle of WJ acting x2/2 below level i and a triangle of the
                ' difference acting 2*x2/3 below it, each with its arm measured to level iSP.
                ' Example: EL(i)=10, EL(i+1)=8, EL(iSP)=6, WJ=3 and WI=5 give 2*3*3=18 plus
                ' 0.5*2*2*(4-4/3)=5.33.
                Mpart = x2 * MyW.WJ(i, MyN) * (ELup - x2 / 2) + 1 / 2 * (MyW.WI(i + 1, MyN) - MyW.WJ(i, MyN)) * x2 * (ELup - 2 * x2 / 3)
                '01.08.2017

                Mtop_about_i_WallResults = Mtop_about_i_WallResults + Mpart
                ' The point load QL at level i acts with the full arm ELup.
                Mtop_about_i_WallResults += MyW.QL(i, MyN) * ELup


            Next


        Else

            For i = i0 To iSP - 1

                ELup = MyW.RES.EL(i) - MyW.RES.EL(iSP)
                ELdown = MyW.RES.EL(i) - MyW.RES.EL(i + 1)

                x2 = ELdown


                ' This is the same rectangle-plus-triangle moment as in the inclined case, using
                ' unscaled elevation differences.
                Mpart = x2 * MyW.WJ(i, MyN) * (ELup - x2 / 2) + 1 / 2 * (MyW.WI(i + 1, MyN) - MyW.WJ(i, MyN)) * x2 * (ELup - 2 * x2 / 3)
                '01.08.2017

                Mtop_about_i_WallResults = Mtop_about_i_WallResults + Mpart
                Mtop_about_i_WallResults += MyW.QL(i, MyN) * ELup


            Next

        End If

    End Function

End Module
