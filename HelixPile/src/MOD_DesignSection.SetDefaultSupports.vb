' Holds helpers for a design section: removing one point from a stage's surface array, seeding or
' resetting the default support set, drawing the excavation line, and deciding whether any
' calculated result is on display. Both support routines size each per-stage array to an upper
' bound of the stage count minus one, so every stage index has its own slot. Excavation lines are
' drawn only when the graph's Y axis is reversed.
Partial Module MOD_DesignSection
    Sub Erase_SurfacePoint(ByRef MyST As MOD_StageClass.Stage, ByVal MyN As Integer, ByVal IsLeft As Boolean)
        Dim j As Integer
        ' nP is the current upper bound, so the array holds nP + 1 points before the erase.
        Dim nP As Integer = MyST.SurfaceL.GetUpperBound(0)
        ' Points after MyN move down one slot. For example, with an upper bound of 4 and MyN = 1,
        ' elements 2..4 move into 1..3. When MyN is the last index, nothing moves and the
        ' truncation alone removes it.
        If MyN < nP Then
            For j = MyN To nP - 1
                MyST.SurfaceL(j) = MyST.SurfaceL(j + 1)
            Next
        End If
        ' This drops the now-duplicated last slot and keeps the rest. With a single point (nP =
        ' 0), the array becomes empty with upper bound -1.
        ReDim Preserve MyST.SurfaceL(nP - 1)
    End Sub

    Sub SetDefaultSupports(ByRef SP As List(Of MOD_PileClass.Pile), ByVal nStages1 As Integer, ByRef DS As DesignSection)
        Dim i As Integer
        ' Only the demo build replaces the caller's list; otherwise SP is left untouched.
        If VersionDemo Then
            SP.Clear()
            SP.Add(New MOD_PileClass.Pile)

            For i = 0 To SP.Count - 1
                SP(i).MyPile.Type = eSupportType.FaceElement
                SP(i).MyPile.Index = 0
                SP(i).MyPile.X = 0
                ' The list holds exactly one pile here, so i is always 0 and Z is 90.
                SP(i).MyPile.Z = 90 - 10 * i
                SP(i).MyPile.S = 10
                SP(i).MyPile.Angle = 30

                Dim nST1 As Integer
                nST1 = nStages1
                ' These arrays get an upper bound of nStages1, giving nStages1 + 1 per-stage
                ' entries.
                ReDim SP(i).MyPile.IsActive(nST1)
                ReDim SP(i).MyPile.IsPrestressed(nST1)
                ReDim SP(i).MyPile.Prestress(nST1)


                SP(i).MyPile.EI = 100000
                SP(i).MyPile.EA = 100000
                SP(i).MyPile.Lfree = 5
                SP(i).MyPile.Lfix = 25
                ' A unit system above 1 replaces the default free and fixed lengths with the
                ' smaller pair.
                If DS.ProjectInfo.UnitSystem > 1 Then
                    SP(i).MyPile.Lfree = 1.5
                    SP(i).MyPile.Lfix = 8.5
                End If
                Dim NewSection As New Lsection(3, 0)
                With NewSection
                    .Li = 0
                    ' The first section spans from 0 to the pile's free plus fixed length, so dL
                    ' equals Lf.
                    .Lf = SP(i).Lfree + SP(i).Lfix
                    .dL = .Lf - .Li
                    .NonHelicalIndex = 0
                End With
                SP(i).MyPile.Li.Add(NewSection)
            Next
            Call SP(0).MyPile.ActivateSupportForStages(True, True, 2, nStages1, nStages1)
        End If
    End Sub

    Sub RedimMySupports(ByRef DS As DesignSection)
        Dim i As Integer
        ' Any existing supports are discarded and rebuilt from defaults.
        DS.PileSupports.Clear()

        Dim nST1 As Integer
        ' The upper bound is the stage count minus one, so there is one entry per stage.
        nST1 = DS.Stages.Count - 1

        ' The loop runs once, creating a single support at Z = 92 with Lfree = 40.
        For i = 0 To 0
            DS.PileSupports.Add(New MOD_PileClass.Pile)
            DS.PileSupports(i).MyPile.Type = eSupportType.FaceElement
            DS.PileSupports(i).MyPile.Index = 0
            DS.PileSupports(i).MyPile.X = 0
            DS.PileSupports(i).MyPile.Z = 92 - 10 * i
            DS.PileSupports(i).MyPile.S = 10
            DS.PileSupports(i).MyPile.Angle = 30

            ReDim DS.PileSupports(i).MyPile.IsActive(nST1)
            ReDim DS.PileSupports(i).MyPile.IsPrestressed(nST1)
            ReDim DS.PileSupports(i).MyPile.Prestress(nST1)

            DS.PileSupports(i).MyPile.EI = 100000
            DS.PileSupports(i).MyPile.EA = 100000
            DS.PileSupports(i).MyPile.Lfree = 40 - i * 5
            DS.PileSupports(i).MyPile.Lfix = 30
        Next
    End Sub
    Sub RedimMySupports(ByRef SP() As MOD_Supports.Support, ByRef DS As DesignSection)
        Dim i As Integer
        ' ReDim without Preserve throws away the old elements, leaving one fresh default support.
        ReDim SP(0)

        Dim nST1 As Integer
        nST1 = DS.Stages.Count - 1

        For i = 0 To 0
            SP(i).Type = eSupportType.FaceElement
            SP(i).Index = 0
            SP(i).WallIndex = 0
            SP(i).X = 0
            SP(i).Z = 92 - 10 * i
            SP(i).S = 10
            SP(i).Angle = 30

            ' Every per-stage flag, force and result array is resized here with an upper bound of
            ' nST1, which clears earlier values.
            ReDim SP(i).IsFixedatWall(nST1)
            ReDim SP(i).IsFixedatEnd(nST1)
            ReDim SP(i).IsActive(nST1)
            ReDim SP(i).Fx(nST1)
            ReDim SP(i).IsPrestressed(nST1)
            ReDim SP(i).Prestress(nST1)
            ReDim SP(i).AutoLength(nST1)

            ReDim SP(i).Pall(nST1)
            ReDim SP(i).Pult(nST1)

            ReDim SP(i).PallSTR(nST1)
            ReDim SP(i).PallGEO(nST1)
            ReDim SP(i).PultSTR(nST1)
            ReDim SP(i).PultGEO(nST1)
            '-------------------------------------------------------
            ReDim SP(i).ResultsExist(nST1)

            ReDim SP(i).TreatSlabAsPlug(nST1)
            ReDim SP(i).ThermalE(nST1)
            ReDim SP(i).uBottom(nST1)
            ReDim SP(i).ML(nST1)
            ReDim SP(i).MR(nST1)

            ReDim SP(i).MCFactored(nST1)
            ReDim SP(i).MLfactored(nST1)
            ReDim SP(i).MRfactored(nST1)

            ReDim SP(i).MxULTtop(nST1)

            ReDim SP(i).VL(nST1)
            ReDim SP(i).VR(nST1)
            ReDim SP(i).VLfactored(nST1)
            ReDim SP(i).VRfactored(nST1)
            ReDim SP(i).VultL(nST1)
            ReDim SP(i).VultR(nST1)

            SP(i).EI = 100000
            SP(i).EA = 100000
            SP(i).Lfree = 40 - i * 5
            SP(i).Lfix = 30
        Next
    End Sub

    Public Sub DrawExcavate(ByRef g As System.Drawing.Graphics, ByRef MyXP() As Double, ByRef MyYP() As Double, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef DS As DesignSection, ByRef MyPenColor As System.Drawing.Color)
        Dim i, i1 As Integer
        Dim MyPen As New System.Drawing.Pen(MyPenColor)
        MyPen.Width = 1
        MyPen.DashStyle = Drawing2D.DashStyle.Dash
        Dim myfont As New System.Drawing.Font("Arial", 8, Drawing.FontStyle.Regular)
        Dim myBrushColor As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
        Dim myTUTF8BrushColor As New System.Drawing.SolidBrush(System.Drawing.Color.Black)

        Dim X1, X2, Y1, Y2 As Integer
        Dim ScX, ScY As Double
        ScX = MyG.ScaleX
        ScY = MyG.ScaleY
        Try
            i1 = MyXP.GetUpperBound(0)
            ' Screen X is Xo + (x - Xmin) * ScX and screen Y is Yo + (Ymax - y) * ScY, so higher y
            ' is drawn nearer the top. For example, Ymax = 100, y = 90, ScY = 2 and Yo = 10 give Y
            ' = 30. The Double results round to Integer on assignment.
            If MyG.ReverseY Then
                ' A connecting line needs at least two points. Each segment starts where the
                ' previous one ended.
                If i1 >= 1 Then
                    Y1 = Yo + (MyG.Ymax - MyYP(0)) * ScY
                    X1 = Xo + (MyXP(0) - MyG.Xmin) * ScX
                    For i = 1 To i1
                        Y2 = Yo + (MyG.Ymax - MyYP(i)) * ScY
                        X2 = Xo + (MyXP(i) - MyG.Xmin) * ScX
                        g.DrawLine(MyPen, X1, Y1, X2, Y2)
                        X1 = X2
                        Y1 = Y2
                    Next
                End If
                ' A mark is drawn at every point using the first surface setting, even when there
                ' is only one point.
                If i1 >= 0 Then
                    For i = 0 To i1
                        Y1 = Yo + (MyG.Ymax - MyYP(i)) * ScY
                        X1 = Xo + (MyXP(i) - MyG.Xmin) * ScX
                        Call DrawMark(g, X1, Y1, DS.SurfaceSettings(0))
                    Next
                End If
            End If

        Catch expEp As Exception

        End Try
        ' Disposal sits after the Try block, so the pen, font and brushes are released even when
        ' drawing throws.
        MyPen.Dispose()
        myfont.Dispose()
        myBrushColor.Dispose()
        myTUTF8BrushColor.Dispose()
    End Sub


    Function ResultsAreShown(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef DR_Results() As Boolean) As Boolean
        ResultsAreShown = False
        Try
            ' Uncalculated sections or stages report False before any display flag is read.
            If Not DS.IsCalculated Then GoTo line10
            If Not DS.Stages(MyN).IsCalculated Then GoTo line10
            ' The first set flag returns True at once. Only the listed indices are checked. If an
            ' index is out of range before any flag is found, the exception is swallowed and the
            ' result stays False.
            If DR_Results(8) Then ResultsAreShown = True : GoTo line10 'WBs
            If DR_Results(10) Then ResultsAreShown = True : GoTo line10 'Steel
            If DR_Results(0) Then ResultsAreShown = True : GoTo line10 'Moment
            If DR_Results(1) Then ResultsAreShown = True : GoTo line10 'Vx
            If DR_Results(2) Then ResultsAreShown = True : GoTo line10 'Vy
            If DR_Results(3) Then ResultsAreShown = True : GoTo line10 'Vz
            If DR_Results(4) Then ResultsAreShown = True : GoTo line10 'Pos
            If DR_Results(6) Then ResultsAreShown = True : GoTo line10 'Deformed Wall
            If DR_Results(7) Then ResultsAreShown = True : GoTo line10
            If DR_Results(9) Then ResultsAreShown = True : GoTo line10
            If DR_Results(23) Then ResultsAreShown = True : GoTo line10
            If DR_Results(24) Then ResultsAreShown = True : GoTo line10  'P allowable
            If DR_Results(25) Then ResultsAreShown = True : GoTo line10  'P ultimate
            If DR_Results(28) Then ResultsAreShown = True : GoTo line10
            If DR_Results(29) Then ResultsAreShown = True : GoTo line10
            If DR_Results(39) Then ResultsAreShown = True : GoTo line10  'SegmentProposedLatticeModel
            ' The three ratio display flags count only when none of the indexed flags is set.
            If Show_Ratio_Combined Or Show_Ratio_Moment Or Show_Ratio_Shear Then ResultsAreShown = True
line10:
        Catch eX As Exception

        End Try
    End Function

End Module
