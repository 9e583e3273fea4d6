' Derives per-segment unbraced lengths and effective-length factors for one wall at one stage, and
' fills each node's moment capacity and stress ratio for a corrugated sheet wall.
' WallUnbracedLengths gathers critical elevations (wall top, active supports attached to the wall,
' excavation level, wall bottom) in the parallel arrays HZ, NL and ISP. It sorts them top-down and
' drops coincident points. It then writes every ByRef output array with one entry per remaining
' point, each entry describing the segment down to the next point, and appends explanatory echo
' text to tempECHO. CorrugatedSheet_Mcapacity works on its own, on the node results of a
' WallBeamResults for stage MyN.
Partial Module MOD_Walls

    ''' <summary>
    ''' Outputs are indexed by critical point from the top down; entry i covers the segment from
    ''' point i to point i+1, and the last entry describes the bottom point. LbBasic applies to
    ''' segments above the excavation and LbSubgrade to those below it. Every output array, tempECHO
    ''' included, is re-dimensioned without Preserve, so incoming contents are discarded.
    ''' </summary>
    Public Sub WallUnbracedLengths(
                           ByVal MyN As Integer,
                           ByRef MyW As MOD_WallResults.WallResults,
                           ByRef MyST As MOD_StageClass.Stage,
                           ByRef MySP As List(Of MOD_Supports.Support),
                           ByRef LuX As Double(),
                           ByRef Lb As Double(),
                           ByRef LuY As Double(),
                           ByRef LbBasic As Double,
                           ByRef LbSubgrade As Double,
                           ByRef Windex As Integer,
                           ByRef ELVX As Double(),
                           ByRef POS As Double(),
                           ByRef TYPE As Integer(),
                           ByRef BCODE As String(),
                           ByRef BETAX As Double(),
                           ByRef BETAY As Double(),
                           ByRef BETAT As Double(),
                           ByRef tempECHO As String(),
                           ByRef MyWsec As Wall,
                           ByRef MyI As MODprojectInfo.ProjectInformation)


        ' These three arrays are kept in step by every ReDim Preserve, insert, swap and remove. HZ
        ' holds the elevation, NL the point code (support list index, -1 for the excavation level,
        ' or a SupportLocationCodeEnum value) and ISP the node index for that elevation.
        Dim NL() As Integer
        Dim ISP() As Integer
        Dim HZ() As Double
        ' Excavation elevation; if the surface lookup below throws, it keeps its initial value.
        Dim yIns As Double

        ' Upper bound of the three arrays; -1 means they are still empty.
        Dim LastIndex As Integer = -1

        MyW.Nd()

        Dim xN As Integer
        Dim p As Integer, i As Integer, ii As Integer
        Dim NotOK As Boolean


        ' Extra length below the excavation. The middle-segment BETAX adjustment requires it to be
        ' positive; with 0 the top-segment formula reduces to plain 2.
        Dim dMx As Double = 0


        Dim Comment1 As String = ""

        Select Case MyWsec.WallType
            Case WallTypeEnum.DiaphragmWall _
                , WallTypeEnum.Pile_H_and_Lagging _
                , WallTypeEnum.Pile_C_and_Lagging _
                , WallTypeEnum.SheetPile

                If MyWsec.UseReinforcement = False Then
                    ' Example: W = 0.6 and LxUnbraced_Subgrade = 2 give dMx = 1.2.
                    dMx = MyWsec.W * MyWsec.LxUnbraced_Subgrade
                End If
            ' For this type the extra length is applied regardless of UseReinforcement.
            Case WallTypeEnum.Pile_WequivSheet
                dMx = MyWsec.W * MyWsec.LxUnbraced_Subgrade
        End Select

        If dMx > 0 Then
            ' Header text that is reused in the echo of whichever segment gets the dMx adjustment.
            Comment1 = "* Additional unbraced length below excavation considered by user option as: " & vbCrLf
            Comment1 = Comment1 & "*      LxUnbracedAdditional= " & CStr(MyWsec.LxUnbraced_Subgrade) & " x Wall Width = " _
                & CStr(MyWsec.LxUnbraced_Subgrade) & " x " & CStr(Math.Round(MyWsec.W, 3)) & "=  " & CStr(Math.Round(dMx, 5)) & " " & myI.UnitL & vbCrLf

        End If
        'First make vectors of all critical elevations on the wall
        Try
            ' The top of the wall is recorded first, with node index 0.
            LastIndex = LastIndex + 1
            ReDim Preserve ISP(LastIndex), NL(LastIndex), HZ(LastIndex)
            HZ(LastIndex) = MyW.RES.Top
            NL(LastIndex) = SupportLocationCodeEnum.TopOfWall
            ISP(LastIndex) = 0
        Catch ex As Exception

        End Try

        Try
            For xN = 0 To MySP.Count - 1

                ' Only supports active in stage MyN and connected to this wall at either end
                ' become points; NL stores the support's list index xN.
                If MySP(xN).IsActive(MyN) Then
                    If MySP(xN).WallIndex = Windex Or MySP(xN).WallIndexEnd = Windex Then
                        LastIndex = LastIndex + 1
                        ReDim Preserve ISP(LastIndex), NL(LastIndex), HZ(LastIndex)
                        ISP(LastIndex) = Find_iAtEL(MyW, MySP(xN).Z)
                        NL(LastIndex) = xN
                        HZ(LastIndex) = MySP(xN).Z
                    End If
                End If
            Next xN
        Catch ex As Exception

        End Try


        Try
            ' The excavation level is the lower of the last left-surface point and the first
            ' right-surface point; for example, 10.0 and 8.5 give 8.5. It is recorded only when it
            ' lies strictly between the wall top and Top - L.
            Dim NumL As Integer = MyST.SurfaceL.GetUpperBound(0)
            yIns = Math.Min(MyST.SurfaceL(NumL).Y, MyST.SurfaceR(0).Y)
            If yIns < MyW.RES.Top And yIns > MyW.RES.Top - MyW.RES.L Then
                LastIndex = LastIndex + 1
                ReDim Preserve HZ(LastIndex), NL(LastIndex), ISP(LastIndex)
                HZ(LastIndex) = yIns
                NL(LastIndex) = -1
                ISP(LastIndex) = Find_iAtEL(MyW, yIns)

            End If
        Catch ex As Exception

        End Try


        Try
            LastIndex = LastIndex + 1
            ReDim Preserve HZ(LastIndex), NL(LastIndex), ISP(LastIndex)
            ' The bottom point takes the last result elevation and node index Nd.
            HZ(LastIndex) = MyW.RES.EL(MyW.RES.EL.GetUpperBound(0))
            NL(LastIndex) = SupportLocationCodeEnum.BottomOfWall
            ISP(LastIndex) = MyW.Nd
        Catch ex As Exception

        End Try
        ' Fallback that guarantees two points. If nothing was recorded, the top and Top - L are
        ' built from scratch; if only the top exists, Top - L is added when it lies lower.
        If LastIndex < 1 Then


            If LastIndex < 0 Then
                'Error in this case
                LastIndex = 1
                ReDim Preserve ISP(LastIndex), NL(LastIndex), HZ(LastIndex)
                LastIndex = 0
                HZ(LastIndex) = MyW.RES.Top
                NL(LastIndex) = SupportLocationCodeEnum.TopOfWall
                ISP(LastIndex) = 0
                LastIndex = 1
                HZ(LastIndex) = MyW.RES.Top - MyW.RES.L
                NL(LastIndex) = SupportLocationCodeEnum.BottomOfWall
                ISP(LastIndex) = MyW.Nd
            End If

            If LastIndex = 0 Then
                If HZ(0) > MyW.RES.Top - MyW.RES.L Then
                    LastIndex = 1
                    ReDim Preserve ISP(LastIndex), NL(LastIndex), HZ(LastIndex)


                    HZ(LastIndex) = MyW.RES.Top - MyW.RES.L
                    NL(LastIndex) = SupportLocationCodeEnum.BottomOfWall
                    ISP(LastIndex) = MyW.Nd
                End If
            End If

        End If

        ' When the results start above RES.Top, a new first point at EL(0) with node 0 is
        ' inserted. The original top-of-wall entry, now at a later index, then gets the node index
        ' found at RES.Top.
        If MyW.RES.Top < MyW.RES.EL(0) Then
            LastIndex = LastIndex + 1
            Array_InsertPoint(ISP, 0, 0)
            Array_InsertPoint(NL, SupportLocationCodeEnum.TopOfWall, 0)
            Array_InsertPoint(HZ, MyW.RES.EL(0), 0)
            p = Find_iAtEL(MyW, MyW.RES.Top)

            For xN = 1 To ISP.GetUpperBound(0)
                If NL(xN) = SupportLocationCodeEnum.TopOfWall Then
                    ISP(xN) = p
                    Exit For
                End If
            Next xN


        End If
        ' Exchange sort into descending elevation that moves all three arrays together; for
        ' example, HZ 10, 4, 7, 0 becomes 10, 7, 4, 0.
        For p = 0 To LastIndex - 1


            For ii = p + 1 To LastIndex
                If HZ(p) < HZ(ii) Then
                    SwapValues(ISP(p), ISP(ii))
                    SwapValues(NL(p), NL(ii))
                    SwapValues(HZ(p), HZ(ii))
                End If
            Next ii

        Next p


LB548BOTTOM:
        ' For each pair of points at the same elevation, one is removed: the one with the larger
        ' NL is kept, and the earlier one on a tie. The scan then restarts, because indices shift;
        ' for example, a support at the excavation level survives and the -1 entry is dropped.
        ' This runs only while at least three points remain.
        Do While LastIndex > 1

            NotOK = False
            For p = 0 To LastIndex - 1


                For ii = p + 1 To LastIndex
                    If HZ(ii) = HZ(p) Then
                        If NL(p) < NL(ii) Then
                            i = p
                        Else
                            i = ii
                        End If
                        Try
                            Array_RemoveItem(ISP, i)
                        Catch ex As Exception

                        End Try
                        Try
                            Array_RemoveItem(NL, i)
                        Catch ex As Exception

                        End Try
                        Try
                            Array_RemoveItem(HZ, i)
                        Catch ex As Exception

                        End Try

                        ' The bound is re-read from HZ because the removal shrank the arrays.
                        LastIndex = HZ.GetUpperBound(0)
                        GoTo LB548BOTTOM
                    End If
                Next ii

            Next p


            Exit Do

        Loop


        ReDim LuX(LastIndex)
        ReDim LuY(LastIndex)
        ReDim Lb(LastIndex)
        ReDim POS(LastIndex)
        ReDim TYPE(LastIndex)
        ReDim ELVX(LastIndex)
        ReDim BCODE(LastIndex)

        ReDim BETAX(LastIndex)
        ReDim BETAY(LastIndex)
        ReDim BETAT(LastIndex)
        ReDim tempECHO(LastIndex)

        ' POS is measured down from the higher of RES.Top and EL(0), which matches the extra point
        ' inserted above when the results start higher.
        Dim T As Double = MyW.RES.Top
        Try
            If MyW.RES.EL(0) > T Then T = MyW.RES.EL(0)
        Catch ex As Exception

        End Try
        For i = 0 To LastIndex

            ELVX(i) = HZ(i)
            POS(i) = T - HZ(i)
            TYPE(i) = NL(i)
        Next i
        ' Segment length to the next point, which the sort keeps non-negative. BETAX defaults to 1
        ' before the special cases below.
        For i = 0 To LastIndex - 1
            LuX(i) = Math.Abs(HZ(i) - HZ(i + 1))

            BETAX(i) = 1.0#

        Next i
        ' The bottom point has no segment below it.
        LuX(LastIndex) = 0

        ' With only two points, both entries get one length, chosen by whether the top point lies
        ' above the excavation; this replaces the measured LuX.
        If LastIndex = 1 Then
            i = 0
            If HZ(i) > yIns Then
                LuX(i) = LbBasic
                LuY(i) = LbBasic
                Lb(i) = LbBasic
                BCODE(i) = "SUPP"
            Else
                LuX(i) = LbSubgrade
                LuY(i) = LbSubgrade
                Lb(i) = LbSubgrade
                BCODE(i) = "SUPP"
            End If
            LuX(1) = LuX(0)
            LuY(1) = LuY(0)
            Lb(1) = Lb(0)
            BCODE(1) = "SUPP"

        End If
        Dim Lsp As Double
        If LastIndex > 1 Then
            For i = 0 To LastIndex - 1

                ' A segment counts as above the excavation only if its top is strictly above yIns
                ' and its bottom is at or above it. A segment straddling the excavation takes
                ' LbSubgrade.
                If HZ(i) > yIns And HZ(i + 1) >= yIns Then
                    LuY(i) = LbBasic
                    Lb(i) = LbBasic
                Else
                    LuY(i) = LbSubgrade
                    Lb(i) = LbSubgrade
                End If
                BCODE(i) = "SUPP"
            Next i


            i = LastIndex
            BCODE(i) = "SUPP"
            ' Remaining length from the last point down to Top - L.
            LuX(i) = HZ(LastIndex) - (MyW.RES.Top - MyW.RES.L)
            If HZ(i) > yIns Then
                LuY(i) = LbBasic
                Lb(i) = LbBasic
            Else
                LuY(i) = LbSubgrade
                Lb(i) = LbSubgrade
            End If

            i = 0
            ' A first segment that starts at the top of the wall is a free cantilever with BETAX =
            ' 2. When it reaches straight to the excavation, BETAX = 2 x (LuX + dMx) / LuX; for
            ' example, LuX = 4 and dMx = 1.2 give 2 x 5.2 / 4 = 2.6.
            If NL(i) = SupportLocationCodeEnum.TopOfWall Then
                BCODE(i) = "FREE"
                BETAX(i) = 2.0#

                Try
                    If NL.GetUpperBound(0) > 0 Then
                        If NL(i + 1) = -1 And LuX(i) <> 0# Then
                            BETAX(i) = 2.0# * (LuX(i) + dMx) / LuX(i)
                            tempECHO(i) = tempECHO(i) & Comment1
                            tempECHO(i) = tempECHO(i) & "* From top of wall to excavation with cantilever portion with BetaX= 2 x (Lux+ LxBelowExcavation)/Lux= " & vbCrLf
                            tempECHO(i) = tempECHO(i) & "* BetaX= 2 x (" & CStr(Math.Round(LuX(i), 3)) & " + " & CStr(Math.Round(dMx, 3)) & ")/" & CStr(Math.Round(LuX(i), 3)) & " = " & CStr(Math.Round(BETAX(i), 3)) & vbCrLf
                        Else
                            tempECHO(i) = tempECHO(i) & "* From top of wall to next support cantilever portion with BetaX= 2" & vbCrLf
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure in this check falls back to the plain cantilever echo, leaving
                    ' BETAX at 2.
                    tempECHO(i) = tempECHO(i) & "* From top of wall to next support cantilever portion with BetaX= 2" & vbCrLf
                End Try

            End If

            ' Segments below the excavation get BETAX = LbSubgrade / segment length (e.g. 3 / 1.5
            ' = 2), or 0.005 when the length is zero. A segment from a point with non-negative
            ' code down to the excavation gets BETAX = (LuX + dMx) / LuX; for example, (3 + 1.2) /
            ' 3 = 1.4.
            For i = 1 To LastIndex - 1

                If HZ(i) <= yIns Then
                    Try
                        Lsp = (HZ(i) - HZ(i + 1))
                        If Lsp <> 0 Then
                            BETAX(i) = LbSubgrade / Lsp

                            tempECHO(i) = tempECHO(i) & "* Segment is below excavation grade, BetaX= LbSubgrade/Lsegment = " & CStr(Math.Round(LbSubgrade, 3)) & "/" & CStr(Math.Round(Lsp, 3)) & " = " & BETAX(i) & vbCrLf
                        Else
                            BETAX(i) = 0.005
                            tempECHO(i) = tempECHO(i) & "* actual LuX=0, set small BetaX=" & CStr(Math.Round(BETAX(i), 3)) & vbCrLf
                        End If
                    Catch ex As Exception

                    End Try

                ElseIf NL(i) >= 0 And NL(i + 1) = -1 _
                    And LuX(i) <> 0# And dMx > 0 Then

                    BETAX(i) = (LuX(i) + dMx) / LuX(i)
                    tempECHO(i) = tempECHO(i) & Comment1
                    tempECHO(i) = tempECHO(i) & "* From lowest support to excavation with with BetaX= (Lux+ LxBelowExcavation)/Lux= " & vbCrLf
                    tempECHO(i) = tempECHO(i) & "* BetaX= (" & CStr(Math.Round(LuX(i), 3)) & " + " & CStr(Math.Round(dMx, 3)) & ")/" & CStr(Math.Round(LuX(i), 3)) & " = " & CStr(Math.Round(BETAX(i), 3)) & vbCrLf
                End If

            Next i
            i = LastIndex
            ' The bottom point's LuX is zero, so it gets the small factor instead of a ratio.
            BETAX(i) = 0.005
            tempECHO(i) = tempECHO(i) & "* LuX= 0, set small BetaX=" & CStr(Math.Round(BETAX(i), 3)) & vbCrLf
        End If
        ' For every point, BETAY = LuY / LuX (e.g. 6 / 3 = 2), or 0.005 where LuX is 0, and BETAT
        ' starts equal to BETAY. The above/below wording is chosen by comparing LuY with
        ' LbSubgrade, so equal LbBasic and LbSubgrade always print the below-excavation text.
        For i = 0 To LastIndex
            Try
                If LuY(i) = LbSubgrade Then
                    tempECHO(i) = tempECHO(i) & "* Segment below excavation use unbraced LbSubgrade= "
                Else
                    tempECHO(i) = tempECHO(i) & "* Segment above excavation, below wall top use unbaced Lb= "

                End If
                tempECHO(i) = tempECHO(i) & " LuY = Lt = " & CStr(Math.Round(LuY(i), 3))
                If LuX(i) <> 0 Then
                    BETAY(i) = LuY(i) / LuX(i)
                    BETAT(i) = BETAY(i)
                    tempECHO(i) = tempECHO(i) & ", BetaY = LuY/LuX =  " & CStr(Math.Round(LuY(i), 3)) & "/" & CStr(Math.Round(LuX(i), 3)) & "= " & CStr(Math.Round(BETAY(i), 3)) & vbCrLf
                Else
                    BETAY(i) = 0.005
                    BETAT(i) = BETAY(i)
                    tempECHO(i) = tempECHO(i) & " LuX=0, set small BetaY= " & CStr(Math.Round(BETAY(i), 3)) & vbCrLf
                End If

                tempECHO(i) = tempECHO(i) & "* Initial BetaT = BetaY however min. code requirements may apply. " & vbCrLf
            Catch ex As Exception

            End Try
        Next i

    End Sub

    ''' <summary>
    ''' Handles each node of stage MyN not flagged by DoNotUseBaseWall. It sets the left and right
    ''' capacity to Mcap and appends a new result object's rows to the node's XML. It stores |M| /
    ''' Mcap in both StressCheck and StressCheckM; for example, 50 / 200 = 0.25. A capacity that is
    ''' not positive gives a ratio of 10 instead.
    ''' </summary>
    Public Sub CorrugatedSheet_Mcapacity(ByVal MyN As Integer, ByRef MyW As MOD_WallBeamResults.WallBeamResults, ByRef DS As MOD_DesignSection.DesignSection,
                                     ByRef FS_STR_WALL1 As Double, ByRef MyWsec As Wall)

        Dim i As Integer
        Dim Mcap As Double

        Dim XX As New MOD_XmlResults.MyXML_Result

        DS.IsSeismic(MyN)


        Mcap = 0
        Mcap = Mcap * MyWsec.S

        ' The upper bound is inclusive, covering nodes 0 through Nd.
        For i = 0 To MyW.Nd()
            If MyW.DoNotUseBaseWall(i, MyN) = False Then

                MyW.MultL(i, MyN) = Mcap
                MyW.MultR(i, MyN) = Mcap
                MyW.MyXML(i, MyN).MyRow.AddRange(XX.MyRow)

                If Mcap > 0 Then
                    MyW.StressCheck(i, MyN) = Math.Abs(MyW.M(i, MyN)) / Mcap
                    MyW.MyXML(i, MyN).Add_FractionOneByTwoExtended("Wall Stress check RAT", "M", "M", "xx", "", "Spacing", "wall", "", "M", "cap.des", "", CStr(Math.Round(MyW.StressCheck(i, MyN), 3)),
                    DS.ProjectInfo.UnitM, Math.Round(MyW.M(i, MyN), DS.ProjectInfo.RoundM), 1.0#, 1.0#, CDbl(Math.Round(MyWsec.S, 3)), 1.0#, CDbl(Math.Round(Mcap, DS.ProjectInfo.RoundM)))
                Else
                    MyW.StressCheck(i, MyN) = 10
                    MyW.MyXML(i, MyN).Add_SimpleText("Moment capacity is zero, set stress check to 10")
                End If
                MyW.StressCheckM(i, MyN) = MyW.StressCheck(i, MyN)
            End If

        Next i

    End Sub

End Module
