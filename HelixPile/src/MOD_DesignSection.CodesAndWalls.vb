Partial Module MOD_DesignSection
    Partial Public Class DesignSection
        ''' <summary>
        ''' ModeIndex is a GeneralCodeModes index (MODE_ constant, the code buttons' Tag). I_Stage -1
        ''' updates every stage.
        ''' </summary>
        Public Sub PassStructuralCodeSettingsToDS(ByVal ModeIndex As Integer, ByVal SupportType As Boolean, ByVal I_Stage As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If GeneralCodeModes Is Nothing OrElse ModeIndex < 0 OrElse ModeIndex > GeneralCodeModes.GetUpperBound(0) Then Exit Sub
            Dim GC As GeneralCodeMode = GeneralCodeModes(ModeIndex)
            If GC Is Nothing Then Exit Sub
            GC.PassCodeSettings(Me, SupportType, I_Stage, GC)
        End Sub

        ''' <summary>
        ''' Stretches the outer ground points of every stage to ProjectInfo.Left/Right (left end of the
        ''' first wall's left ground, right end of the last wall's right ground) and resets the view.
        ''' </summary>
        Public Sub ResetLeftRightLimits()
            Dim nW As Integer = Staging.Count - 1
            If nW < 0 Then Exit Sub
            For j As Integer = 0 To Staging(0).S.Count - 1
                Dim sL() As MODgraphs.Dpoint = Staging(0).S(j).SurfaceL
                If sL IsNot Nothing AndAlso sL.Length > 0 Then sL(0).X = ProjectInfo.Left
                If j > Staging(nW).S.Count - 1 Then Continue For
                Dim sR() As MODgraphs.Dpoint = Staging(nW).S(j).SurfaceR
                If sR IsNot Nothing AndAlso sR.Length > 1 Then
                    sR(sR.GetUpperBound(0)).X = ProjectInfo.Right
                ElseIf nW = 0 AndAlso sL IsNot Nothing AndAlso sL.Length > 1 Then
                    ' No right ground beyond the wall: the left ground reaches the right limit.
                    sL(sL.GetUpperBound(0)).X = ProjectInfo.Right
                End If
            Next
            MyInfo.Left = ProjectInfo.Left
            MyInfo.Right = ProjectInfo.Right
            ResetGlobalXY()
        End Sub

        ''' <summary>
        ''' Makes the items of wall Windex follow its X after a change from OldX: wall elements and
        ''' supports on that wall move by the difference, slave supports are snapped to their slave
        ''' element faces (OptCheckSupports) and the stages are rechecked (OptRecheckStages).
        ''' </summary>
        Public Sub ExamineWallItems(ByVal MyWall As MOD_WallResults.WallInstance, ByVal Windex As Integer, ByVal OldX As Double, ByVal OptRecheckStages As Boolean, ByVal OptCheckSupports As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal DSindex As Integer)
            Dim dX As Double = MyWall.X - OldX
            For Each WE As MOD_WallElements.WallElement In WallElements
                If WE.WallIndex = Windex Then
                    WE.X += dX
                    WE.Xoff = WE.X - MyWall.X
                End If
            Next
            For Each SP As MOD_Supports.Support In Supports
                If SP.WallIndex = Windex Then SP.X += dX
                If OptCheckSupports Then
                    Try
                        CheckSupportCoordinatesWithSlaveWallElements(SP, WallElements, P3.WallSections)
                    Catch ex As Exception
                    End Try
                End If
            Next
            If OptRecheckStages Then Recheck_Stages(ProjectInfo, Me, P3)
        End Sub

        ''' <summary>
        ''' True when any wall of the section is active at any stage.
        ''' </summary>
        Public Function Check_If_A_Wall_Is_Active_OneDS() As Boolean
            For w As Integer = 0 To Staging.Count - 1
                If WallIsActiveAtAnyStage(w) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' The structural wall safety factor of stage MyN (1 when the stage does not use one).
        ''' UsesBar is True when a wall of the section is a reinforced (rebar) section.
        ''' </summary>
        Public Function WallSafetyFactorUsed(ByVal MyN As Integer, ByRef UsesBar As Boolean) As Double
            UsesBar = False
            For w As Integer = 0 To Staging.Count - 1
                Try
                    Dim WS As Object = GetWallSection(w, MOD_3D_Project.Project3D)
                    If WallTypeClasses(WS.WallTypeClassIndex).UsesRebarMAT Then UsesBar = True
                Catch ex As Exception
                End Try
            Next
            If Stages(MyN).UseWallFS Then Return Stages(MyN).FS_STR_Wall
            Return 1.0
        End Function
    End Class

    ''' <summary>
    ''' Rebuilds the stage node (child 0) of design section ns in the general tree, as
    ''' Update_GenTree does, and brings the current stage into view.
    ''' </summary>
    Public Sub Update_GenTreeStages(ByRef TR As TreeView, ByVal ns As Integer, ByVal StageCur As Integer, ByRef DS() As DesignSection)
        Try
            Dim StNode As TreeNode = TR.Nodes(0).Nodes(ns).Nodes(0)
            Dim maxSTX As Integer = DS(ns).Stages.Count - 1
            StNode.Text = CStr(maxSTX) & If(LangNumber = 1, " fasi", " stages")
            StNode.Nodes.Clear()
            For StX As Integer = 0 To maxSTX
                If DS(ns).Stages(StX).Name = " " Then DS(ns).Stages(StX).Name = If(LangNumber = 1, "Fase ", "Stage ") & StX
                StNode.Nodes.Add(CStr(StX) & ": " & DS(ns).Stages(StX).Name)
                StNode.Nodes(StX).ImageIndex = 30
                StNode.Nodes(StX).SelectedImageIndex = 30
                Update_GenTreeStageAssumptions(ns, StX, DS, TR)
            Next
            If StageCur >= 0 AndAlso StageCur <= maxSTX Then StNode.Nodes(StageCur).EnsureVisible()
        Catch ex As Exception
        End Try
    End Sub
End Module
