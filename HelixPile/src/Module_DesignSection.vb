' Gathers the supports attached to a wall, returning them as indices into Supports that can be
' filtered by stage activity, excavation level or elevation and ordered from highest to lowest Z.
' It also builds and edits the ground surface polylines held in Stages and Staging(wall).S(stage),
' places wall-mounted surcharges and recomputes each stage's wall activation state. Most members
' read or change the shared collections Supports, Surcharges, WallElements, Staging and
' ProjectInfo in place instead of returning new objects. Removing the second wall has to drop
' Staging(1) before the dependent items are removed and the right project limit is rebuilt from
' wall 0.
Option Strict Off
Option Explicit On
Imports HelixPile.ModBorings
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_CadPoint
Imports HelixPile.MOD_Database
Imports HelixPile.MOD_DoubleWall
Imports HelixPile.MOD_PointLoad
Imports HelixPile.MOD_SlopeStabl
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_StageHolders
Imports HelixPile.MODgraphs
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_StripSurcharges

Imports HelixPile.MOD_UndrainedSuStratum
Imports HelixPile.MOD_SoilStrata
Imports HelixPile.V_REBAR
Imports HelixPile.MOD_WallSectionDesigner
Imports HelixPile.CLS_Pile2D
Imports HelixPile.CLS_DSheet
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_Soils
Imports HelixPile.MOD_WallElements
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_SOE_ExternalGeneral
Imports System.Runtime.CompilerServices
Imports HelixPile.MOD_DesignMary
Imports HelixPile.MOD_Abutments
Imports HelixPile.MOD_Stages

Partial Module MOD_DesignSection

    
Partial Public Class DesignSection

        ''' <summary>
        ''' Returns indices into Supports for supports active at stage MyN whose start or end wall
        ''' index equals Windex. With IsSorted the pairwise exchange orders them by descending Z,
        ''' and with RemoveBelowExc entries below this wall's excavation level at stage MyN are
        ''' dropped. For example, Z values 5, 10 and 2 sort to 10, 5, 2, and an excavation level of
        ''' 4 leaves 10, 5.
        ''' </summary>
        Public Function ListOfSupportsAtWall(ByRef Windex As Integer, ByRef MyN As Integer, Optional ByVal IsSorted As Boolean = False, Optional ByVal RemoveBelowExc As Boolean = False) As List(Of Integer)
            Dim i As Integer

            Dim L As New List(Of Integer)
            If Supports.Count = 0 Then Return L

            Dim MyEXCL As Double
            For i = 0 To Supports.Count - 1
                If Supports(i).IsActive(MyN) Then
                    If Supports(i).WallIndex = Windex Or Supports(i).WallIndexEnd = Windex Then
                        L.Add(i)
                    End If
                End If
            Next i
            ' Each pass of the outer loop exchanges entries until position i holds the highest Z
            ' among those left, so index 0 ends up as the topmost support. Equal Z values are
            ' never exchanged.
            If IsSorted And L.Count > 1 Then
                Dim j As Integer
                For i = 0 To L.Count - 2
                    For j = i + 1 To L.Count - 1
                        If Supports(L(i)).Z < Supports(L(j)).Z Then
                            SwapValues(L(i), L(j))
                        End If
                    Next j
                Next i
            End If
            If RemoveBelowExc And L.Count > 0 Then
                MyEXCL = GetExcavationLevel(Windex, MyN)
                ' Removal runs backwards so that RemoveAt does not shift entries that have not
                ' been checked yet. A support exactly at the excavation level is kept because the
                ' test is strict.
                For i = L.Count - 1 To 0 Step -1
                    If Supports(L(i)).Z < MyEXCL Then L.RemoveAt(i)
                Next i
            End If

            Return L

        End Function

        ''' <summary>
        ''' Same as ListOfSupportsAtWall, but stage activity is ignored, so a support counts even in
        ''' stages where it is not installed.
        ''' </summary>
        Public Function ListOfSupportsAtWallDoNotCheckActive(ByRef Windex As Integer, Optional ByVal IsSorted As Boolean = False, Optional ByVal RemoveBelowExc As Boolean = False) As List(Of Integer)
            Dim i As Integer

            Dim L As New List(Of Integer)
            If Supports.Count = 0 Then Return L

            Dim MyEXCL As Double
            For i = 0 To Supports.Count - 1
                If Supports(i).WallIndex = Windex Or Supports(i).WallIndexEnd = Windex Then
                    L.Add(i)
                End If
            Next i
            If IsSorted And L.Count > 1 Then
                Dim j As Integer
                For i = 0 To L.Count - 2
                    For j = i + 1 To L.Count - 1
                        If Supports(L(i)).Z < Supports(L(j)).Z Then
                            SwapValues(L(i), L(j))
                        End If
                    Next j
                Next i
            End If
            If RemoveBelowExc And L.Count > 0 Then
                ' No stage is passed to this method, so the excavation level used for the filter
                ' is the one at stage 0.
                MyEXCL = GetExcavationLevel(Windex, 0)
                For i = L.Count - 1 To 0 Step -1
                    If Supports(L(i)).Z < MyEXCL Then L.RemoveAt(i)
                Next i
            End If

            Return L

        End Function

        ''' <summary>
        ''' Returns the active supports at stage MyN on wall Windex, always dropping those with Z
        ''' strictly below ELlowest. A support lying exactly at ELlowest stays in the list.
        ''' </summary>
        Public Function ListOfSupportsAtWallAboveEL(ByRef Windex As Integer, ByRef MyN As Integer, ByVal ELlowest As Double, Optional ByVal IsSorted As Boolean = False) As List(Of Integer)
            Dim i As Integer

            Dim L As New List(Of Integer)
            If Supports.Count = 0 Then Return L

            For i = 0 To Supports.Count - 1
                If Supports(i).IsActive(MyN) Then
                    If Supports(i).WallIndex = Windex Or Supports(i).WallIndexEnd = Windex Then
                        L.Add(i)
                    End If
                End If
            Next i
            If IsSorted And L.Count > 1 Then
                Dim j As Integer
                For i = 0 To L.Count - 2
                    For j = i + 1 To L.Count - 1
                        If Supports(L(i)).Z < Supports(L(j)).Z Then
                            SwapValues(L(i), L(j))
                        End If
                    Next j
                Next i
            End If
            For i = L.Count - 1 To 0 Step -1
                If Supports(L(i)).Z < ELlowest Then L.RemoveAt(i)
            Next i

            Return L

        End Function

        ''' <summary>
        ''' Collects every support touching the wall regardless of stage. An empty Supports
        ''' collection gives an empty list because the loop does not run.
        ''' </summary>
        Public Function ListOfSupportsAtWallWithoutStages(ByRef Windex As Integer, Optional ByVal IsSorted As Boolean = False) As List(Of Integer)
            Dim i As Integer

            Dim L As New List(Of Integer)

            For i = 0 To Supports.Count - 1
                If Supports(i).WallIndex = Windex Or Supports(i).WallIndexEnd = Windex Then
                    L.Add(i)
                End If
            Next i
            If IsSorted And L.Count > 1 Then
                Dim j As Integer
                For i = 0 To L.Count - 2
                    For j = i + 1 To L.Count - 1
                        If Supports(L(i)).Z < Supports(L(j)).Z Then
                            SwapValues(L(i), L(j))
                        End If
                    Next j
                Next i
            End If
            Return L

        End Function

        ''' <summary>
        ''' Returns the minimum Z of the listed supports, or the sentinel -1000 when the list is
        ''' empty. For example, Z values 10, 5 and 2 give 2. The list itself must not be Nothing,
        ''' because L.Count is read first.
        ''' </summary>
        Public Function ListOfSupportsGetLowestEL(ByRef L As List(Of Integer)) As Double
            Dim i As Integer

            ListOfSupportsGetLowestEL = -1000
            If L.Count > 0 Then
                ListOfSupportsGetLowestEL = Supports(L(0)).Z
                For i = 0 To L.Count - 1
                    ListOfSupportsGetLowestEL = Math.Min(ListOfSupportsGetLowestEL, Supports(L(i)).Z)
                Next i
            End If

            Return ListOfSupportsGetLowestEL

        End Function

        ''' <summary>
        ''' Largest vertical gap between consecutive supports on the wall, counting every stage. For
        ''' example, sorted Z values 10, 5 and 2 give gaps of 5 and 3, so the result is 5. Zero is
        ''' returned when there are fewer than two supports.
        ''' </summary>
        Public Function GetMaxVerticalSupportSpacing(ByRef iWALl As Integer) As Double

            Dim MyMax As Double = 0.0R
            Dim i As Integer
            Dim LS As List(Of Integer) = ListOfSupportsAtWallWithoutStages(iWALl, True)


            If LS Is Nothing Then Return 0.0R
            If LS.Count <= 1 Then Return 0.0R

            For i = 0 To LS.Count - 2
                MyMax = Math.Max(MyMax, Math.Abs(Supports(LS(i)).Z - Supports(LS(i + 1)).Z))
            Next i
            Return MyMax

        End Function

        ''' <summary>
        ''' Copies the left ground surface of stage MyN into parallel X/Z arrays. With
        ''' OptionIncludeBeyondLimits a horizontal point is added far outside each project limit, 50
        ''' project widths away. For example, Left 0, Right 100 and three surface points give Xg(0)
        ''' = -5000 and Xg(4) = 5100, with the surface itself in indices 1 to 3.
        ''' </summary>
        Public Sub SetGroundSurfaceArray(ByRef MyN As Integer, ByRef Xg() As Double, ByRef Zg() As Double, ByRef OptionIncludeBeyondLimits As Boolean)

            Dim i As Integer, jj As Integer
            Dim N As Integer = Stages(MyN).SurfaceL.GetUpperBound(0)
            Dim horzOFFSET As Integer
            If OptionIncludeBeyondLimits = True Then horzOFFSET = 1
            ' The offset reserves index 0 for the far-left point. The far-right point is added
            ' after the copy loop.
            ReDim Xg(0 To N + horzOFFSET)
            ReDim Zg(0 To N + horzOFFSET)

            If OptionIncludeBeyondLimits Then
                Xg(0) = ProjectInfo.Left - 50.0R * (ProjectInfo.Right - ProjectInfo.Left)
                Zg(0) = Stages(MyN).SurfaceL(0).Y
            End If
            For i = horzOFFSET To N + horzOFFSET
                Xg(i) = Stages(MyN).SurfaceL(i - horzOFFSET).X
                Zg(i) = Stages(MyN).SurfaceL(i - horzOFFSET).Y
            Next
            If OptionIncludeBeyondLimits Then
                ' Preserve keeps the copied surface points while the arrays grow by one slot.
                jj = Xg.GetUpperBound(0) + 1 : ReDim Preserve Xg(0 To jj) : ReDim Preserve Zg(0 To jj)
                i = jj
                Xg(i) = ProjectInfo.Right + 50.0R * (ProjectInfo.Right - ProjectInfo.Left)
                ' The far-right point repeats the elevation of the last real surface point, so the
                ' extension stays horizontal.
                Zg(i) = Zg(i - 1)
            End If
        End Sub

        ''' <summary>
        ''' Wraps SetGroundSurfaceArray's arrays as a PointF list. The coordinates are narrowed from
        ''' Double to Single on the way.
        ''' </summary>
        Public Function GetGroundSurfacePoints(ByRef MyN As Integer, ByVal OptionIncludeBeyondLimits As Boolean) As List(Of PointF)
            Dim Xg() As Double, Zg() As Double
            SetGroundSurfaceArray(MyN, Xg, Zg, OptionIncludeBeyondLimits)
            Dim L As New List(Of PointF)
            If Xg Is Nothing Then Return Nothing

            Dim i As Integer
            For i = 0 To Xg.GetUpperBound(0)
                L.Add(New PointF With {.X = Xg(i), .Y = Zg(i)})
            Next i
            Return L
        End Function

        ''' <summary>
        ''' Builds surface lines for this section from the boring at BoringIndex. Results reach the
        ''' section only through GenerateFromDSAndBorings, which receives Me. On Error Resume Next
        ''' makes any failure end silently.
        ''' </summary>
        Public Sub GenerateSurfaceLines(ByRef Angle As Double, ByRef P3 As Project3D_Deep)

            On Error Resume Next

            Dim mySrf As SurfaceLine = New SurfaceLine
            mySrf.GenerateFromDSAndBorings(P3.Borings(BoringIndex), Me, 0, Angle, True, P3.Soils)

        End Sub

        ''' <summary>
        ''' Same as the other overload, except the caller supplies the boring instead of taking it
        ''' from BoringIndex.
        ''' </summary>
        Public Sub GenerateSurfaceLines(ByRef Angle As Double, ByRef P3 As Project3D_Deep, ByRef MyB As Boring)

            On Error Resume Next

            Dim mySrf As SurfaceLine = New SurfaceLine
            mySrf.GenerateFromDSAndBorings(MyB, Me, 0, Angle, True, P3.Soils)

        End Sub

        ''' <summary>
        ''' Takes a horizontal reference line at the elevation of the last left-surface point,
        ''' running from that point's X to X = 0, and passes it to LinesIntersect together with each
        ''' surface segment. The result is True when some segment reported as intersecting has at
        ''' least one endpoint off that elevation.
        ''' </summary>
        Public Function CheckIsLevel(ByRef MyST As Stage, ByVal i_EXC1 As Integer) As Boolean
            Dim i As Integer
            Dim Ybot As Double

            CheckIsLevel = False
            Dim EL_HIGH_R As Double = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            Dim XR As Double = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            Dim Xl As Double
            Dim Xnew As Double
            Dim Znew As Double
            Dim X1 As Double, X2 As Double, Y1 As Double, Y2 As Double
            Dim TestIntersects As Boolean

            Ybot = EL_HIGH_R
            Xl = 0.0R
            For i = 0 To MyST.SurfaceL.GetUpperBound(0) - 1
                X1 = MyST.SurfaceL(i).X
                X2 = MyST.SurfaceL(i + 1).X
                Y1 = MyST.SurfaceL(i).Y
                Y2 = MyST.SurfaceL(i + 1).Y
                TestIntersects = LinesIntersect(XR, Ybot, Xl, X1, Y1, X2, Y2, Xnew, Znew)
                ' A segment lying wholly at the reference elevation is excluded, so the flat part
                ' of the surface cannot set the result on its own.
                If Not Y1 = EL_HIGH_R Or Not Y2 = EL_HIGH_R Then
                    If TestIntersects = True Then CheckIsLevel = True
                End If
            Next i

        End Function

        ''' <summary>
        ''' Sets every left-surface point of Stages n1 through n2 to elevation MyEL. An exception
        ''' ends the loop silently, and stages already changed keep the new elevation.
        ''' </summary>
        Public Sub SetLevelSurface(ByRef MyEL As Double, ByRef nW1 As Integer, ByRef n1 As Integer, ByRef n2 As Integer)
            Dim j As Integer, i As Integer
            Try
                For i = n1 To n2
                    With Stages(i)
                        For j = 0 To .SurfaceL.GetUpperBound(0)
                            .SurfaceL(j).Y = MyEL
                        Next j
                    End With
                Next i

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Sets surface elevations for stages n1 to n2 of wall nW1. MySide -1 changes the left
        ''' surface, 1 the right, 0 both, and 2 offers to shift the whole model so the wall top
        ''' matches MyEL. Exceptions are swallowed, so a partial update can remain.
        ''' </summary>
        Public Sub SetLevelSurface(ByRef MyEL As Double, ByVal MySide As Integer, ByRef nW1 As Integer, ByRef n1 As Integer, ByRef n2 As Integer, ByRef P3 As Project3D_Deep)

            Dim i As Integer, j As Integer
            Dim esw1 As Double
            Dim MyMsg As String
            Dim n As Integer
            ' Assigning Nothing to a Boolean yields False. These flags are only handed on to
            ' Move_All.
            Dim showForm As Boolean = Nothing
            Dim isStarted As Boolean = Nothing
            Dim isFinished As Boolean = Nothing
            Dim mustWait As Boolean = Nothing
            Dim cancelSubs As Boolean = Nothing
            Dim returnF As Boolean = Nothing
            Dim isSilent As Boolean = Nothing
            Dim doRedraw As Boolean = Nothing

            Try
                If nW1 = 0 Then
                    ' For wall 0, the left-only and right-only edits run only when stage 0 has a
                    ' right surface. The both-sides and shift options are checked outside this
                    ' guard.
                    If Not Staging(0).S(0).SurfaceR Is Nothing Then
                        Dim nr = Staging(0).S(0).SurfaceR.GetUpperBound(0)
                        If MySide = -1 Then
                            For i = n1 To n2
                                With Staging(0).S(i)
                                    n = .SurfaceL.GetUpperBound(0)
                                    For j = 0 To n
                                        .SurfaceL(j).Y = MyEL
                                    Next j
                                End With
                            Next i
                        End If
                        If MySide = 1 Then
                            For i = n1 To n2
                                With Staging(0).S(i)
                                    n = .SurfaceR.GetUpperBound(0)
                                    For j = 0 To n
                                        .SurfaceR(j).Y = MyEL
                                        ' When a second wall exists, the same point index of wall
                                        ' 1's left surface is set as well, so the ground between
                                        ' the two walls stays the same in both stagings. This
                                        ' relies on wall 1's left surface having at least as many
                                        ' points.
                                        If GetNumberOfWalls() > 0 Then Staging(1).S(i).SurfaceL(j).Y = MyEL
                                    Next j
                                End With
                            Next i
                        End If
                    End If
                    If MySide = 0 Then
                        For i = n1 To n2
                            With Staging(0).S(i)
                                n = .SurfaceL.GetUpperBound(0)
                                For j = 0 To n
                                    .SurfaceL(j).Y = MyEL
                                Next j
                            End With
                        Next i
                        For i = n1 To n2
                            With Staging(0).S(i)
                                If Not .SurfaceR Is Nothing Then
                                    n = .SurfaceR.GetUpperBound(0)
                                    For j = 0 To n
                                        .SurfaceR(j).Y = MyEL
                                        If GetNumberOfWalls() > 0 Then Staging(1).S(i).SurfaceL(j).Y = MyEL
                                    Next j
                                End If
                            End With
                        Next i
                    End If
                    ' The shift equals MyEL minus the wall top. For example, a top of 100 and MyEL
                    ' 102.5 show 2.5 in the prompt and move everything up 2.5 after OK. n1 is
                    ' reused for the dialog result, and because it is ByRef the caller's variable
                    ' receives that result.
                    If MySide = 2 Then
                        esw1 = Staging(0).MyWall.Top
                        If MyEL <> esw1 Then
                            MyMsg = " THIS ACTION WILL READJUST ALL COORDINATES BY " & Math.Round(MyEL - esw1, 2) & vbNewLine
                            MyMsg = MyMsg & " DO YOU WANT TO PROCEED?"
                            n1 = MsgBox(MyMsg, MsgBoxStyle.OkCancel, "DEEP WARNING: COORDINATE READJUSTMENT")
                            If n1 = vbOK Then
                                Move_All(0.0R, MyEL - esw1, Me, showForm, isStarted, isFinished, mustWait, cancelSubs, returnF, isSilent, doRedraw)
                            End If
                        End If
                    End If

                ElseIf nW1 > 0 Then
                    Dim nr = If(Staging(nW1).S(i).SurfaceR Is Nothing, -1, Staging(nW1).S(i).SurfaceR.GetUpperBound(0))

                    If MySide = -1 Then
                        For i = n1 To n2
                            With Staging(nW1).S(i)
                                n = .SurfaceL.GetUpperBound(0)
                                For j = 0 To n
                                    .SurfaceL(j).Y = MyEL
                                Next j
                            End With
                        Next i
                    End If

                    ' For walls after the first, right-surface edits touch only that wall's
                    ' staging and skip stages that have no right surface.
                    If MySide = 1 Then
                        For i = n1 To n2
                            With Staging(nW1).S(i)
                                If Not .SurfaceR Is Nothing Then
                                    n = .SurfaceR.GetUpperBound(0)
                                    For j = 0 To n
                                        .SurfaceR(j).Y = MyEL
                                    Next j
                                End If
                            End With
                        Next i
                    End If
                    If MySide = 0 Then
                        For i = n1 To n2
                            With Staging(nW1).S(i)
                                n = .SurfaceL.GetUpperBound(0)
                                For j = 0 To n
                                    .SurfaceL(j).Y = MyEL
                                Next j
                            End With
                        Next i

                        For i = n1 To n2
                            With Staging(nW1).S(i)
                                If Not .SurfaceR Is Nothing Then
                                    n = .SurfaceR.GetUpperBound(0)
                                    For j = 0 To n
                                        .SurfaceR(j).Y = MyEL
                                    Next j
                                End If
                            End With
                        Next i
                    End If
                    If MySide = 2 Then

                        ' For any nW1 above 0 the reference top is read from Staging(1), whatever
                        ' the value of nW1.
                        esw1 = Staging(1).MyWall.Top
                        If MyEL <> esw1 Then
                            MyMsg = " THIS ACTION WILL READJUST ALL COORDINATES BY " & Math.Round(MyEL - esw1, 2) & vbNewLine
                            MyMsg = MyMsg & " DO YOU WANT TO PROCEED?"
                            n1 = MsgBox(MyMsg, MsgBoxStyle.OkCancel, "DEEP WARNING: COORDINATE READJUSTMENT")
                            If n1 = vbOK Then
                                Move_All(0.0R, MyEL - esw1, Me, showForm, isStarted, isFinished, mustWait, cancelSubs, returnF, isSilent, doRedraw)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Applies the single-stage bench overload to stages n1 through n2 of wall iW.
        ''' </summary>
        Public Sub SetBenchSurface(ByRef EL1 As Double, ByRef EL2 As Double, ByVal MySide As Integer, ByRef angSLPDEG As Double, ByRef iW As Integer, ByRef n1 As Integer, ByRef n2 As Integer)

            Dim i As Integer

            For i = n1 To n2
                SetBenchSurface(EL1, EL2, MySide, angSLPDEG, Staging(iW).S(i))
            Next i

        End Sub
        ''' <summary>
        ''' Replaces one surface with three points forming a bench that slopes between EL1 at the
        ''' wall side and EL2 away from it. The horizontal run is dx = (EL2 - EL1) / |tan(angle)|.
        ''' For example, EL1 90, EL2 100 and 45 degrees give dx = 10, so a left surface ending at X
        ''' 50 becomes (first X, 100), (40, 100), (50, 90).
        ''' </summary>
        Public Sub SetBenchSurface(ByRef EL1 As Double, ByRef EL2 As Double, ByVal MySide As Integer, ByRef angSLPDEG As Double, ByRef ST As Stage)

            Dim dx As Double = (EL2 - EL1) / Math.Abs(Math.Tan(RAD(angSLPDEG)))
            Dim x0 As Double

            If MySide <= 0 Then
                ' The wall-side X is read before ReDim Preserve, because shrinking the array to
                ' three points can discard the original last point.
                x0 = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
                ReDim Preserve ST.SurfaceL(0 To 2)
                ST.SurfaceL(2).Y = EL1
                ST.SurfaceL(2).X = x0
                ST.SurfaceL(1).X = ST.SurfaceL(2).X - dx
                ST.SurfaceL(1).Y = EL2
                ST.SurfaceL(0).Y = EL2
            Else
                ' On the right side index 0 keeps its original X at EL1. The slope toe lies dx to
                ' the right of it, and the far end goes back to the original last X.
                x0 = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X
                ReDim Preserve ST.SurfaceR(0 To 2)
                ST.SurfaceR(0).Y = EL1
                ST.SurfaceR(1).X = ST.SurfaceR(0).X + dx
                ST.SurfaceR(1).Y = EL2
                ST.SurfaceR(2).Y = EL2
                ST.SurfaceR(2).X = x0
            End If


        End Sub

        ''' <summary>
        ''' Sets every point of the array to elevation valEl. An array that is Nothing is left
        ''' alone.
        ''' </summary>
        Public Sub SetDpointArrayY(ByRef p() As Dpoint, ByRef valEl As Double)

            Dim i As Integer
            If p Is Nothing Then Exit Sub
            For i = 0 To p.GetUpperBound(0)
                p(i).Y = valEl
            Next i

        End Sub

        ''' <summary>
        ''' Drops wall 1 from the section. The flag is cleared and Staging(1) removed before
        ''' dependent items are deleted and the calculations reset. Then the right project limit is
        ''' rebuilt from the last right-surface X of wall 0 at stage 0, and MyInfo is updated to
        ''' match. If that surface is missing, the limit stays unchanged.
        ''' </summary>
        Public Sub Remove2ndWall(ByRef nSectionCur As Integer,
                                 ByRef P3 As Project3D_Deep)

            UseRightWall = False

            Staging.RemoveAt(1)

            RemoveSecondWallItems(Me, nSectionCur, P3)
            ResetCalculatedDesignSection(Me, False)

            Try
                ProjectInfo.Right = Staging(0).S(0).SurfaceR(Staging(0).S(0).SurfaceR.GetUpperBound(0)).X
                MyInfo = ProjectInfo
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Re-places every surcharge. Only those flagged as on a wall are changed, by the
        ''' single-surcharge overload.
        ''' </summary>
        Public Sub ExamineWallSurchargeLocations(ByRef p3 As Project3D_Deep)
            Dim i As Integer

            Dim n = Surcharges.Count
            If n = 0 Then Exit Sub

            For i = 0 To Surcharges.Count - 1
                ExamineWallSurchargeLocations(Surcharges(i), p3)
            Next i

        End Sub

        ''' <summary>
        ''' For a surcharge on a non-RT wall, the horizontal components of all active load cases are
        ''' summed to choose the wall face. A negative total puts X1 and X2 at the wall X plus the
        ''' section width; zero or positive puts them at the wall X. For example, totals of -3 and
        ''' -2 give -5, so the right face is used.
        ''' </summary>
        Public Sub ExamineWallSurchargeLocations(ByRef S As Surcharge, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim MyX1 As Double
            Dim TotalX As Double
            Dim WallX As Double, wallXr As Double

            If S.IsOnWall = False Then Exit Sub
            For i = 0 To S.Q.Count - 1
                If S.IsActive(i) Then
                    TotalX = TotalX + S.Qx(0, i)
                    TotalX = TotalX + S.Qx(1, i)
                End If
            Next i

            WallX = Staging(S.WallIndex).MyWall.X
            wallXr = Staging(S.WallIndex).MyWall.X + (GetWallSection(S.WallIndex, P3)).GetSectionWidth()

            If Staging(S.WallIndex).MyWall.UseRT_Wall = False Then

                If TotalX < 0 Then
                    S.X1 = wallXr
                    S.X2 = wallXr
                Else
                    S.X1 = WallX
                    S.X2 = WallX
                End If

                ' On inclined walls X2 is offset by the surcharge's height difference times the
                ' cosine of the wall angle.
                If Staging(S.WallIndex).MyWall.WallIsInclined Then
                    S.X2 += (S.z(0, 0) - S.z(1, 0)) * Math.Cos(RAD(Staging(S.WallIndex).MyWall.BetaWall))
                End If
            End If

        End Sub

        ''' <summary>
        ''' With OptOnlyForSoldierPileWalls set, the method returns unless at least one wall has
        ''' WallType 0; with two walls it continues if either is type 0. Each wall element is then
        ''' repositioned against its wall section, and support lengths are rechecked against wall
        ''' 0's stages.
        ''' </summary>
        Public Sub ExamineSupportAndWallElementLengths(ByVal OptOnlyForSoldierPileWalls As Boolean, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            If OptOnlyForSoldierPileWalls Then
                If UseRightWall = False Then
                    If Not Staging(0).MyWall.WallType = 0 Then Exit Sub
                Else
                    If Not Staging(0).MyWall.WallType = 0 And Not Staging(1).MyWall.WallType = 0 Then Exit Sub
                End If
            End If
            If WallElements.Count <> 0 Then
                For i = 0 To WallElements.Count - 1
                    WallElements(i).ExaminePosition(GetWallSection(WallElements(i).WallIndex, P3), _
                                                    P3.WallSections, _
                                                    MyWall(WallElements(i).WallIndex), _
                                                    P3.GeneralInfo)
                Next i
            End If
            If Supports.Count <> 0 Then
                Recheck_SupportLengths(Supports, Staging(0).S, ProjectInfo, Me, P3)
            End If
        End Sub

        ''' <summary>
        ''' Only center search methods 4 and 5 are handled. Method 5 uses wall 1 when a right wall
        ''' exists; otherwise wall 0 is used. zc becomes the lowest active support elevation at
        ''' stage MyN. Xc is the first right-surface X when DR_Side is zero or negative, and the
        ''' wall X otherwise. With no supports, Xc and zc are left unchanged.
        ''' </summary>
        Public Sub AdjustSlopeSearchCenterForLowestSupport(ByRef SL As SlopeSearch, ByRef MyN As Integer, ByRef Xc As Double, ByRef zc As Double)
            Dim iWall As Integer
            If SL.CenterSearchMethod <> 4 And
                SL.CenterSearchMethod <> 5 Then Exit Sub
            If UseRightWall And
                SL.CenterSearchMethod = 5 Then iWall = 1
            Dim LS As New List(Of Integer)
            LS = ListOfSupportsAtWall(iWall, MyN)
            If LS.Count = 0 Then Exit Sub
            zc = ListOfSupportsGetLowestEL(LS)
            Select Case iWall
                Case 0
                    If Staging(0).S(MyN).DR_Side <= 0 Then
                        Xc = Staging(0).S(MyN).SurfaceR(0).X
                    Else
                        Xc = Staging(0).MyWall.X
                    End If
                Case 1
                    If Staging(1).S(MyN).DR_Side <= 0 Then
                        Xc = Staging(1).S(MyN).SurfaceR(0).X
                    Else
                        Xc = Staging(1).MyWall.X
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Shifts every point of the surface vertically by DZ. Passing an array that is Nothing
        ''' raises an error that is caught, so nothing changes.
        ''' </summary>
        Public Shared Sub MoveSurfaceEL(ByRef S() As Dpoint, ByRef DZ As Double)
            Dim i As Integer
            Try
                For i = 0 To S.GetUpperBound(0)
                    S(i).Y += DZ
                Next i
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Refreshes the stage flags for every wall and stage, then normalises supports that span
        ''' two walls. Inactive stages get factors of safety of 100 and the full wall extent from
        ''' Top down to Top minus L. Active stages take their top and bottom from the active-wall
        ''' helpers.
        ''' </summary>
        Public Sub SetStageWallActivations()

            Dim i As Integer, j As Integer

            Dim n1 As Integer = GetNumberOfStages()
            Dim bIsActive As Boolean
            Dim FS_overall As Double
            Dim esTOE As Double
            Dim EL_BOT As Double
            Dim TEST_ELEV_TOP As Double
            Dim EL_BOT_REQD As Double

            For j = 0 To GetNumberOfWalls() 'if there is a single wall, then j = 0 for 1 wall, 1 for 2 walls
                For i = 0 To n1
                    Staging(j).S(i).AnyWallIsActive = WallIsActive(i, j)
                    If Staging(j).S(i).AnyWallIsActive Then
                        Staging(j).S(i).WallBottomActive = ReturnActiveWallBottom(Staging(j).MyWall, i, j, bIsActive)
                        Staging(j).S(i).WallTopActive = ReturnActiveWallTop(Staging(j).MyWall, i, j, bIsActive)
                    Else
                        Staging(j).S(i).ToeFS = 100.0R
                        Staging(j).S(i).ToeFS_Mob = 100.0R
                        Staging(j).S(i).ToeFSembed = 100.0R
                        Staging(j).S(i).ToeFSpas = 100.0R
                        Staging(j).S(i).ToeFSrot = 100.0R
                        Staging(j).S(i).FS_BasalStability = 100.0R
                        Staging(j).S(i).WallBottomActive = Staging(j).MyWall.Top - Staging(j).MyWall.L
                        Staging(j).S(i).WallTopActive = Staging(j).MyWall.Top
                    End If
                Next i
            Next j
            Try
                If Supports.Count = 0 Then Exit Sub
                n1 = Supports.Count - 1
                For j = 0 To n1
                    ' For support types 0, 1 and 3 joining two walls, the indices are swapped so
                    ' that WallIndex holds the smaller one. The support is then placed at that
                    ' wall's X with an angle of 180. For example, WallIndex 1 with WallIndexEnd 0
                    ' becomes 0 and 1, and X takes wall 0's X.
                    If Supports(j).Type = 0 Or Supports(j).Type = 1 Or Supports(j).Type = 3 Then
                        If Supports(j).WallIndex > Supports(j).WallIndexEnd And Supports(j).WallIndexEnd >= 0 Then
                            SwapValues(Supports(j).WallIndexEnd, Supports(j).WallIndex)
                            Supports(j).X = Staging(Supports(j).WallIndex).MyWall.X
                            Supports(j).Angle = 180.0R
                        End If
                    End If
                Next j
            Catch ex As Exception

            End Try
        End Sub

    End Class
End Module
