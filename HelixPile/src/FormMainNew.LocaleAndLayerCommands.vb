' Localizes this control's menus and context-menu entries, moves or deletes the selected layer
' line, custom slope surface or pore pressure line, and keeps working copies of sliding surfaces.
' Localization runs in two passes: InitMenuItem or InitToolMenuItem is called for each menu entry
' with the control's Name as key, then PassLanguageToMenus copies the translated base
' Activate/Deactivate captions onto their From/Before/All variants. The layer commands share
' CurrentItemType and CurrentItemIndex to pick the list and the entry, work on the parent section
' given by GetMyDSparent, then call ExamineAllLinks and repaint. The surface methods copy a
' sliding surface into the tempSlopeSurface field or into a slot of tempSlopeSurfaceList, which
' ClearTemporarySurfaceList resets.
Partial Public Class FormMainNew
    Inherits System.Windows.Forms.UserControl


    Public Sub InitFormLocale()
        MOD_Localization.RecursiveInitFormLocale(Me, Me.Name)

        ' Each loop visits only the menu's direct items; any handling of deeper items is left to
        ' InitMenuItem.
        Dim CnM As MenuItem
        Dim BnM As ToolStripMenuItem

        For Each CnM In Me.ExcavationMenu.MenuItems
            InitMenuItem(CnM, Me.Name)
        Next
        For Each CnM In Me.SupportMenu.MenuItems
            InitMenuItem(CnM, Me.Name)
        Next
        For Each CnM In Me.WallMenu.MenuItems
            InitMenuItem(CnM, Me.Name)
        Next
        For Each CnM In Me.BoringsMenu.MenuItems
            InitMenuItem(CnM, Me.Name)
        Next
        For Each CnM In Me.SurchargeMenu.MenuItems
            InitMenuItem(CnM, Me.Name)
        Next
        For Each CnM In Me.LineLoadMenu.MenuItems
            InitMenuItem(CnM, Me.Name)
        Next
        For Each CnM In Me.CNTM_Right.MenuItems
            ' Separator entries carry the text "-" and are skipped.
            If CnM.Text <> "-" Then
                InitMenuItem(CnM, Me.Name)
            End If
        Next
        For Each CnM In Me.FootingMenu.MenuItems
            InitMenuItem(CnM, Me.Name)
        Next

        ' The For Each variable's type casts each item of these two strip menus to
        ' ToolStripMenuItem.
        For Each BnM In Me.BuildingMenu.Items
            InitToolMenuItem(BnM, Me.Name)
        Next
        For Each BnM In Me.CNTM_Stages.Items
            InitToolMenuItem(BnM, Me.Name)
        Next


        For Each CnM In Me.GeneralActMenu.MenuItems
            InitMenuItem(CnM, Me.Name)
        Next


        ' Must run last: it copies captions that the loops above have already translated, so
        ' calling it earlier would spread untranslated text.
        PassLanguageToMenus()

    End Sub


    Private Sub PassLanguageToMenus()
        ' Each From/Before/All variant reuses its group's base Activate or Deactivate caption, so
        ' only the base items need their own translations.
        Me.Gen_FromAct.Text = Me.Gen_Act.Text
        Me.Gen_FromDeact.Text = Me.Gen_Deact.Text
        Me.Gen_BeforeAct.Text = Me.Gen_Act.Text
        Me.Gen_BeforeDeact.Text = Me.Gen_Deact.Text
        Me.Gen_AllAct.Text = Me.Gen_Act.Text
        Me.Gen_AllDeact.Text = Me.Gen_Deact.Text


        Me.SUR_FromActivate.Text = Me.SUR_Activate.Text
        Me.SUR_FromDeactivate.Text = Me.SUR_Deactivate.Text
        Me.SUR_BeforeActivate.Text = Me.SUR_Activate.Text
        Me.SUR_BeforeDeactivate.Text = Me.SUR_Deactivate.Text
        Me.SUR_AllActivate.Text = Me.SUR_Activate.Text
        Me.SUR_AllDeactivate.Text = Me.SUR_Deactivate.Text


        Me.ActivateFromStage.Text = Me.ActivateSupport.Text
        Me.DeactivateFromStage.Text = Me.DeactivateSupport.Text
        Me.ActivateBeforeStage.Text = Me.ActivateSupport.Text
        Me.DeactivateBeforeStage.Text = Me.DeactivateSupport.Text
        Me.ActivateAllStages.Text = Me.ActivateSupport.Text
        Me.DeactivateAllStages.Text = Me.DeactivateSupport.Text

        Me.LineL_AllAct.Text = Me.LineL_Act.Text
        Me.LineL_AllDeact.Text = Me.LineL_Deact.Text
        Me.LineL_beforeAct.Text = Me.LineL_Act.Text
        Me.LineL_beforeDeact.Text = Me.LineL_Deact.Text
        Me.LineL_fromAct.Text = Me.LineL_Act.Text
        Me.LineL_fromDeact.Text = Me.LineL_Deact.Text

        Me.Foot_AllActivate.Text = Me.Foot_Activate.Text
        Me.Foot_AllDeactivate.Text = Me.Foot_Deactivate.Text
        Me.Foot_FromActivate.Text = Me.Foot_Activate.Text
        Me.Foot_FromDeactivate.Text = Me.Foot_Deactivate.Text
        Me.Foot_BeforeActivate.Text = Me.Foot_Activate.Text
        Me.Foot_BeforeDeactivate.Text = Me.Foot_Deactivate.Text

    End Sub

    ''' <summary>
    ''' Runs on the same three clicks as the handlers below; it converts the sender's Tag through a
    ''' string to an Integer, and a Tag that is not numeric raises an exception here.
    ''' </summary>
    Public Function CNTM_LayerLines_ActLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) As Integer _
        Handles Layer_SendBack.Click, Layer_BringFront.Click, Layer_Delete.Click
        Return CInt(CStr(sender.tag))
    End Function

    Public Sub Layer_BringFrontClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Layer_BringFront.Click
        ' Any runtime error, such as an index out of range, jumps to L0 and ends the handler with
        ' no message and no repaint.
        On Error GoTo L0


        Dim AA As Integer
        Dim BB As Integer
        Dim nSoil As Integer
        Dim nSection As Integer
        ' Edits go to the parent section returned by GetMyDSparent, while the stage index is read
        ' from the current section.
        nSection = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        nSoil = Project3D.DesignSections(nSectionCur).StageCur


        ' CurrentItemType selects the list: 10 layer lines, 11 the stage's custom slope surfaces,
        ' 12 pore pressure lines.
        AA = CurrentItemIndex
        BB = AA + 1
        ' BB is clamped to the last index; with 3 items and AA = 2, BB = Min(3, 2) = 2, so the
        ' move below is skipped.
        If CurrentItemType = 10 Then BB = Math.Min(BB, Project3D.DesignSections(nSection).LayerLines.Count - 1)
        If CurrentItemType = 11 Then BB = Math.Min(BB, Project3D.DesignSections(nSection).Stages(nSoil).CustomSlopeSurface.Count - 1)
        If CurrentItemType = 12 Then BB = Math.Min(BB, Project3D.DesignSections(nSection).PorePressureLines.Count - 1)
        If BB > AA Then

            ' MoveWithinArray is called on the element at BB and is given the whole list with the
            ' source and target positions.
            If CurrentItemType = 10 Then Project3D.DesignSections(nSection).LayerLines(BB).MoveWithinArray(Project3D.DesignSections(nSection).LayerLines, AA, BB)
            If CurrentItemType = 11 Then Project3D.DesignSections(nSection).Stages(nSoil).CustomSlopeSurface(BB).MoveWithinArray(Project3D.DesignSections(nSection).Stages(nSoil).CustomSlopeSurface, AA, BB)
            If CurrentItemType = 12 Then Project3D.DesignSections(nSection).PorePressureLines(BB).MoveWithinArray(Project3D.DesignSections(nSection).PorePressureLines, AA, BB)

            ' After a move, links across sections are examined again, then this control and its
            ' parent form are repainted.
            ExamineAllLinks(nSection, Project3D.DesignSections)

            Me.Invalidate()
            Me.ParentForm.Invalidate()
        End If
L0:
    End Sub

    Public Sub Layer_SendBackClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Layer_SendBack.Click
        On Error GoTo L0


        Dim AA As Integer
        Dim BB As Integer
        Dim nSoil As Integer
        Dim nSection As Integer
        nSoil = Project3D.DesignSections(nSectionCur).StageCur
        nSection = GetMyDSparent(Project3D.DesignSections, nSectionCur)

        AA = CurrentItemIndex
        ' With AA = 0, Max gives BB = 0 and nothing moves; for a type other than 10 to 12 the
        ' links are still examined and the view repainted.
        BB = AA - 1
        BB = Math.Max(BB, 0)
        If BB < AA Then

            If CurrentItemType = 10 Then Project3D.DesignSections(nSection).LayerLines(BB).MoveWithinArray(Project3D.DesignSections(nSection).LayerLines, AA, BB)
            If CurrentItemType = 11 Then Project3D.DesignSections(nSection).Stages(nSoil).CustomSlopeSurface(BB).MoveWithinArray(Project3D.DesignSections(nSection).Stages(nSoil).CustomSlopeSurface, AA, BB)
            If CurrentItemType = 12 Then Project3D.DesignSections(nSection).PorePressureLines(BB).MoveWithinArray(Project3D.DesignSections(nSection).PorePressureLines, AA, BB)

            ExamineAllLinks(nSection, Project3D.DesignSections)

            Me.Invalidate()
            Me.ParentForm.Invalidate()
        End If
L0:
    End Sub


    Public Sub Layer_DeleteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Layer_Delete.Click
        On Error GoTo L0

        Dim AA As Integer
        Dim nSoil As Integer
        nSoil = Project3D.DesignSections(nSectionCur).StageCur
        ' This fresh SurfaceLine only serves to call DeleteFromArray; it is not kept after the
        ' handler ends.
        Dim tempObj As ModBorings.SurfaceLine = New ModBorings.SurfaceLine
        Dim nSection As Integer
        nSection = GetMyDSparent(Project3D.DesignSections, nSectionCur)



        AA = CurrentItemIndex

        ' Type 11, custom slope surfaces, has no delete branch here, so deleting one does nothing.
        If CurrentItemType = 10 Then
            tempObj.DeleteFromArray( _
            Project3D.DesignSections(nSection).LayerLines, _
            AA)
            ' If DeleteFromArray leaves the list as Nothing, custom line mode is switched off.
            If Project3D.DesignSections(nSection).LayerLines Is Nothing Then
                Project3D.DesignSections(nSection).UseCustomLineMode = False
            End If
            ExamineAllLinks(nSection, Project3D.DesignSections)

            Me.ParentForm.Invalidate()
        End If

        ' Pore pressure lines are deleted the same way, but UseCustomLineMode stays unchanged.
        If CurrentItemType = 12 Then
            tempObj.DeleteFromArray( _
            Project3D.DesignSections(nSection).PorePressureLines, _
            AA)
            ExamineAllLinks(nSection, Project3D.DesignSections)
            Me.ParentForm.Invalidate()
        End If

L0:
    End Sub

    ' this function copies current depend stage properties into current. 
    '  This should be done before main slope stabilty calculations are started
    Public Sub SetTemporarySurfaceForAutoIteration(ByVal C As Object)

        ' newSurface is only used to call Copy and CopySlices; both calls receive C and the
        ' class-level tempSlopeSurface field.
        Dim newSurface As MOD_SlopeStabl.SlidingSurface = New MOD_SlopeStabl.SlidingSurface

        ' The CType in the With statement raises an exception when C is not a SlidingSurface, even
        ' though the block uses none of its members.
        With CType(C, MOD_SlopeStabl.SlidingSurface)
            newSurface.Copy(C, tempSlopeSurface)
            newSurface.CopySlices(C, tempSlopeSurface)
        End With
    End Sub

    Public Sub SetTemporarySurfaceForAutoIteration(ByVal C As Object, ByVal indx As Integer)

        ' This local shadows the tempSlopeSurface field, so the field is untouched by this
        ' overload.
        Dim tempSlopeSurface As MOD_SlopeStabl.SlidingSurface = New MOD_SlopeStabl.SlidingSurface

        ' The loop runs from Count - 1 to indx: with an empty list and indx = 0 it adds two
        ' entries, so indx is a valid slot afterwards; reading Count also needs the list to exist.
        If (tempSlopeSurfaceList.Count - 1 < indx) Then
            For i As Integer = tempSlopeSurfaceList.Count - 1 To indx
                tempSlopeSurfaceList.Add(New MOD_SlopeStabl.SlidingSurface)
            Next
        End If

        With CType(C, MOD_SlopeStabl.SlidingSurface)

            ' Copies C into the slot at indx and leaves the other slots as they were.
            tempSlopeSurface.Copy(C, tempSlopeSurfaceList(indx))
            tempSlopeSurface.CopySlices(C, tempSlopeSurfaceList(indx))
        End With
    End Sub
    ''' <summary>
    ''' Replaces the list with a new empty one; any reference to the old list keeps its contents,
    ''' and the indexed overload relies on a list being present.
    ''' </summary>
    Public Sub ClearTemporarySurfaceList()
        tempSlopeSurfaceList = New System.Collections.Generic.List(Of MOD_SlopeStabl.SlidingSurface)
    End Sub
End Class
