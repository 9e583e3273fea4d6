' Wall elements are partial-length segments tied to a base wall by WallIndex, each with its own
' top and bottom elevations and per-stage activity flags. FromString restores an element from a
' delimited text record, and ResetStages and ResetResultElements size its per-stage and per-node
' arrays. SetElevationsAllElements calls SetElevationsFromBaseWall for each element of one wall,
' copying that wall's node elevations between the element's Top and Bottom. The stage helpers
' combine the base wall's extent with the tops and bottoms of active elements, then switch off
' springs or result nodes outside that extent for stage MyN. The scans treat node elevations as
' descending from index 0.
Partial Module MOD_WallElements
    Partial Public Class WallElement

        ''' <summary>
        ''' Fields are read in the fixed order they were written, with n advancing past each token;
        ''' MyVER decides whether later-added fields are present, so older records still parse.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer)

            ' The first token is read and discarded before Name, and the matching read at the end
            ' discards one more.
            GetTextToCharNew(e, n)
            Name = GetTextToCharNew(e, n)
            WallIndex = GetTextToCharNew(e, n, DIVS, True)
            X = GetTextToCharNew(e, n, DIVS, True)
            Xoff = GetTextToCharNew(e, n, DIVS, True)
            Top = GetTextToCharNew(e, n, DIVS, True)
            Bottom = GetTextToCharNew(e, n, DIVS, True)
            L = GetTextToCharNew(e, n, DIVS, True)
            PositionOption = GetTextToCharNew(e, n, DIVS, True)
            FIX_ROT_bot = GetTextToCharNew(e, n, DIVS, True)
            FIX_ROT_top = GetTextToCharNew(e, n, DIVS, True)
            FIX_TR_bot = GetTextToCharNew(e, n, DIVS, True)
            FIX_TR_top = GetTextToCharNew(e, n)
            ' Records older than 8.183 have no IsSlave field, so nothing is read and the element
            ' defaults to not slave.
            If MyVER >= 8.183 Then
                IsSlave = GetTextToCharNew(e, n)
            Else
                IsSlave = False
            End If
            ' N1 is the upper bound of the per-stage arrays, so N1 = 2 reads three
            ' IsActive/WallProperty pairs, alternating between the two.
            Dim N1 As Integer = CInt(GetTextToCharNew(e, n))
            If N1 >= 0 Then
                ReDim IsActive(N1), WallProperty(N1)
                For i = 0 To N1
                    IsActive(i) = GetTextToCharNew(e, n, DIVS, True)
                    WallProperty(i) = GetTextToCharNew(e, n)
                Next i
            Else
                ' A negative count still allocates one-element arrays, so IsActive and
                ' WallProperty are never left unallocated by this method.
                Try
                    ReDim IsActive(0), WallProperty(0)
                Catch ex As Exception

                End Try

            End If
            UseDifferentWallSections = True
            ' The default True is overwritten only for records from version 11.005 on.
            If MyVER >= 11.005 Then UseDifferentWallSections = GetTextToCharNew(e, n)
            GetTextToCharNew(e, n)
        End Sub
        ''' <summary>
        ''' Preserve keeps the existing stage entries; growing adds default entries at the end, and
        ''' shrinking drops the last ones.
        ''' </summary>
        Public Sub ResetStages(ByRef nST As Integer)
            ReDim Preserve IsActive(nST), WallProperty(nST)
        End Sub
        ''' <summary>
        ''' Every per-node (0..n) and per-stage (0..nST) result array is reallocated, discarding
        ''' earlier results; n is an upper bound, so n = 3 gives four nodes.
        ''' </summary>
        Public Sub ResetResultElements(ByRef n As Integer, nST As Integer)
            ReDim EL(n)

            ReDim P(n, nST), MI(n, nST), MJ(n, nST), VI(n, nST), VJ(n, nST), dx(n, nST)
            ReDim MultL(n, nST), MultR(n, nST), VultL(n, nST), VultR(n, nST)
            ReDim StressCheck(n, nST), StressCheckM(n, nST), StressCheckV(n, nST)
            ReDim ServiceStressesExistB(nST)

            ReDim HoopI(n, nST), HoopJ(n, nST)
            ReDim HoopMax(nST), HoopMin(nST), HoopSigmaMAX(nST), HoopSigmaMIN(nST)
            ReDim FS_HoopBuck(nST), HasFS_Buckling_Hoop(nST)


            ReDim MenvP(n), MenvN(n), VIenvP(n), VJenvP(n), VIenvN(n), VJenvN(n), MmaxST(nST), MminST(nST)
            ReDim MenvPglobal(n), MenvNglobal(n), VIenvGlobalP(n), VJenvGlobalP(n), VIenvGlobalN(n), VJenvGlobalN(n)
            ReDim STRmaxMST(nST), STRmaxVST(nST), STRmaxST(nST)

            ReDim FIC(n, nST), FIS(n, nST), FICmaxST(nST), FISmaxST(nST)
            ReDim PmaxST(nST), PminST(nST)
            ReDim Crack_Checked(nST), Crack_Width(nST), Crack_IsTop(nST), Crack_Good(nST)

            ReDim Shear_ReinforcementIsChecked(nST), Shear_MaxSpaceV(nST), Shear_MinSpaceV(nST), Shear_MeetsSpacing(nST), Shear_MeetsMinSize(nST), Shear_MinSize(nST), Shear_MinShearAreaCode(nST), Shear_ShearAreaProvided(nST), Shear_MeetsMinArea(nST)


            ReDim LagMcap(nST), LagVcap(nST), LagFSm(nST), LagFSv(nST), LagM(nST), LagV(nST), LagP(nST), LagPressure(nST), LagSpan(nST)

        End Sub
        ''' <summary>
        ''' Only elements whose WallIndex equals Windex are updated, each from its wall's staged
        ''' results; an exception on one element is caught and the loop goes on to the next.
        ''' </summary>
        Public Sub SetElevationsAllElements(ByRef DS As DesignSection, ByRef Windex As Integer)
            Dim STi As Integer = DS.GetNumberOfStages()
            Dim nSTBASE As Integer = DS.WallElements.Count - 1


            For iWE As Integer = 0 To DS.WallElements.Count - 1
                Try
                    If DS.WallElements(iWE).WallIndex = Windex Then

                        DS.WallElements(iWE).SetElevationsFromBaseWall(DS.Staging(DS.WallElements(iWE).WallIndex).Wres, STi)

                    End If
                Catch ex As Exception

                End Try
            Next

        End Sub
        ''' <summary>
        ''' Takes the base-wall nodes between the element's Top and Bottom and caps them with the
        ''' exact Top and Bottom values.
        ''' </summary>
        Public Sub SetElevationsFromBaseWall(ByRef MyW As WallResults, ByRef nST As Integer)
            Dim i, iTOP, iBOT, NE As Integer

            NE = MyW.RES.EL.GetUpperBound(0)
            iTOP = Find_iAtEL(MyW, Top)
            iBOT = Find_iAtEL(MyW, Bottom)
            ' Example: iTOP = 1 and iBOT = 4 give NE = 3 and EL = {Top, RES.EL(2), RES.EL(3),
            ' Bottom}.
            NE = iBOT - iTOP
            ' This must run before EL is filled, because it reallocates EL to NE + 1 entries.
            Call ResetResultElements(NE, nST)

            EL(0) = Top
            For i = 1 To NE - 1
                EL(i) = MyW.RES.EL(iTOP + i)
            Next i
            EL(NE) = Bottom
        End Sub
        ''' <summary>
        ''' Returns True only when the element belongs to wall Windex and is active in at least one
        ''' stage.
        ''' </summary>
        Public Function IsUsed(ByRef Windex As Integer) As Boolean
            Dim i As Integer
            Dim UsedB As Boolean = False
            If WallIndex = Windex Then
                For i = 0 To IsActive.GetUpperBound(0)
                    If IsActive(i) Then
                        UsedB = True
                        Exit For
                    End If
                Next i


            End If
            Return UsedB
        End Function
        Public Function WallElementsTopEL(ByRef MyW As WallInstance, ByRef WEL As List(Of WallElement), ByRef Windex As Integer) As Double
            Dim i As Integer
            ' Starting from the wall's own top means the result is never below it; used elements
            ' can only raise it.
            Dim Top As Double = MyW.Top
            If WEL.Count > 0 Then
                For i = 0 To WEL.Count - 1


                    If WEL(i).IsUsed(Windex) Then
                        Top = Math.Max(Top, WEL(i).Top)
                    End If
                Next i
            End If

            Return Top
        End Function
        Public Function WallElementsBotEL(ByRef MyW As WallInstance, ByRef WEL As List(Of WallElement), ByRef Windex As Integer) As Double
            Dim i As Integer
            Dim Bottom As Double = MyW.Top - MyW.L
            ' For an inclined wall the vertical drop is L times the cosine of BetaWall in degrees,
            ' so L = 10 and BetaWall = 60 put the bottom 5 below Top.
            If MyW.WallIsInclined Then Bottom = MyW.Top - MyW.L * Math.Cos(MyW.BetaWall * Math.PI / 180.0)

            If WEL.Count > 0 Then
                For i = 0 To WEL.Count - 1


                    If WEL(i).IsUsed(Windex) Then
                        Bottom = Math.Min(Bottom, WEL(i).Bottom)
                    End If
                Next i
            End If

            Return Bottom
        End Function
        Public Function WallElementTopCurrentStage(ByRef MyN As Integer, ByRef ST As StageHolder, ByRef WEL As List(Of WallElement), ByRef Windex As Integer) As Double
            Dim w, k As Integer
            ' -1.0E+10 acts as a low sentinel, so the highest active element decides when no wall
            ' is active in stage MyN.
            Dim Top As Double = -1.0E+10
            Dim AnySET As Boolean = False
            If ST.S(MyN).AnyWallIsActive Then Top = ST.MyWall.Top
            For k = 0 To WEL.Count - 1
                If WEL(k).WallIndex = Windex Then
                    If WEL(k).IsActive(MyN) Then
                        Top = Math.Max(Top, WEL(k).Top)
                        AnySET = True
                    End If
                End If
            Next k
            ' With no element of this wall active in stage MyN, the wall top is returned whether
            ' or not the wall itself is active.
            If Not AnySET Then Top = ST.MyWall.Top
            Return Top
        End Function
        Public Function WallElementBottomCurrentStage(ByRef MyN As Integer, ByRef ST As StageHolder, ByRef WEL As List(Of WallElement), ByRef Windex As Integer) As Double
            Dim w, k As Integer
            Dim Bottom As Double = 1.0E+10
            Dim AnySET As Boolean = False
            ' Unlike WallElementsBotEL, the base here is Top - L with no inclination correction.
            If ST.S(MyN).BaseWallIsActive Then Bottom = ST.MyWall.Top - ST.MyWall.L

            For k = 0 To WEL.Count - 1
                If WEL(k).WallIndex = Windex Then
                    If WEL(k).IsActive(MyN) Then
                        Bottom = Math.Min(Bottom, WEL(k).Bottom)
                        AnySET = True
                    End If
                End If
            Next k

            If Not AnySET Then Bottom = ST.MyWall.Top - ST.MyWall.L

            Return Bottom
        End Function
        Public Sub DeactivateWallSpringsAboveCurrentWallTop(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef WEL As List(Of WallElement), ByRef Windex As Integer, ByRef Winst As WallInstance, ByRef ST As StageHolder)
            Dim i As Integer
            ' Nodes above this stage top lose all four springs, and a node exactly at it keeps
            ' only its J-side springs, SpLJ and SpRJ.
            Dim TopWE As Double = Me.WallElementTopCurrentStage(MyN, ST, WEL, Windex)

            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                If MyW.RES.EL(i) > TopWE Then
                    MyW.SpLI(i).IsActive(MyN) = False
                    MyW.SpLJ(i).IsActive(MyN) = False
                    MyW.SpRI(i).IsActive(MyN) = False
                    MyW.SpRJ(i).IsActive(MyN) = False
                ElseIf MyW.RES.EL(i) = TopWE Then
                    MyW.SpLI(i).IsActive(MyN) = False
                    MyW.SpRI(i).IsActive(MyN) = False
                End If
                ' The scan ends after the first node below Winst.Top has been handled, so nodes
                ' lower than that are left unchanged.
                If MyW.RES.EL(i) < Winst.Top Then Exit For
            Next i

        End Sub
        ''' <summary>
        ''' The caller's EL array is modified in place: each used element top, then WallTop, is
        ''' added only if it lies below EL(0) and is not already present.
        ''' </summary>
        Public Function InsertWallElementTopPointsToWall(ByRef WEL As List(Of WallElement), ByRef EL() As Double, ByRef Windex As Integer, ByRef WallTop As Double)
            Dim i, j As Integer

            For i = 0 To WEL.Count - 1
                If WEL(i).IsUsed(Windex) Then
                    If WEL(i).Top < EL(0) Then
                        For j = 1 To EL.GetUpperBound(0)
                            If WEL(i).Top = EL(j) Then
                                Exit For
                            ElseIf WEL(i).Top < EL(j - 1) And WEL(i).Top > EL(j) Then
                                Call Array_InsertPoint(EL, WEL(i).Top, j)
                                Exit For
                            End If
                        Next j
                    End If
                End If
            Next i

            ' WallTop follows the element tops under the same rule, so it is checked against any
            ' points they added.
            If WallTop < EL(0) Then
                For j = 1 To EL.GetUpperBound(0)
                    If WallTop = EL(j) Then
                        Exit For
                    ElseIf WallTop < EL(j - 1) And WallTop > EL(j) Then
                        Call Array_InsertPoint(EL, WallTop, j)
                        Exit For
                    End If
                Next j
            End If

        End Function
        ''' <summary>
        ''' Flags nodes of stage MyN outside the base wall's span from Top down to Top - L with
        ''' DoNotUseBaseWall; nodes inside the span are left as they are.
        ''' </summary>
        Public Sub DeactivateBaseWallSTRaboveCurrentWallTop(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef WEL As List(Of WallElement), ByRef Windex As Integer)
            Dim i, j As Integer

            Dim Top As Double = MyW.RES.Top
            Dim Bot As Double = MyW.RES.Top - MyW.RES.L

            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                If MyW.RES.EL(i) > Top Then
                    MyW.RES.DoNotUseBaseWall(i, MyN) = True
                End If
                If MyW.RES.EL(i) < MyW.RES.Top Then Exit For
            Next i
            ' make sure that Bottom is not included unintentially.
            For i = MyW.RES.EL.GetUpperBound(0) To 0 Step -1
                ' Walks up from the lowest node and stops at the first one at or above Bot, so a
                ' node exactly at Bot stays in use.
                If MyW.RES.EL(i) >= Bot Then Exit For
                MyW.RES.DoNotUseBaseWall(i, MyN) = True
            Next i

        End Sub

    End Class

End Module
