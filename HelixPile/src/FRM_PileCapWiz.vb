''' <summary>
''' Collects pile cap geometry, pile type and spacing in a modal dialog, then asks a design
''' section's PileCapWizard to build the footing and stores it in that section. Each constructor
''' fills unit labels, defaults and pile lists, then shows the form with ShowDialog, which blocks
''' until the form is hidden. LaunchWiz runs only when OK set GetVals, so all work finishes before
''' the constructor returns. The shape combo drives which dimension panels UpdateMyDims shows, and
''' the pile radio buttons toggle which pile list is visible.
''' </summary>
Public Class FRM_PileCapWiz

  ''' <summary>
  ''' Set to True only by the OK button, so cancel or closing the window leaves it False and no
  ''' footing is built.
  ''' </summary>
  Public GetVals As Boolean

  ''' <summary>
  ''' Looks up the design section by index in MOD_3D_Project.DesignSections; the other constructors
  ''' receive the section itself.
  ''' </summary>
  Public Sub New(ByRef DSindx As Integer, ByVal OptAddAsNew As Boolean, ByRef FTindx As Integer)

    InitializeComponent()

    Dim MyProjInfo As MODprojectInfo.ProjectInformation = MOD_3D_Project.GeneralInfo()
    UpdateUnits(MyProjInfo)

    ' Checking this raises its CheckedChanged handler, showing the general pile list, and moving
    ' the shape index off its initial -1 calls UpdateMyDims(0) for the rectangular panels.
    RB_RegularPiles.Checked = True
    CBX_Shape.SelectedIndex = 0
    UpdatePileSecs()



    ' When this changes the state, the handler disables PAN_PILE_SEC so the section's own pile is
    ' used.
    CHK_UseDSpile.Checked = True
    Me.ShowDialog()
    If GetVals Then
      Call LaunchWiz(MOD_3D_Project.DesignSections(DSindx), OptAddAsNew, FTindx)
    Else
      Exit Sub
    End If


  End Sub

  Friend Sub New(ByRef DS As MOD_DesignSection.DesignSection, ByVal OptAddAsNew As Boolean, ByRef FTindx As Integer)

    InitializeComponent()
    Dim MyProjInfo As MODprojectInfo.ProjectInformation = MOD_3D_Project.GeneralInfo()
    UpdateUnits(MyProjInfo)

    RB_RegularPiles.Checked = True
    CBX_Shape.SelectedIndex = 0
    UpdatePileSecs()


    CHK_UseDSpile.Checked = True
    Me.ShowDialog()
    If GetVals Then
      Call LaunchWiz(DS, OptAddAsNew, FTindx)
    Else
      Exit Sub
    End If

  End Sub

  ''' <summary>
  ''' Same flow as the other constructors, but pre-fills the cap size and centre from the caller.
  ''' </summary>
  Friend Sub New(ByRef DS As MOD_DesignSection.DesignSection,
                 ByVal OptAddAsNew As Boolean,
                 ByRef FTindx As Integer,
                 ByRef bxx As Double,
                 ByRef byy As Double,
                 ByRef xc As Double,
                 ByRef yc As Double)

    InitializeComponent()
    Dim MyProjInfo As MODprojectInfo.ProjectInformation = MOD_3D_Project.GeneralInfo()
    UpdateUnits(MyProjInfo)

    'desplegar las coordenadas del pilote
    TXT_Bx.Text = bxx
    TXT_By.Text = byy
    TXT_X.Text = xc
    TXT_Y.Text = yc

    RB_RegularPiles.Checked = True
    CBX_Shape.SelectedIndex = 0
    UpdatePileSecs()

    CHK_UseDSpile.Checked = True
    Me.ShowDialog()
    If GetVals Then
      Call LaunchWiz(DS, OptAddAsNew, FTindx)
    Else
      Exit Sub
    End If

  End Sub

  ''' <summary>
  ''' Text boxes are converted implicitly to numbers, so non-numeric text throws here before any
  ''' footing is changed.
  ''' </summary>
  Private Sub LaunchWiz(ByRef DS As MOD_DesignSection.DesignSection, ByVal OptAddAsNew As Boolean, ByRef ftIndx As Integer)
    Dim nx As Integer = TXT_nX.Text
    Dim ny As Integer = TXT_nY.Text

    'pilecap geometry
    Dim Bx As Double = TXT_Bx.Text
    Dim By As Double = TXT_By.Text
    Dim Chamfer As Double = TXT_Chamfer.Text
    Dim rads As Double = TXT_Radius.Text
    Dim z As Double = TXT_Z.Text
    Dim xc As Double = TXT_X.Text
    Dim yc As Double = TXT_Y.Text
    'pile
    Dim lpile As Double = TXT_Lpile.Text

    ' The checks run in order, so a later checked button wins; with none of the three checked, pt
    ' stays -1 and is passed on as is.
    Dim pt As Integer = -1  ' 1 for helical, 0 for regular, 2 for STONEC

    If RB_Helical.Checked Then
      pt = 1
    End If
    If RB_RegularPiles.Checked Then
      pt = 0
    End If
    If RB_STONEC.Checked Then
      pt = 2
    End If
    ' Combo indexes equal collection indexes because UpdatePileSecs adds names in collection order
    ' to empty lists. With no stone column picked, the first one is used.
    Dim PileIndex As Integer = CBX_HelicalPile.SelectedIndex
    ' With stone columns picked and none selected, index -1 becomes 0; other types pass
    ' SelectedIndex, which stays -1 when the list is empty.
    Dim PileSecIndex As Integer = If(pt = 2, Math.Max(CBX_STONEC.SelectedIndex, 0), CBX_GenPileSec.SelectedIndex)

    'grab spacing terms
    Dim dIn As Double = CBX_PileSpacing.Text

    Dim MyPileCap As MOD_Footings.Footing = DS.PileCapWizard(CBX_Shape.SelectedIndex,
                                                             rads,
                                                             Bx,
                                                             By,
                                                             z,
                                                             nx,
                                                             ny,
                                                             Chamfer,
                                                             dIn,
                                                             xc,
                                                             yc,
                                                             CHK_UseDSpile.Checked,
                                                             lpile,
                                                             pt,
                                                             PileIndex,
                                                             PileSecIndex,
                                                             CHK_UsePileSpacing.Checked)

    ' A Nothing result leaves the section's footings untouched.
    If MyPileCap Is Nothing Then Exit Sub

    Dim T As Double = TXT_T.Text
    MyPileCap.T = T
    ' L is always twice the thickness, for example T = 1 gives L = 2.
    MyPileCap.L = T * 2
    If MyPileCap.Name = "" Then MyPileCap.Name = "New pile cap"

    ' Adding as new replaces every existing footing with the single new cap.
    If OptAddAsNew Then
      DS.Footings.Clear()
      DS.Footings.Add(MyPileCap)
    Else
      ' With zero or one footing the cap replaces the list; otherwise the footing at ftIndx is
      ' passed to Copy and the list keeps its length.
      If DS.Footings.Count <= 1 Then
        DS.Footings.Clear()
        DS.Footings.Add(MyPileCap)
      Else
        MyPileCap.Copy(DS.Footings(ftIndx), True, False)
      End If
    End If

    'update 
    DS.ResizeForPileCaps()

  End Sub

  ''' <summary>
  ''' Items are appended without clearing, which keeps combo indexes equal to collection indexes
  ''' only because each constructor calls this once on fresh lists.
  ''' </summary>
  Private Sub UpdatePileSecs()

    'Shows the available piles for the cross-sections to the user

    Dim i As Integer, j As Integer

    'add helical anchors
    If MOD_3D_Project.HelicalAnchors IsNot Nothing Then
      For i = 0 To MOD_3D_Project.HelicalAnchors.Count - 1
        CBX_HelicalPile.Items.Add(MOD_3D_Project.HelicalAnchors(i).Name)
      Next i
    End If
    'add general piles
    If MOD_3D_Project.NonHelicalSections.Count > 0 Then
      For j = 0 To MOD_3D_Project.NonHelicalSections.Count - 1
        CBX_GenPileSec.Items.Add(MOD_3D_Project.NonHelicalSections(j).Name)
      Next j
    End If
    'stonecs to cbx_STONEC combobox
    For Each myStoneC As MOD_StoneColumn.StoneColumn In MOD_3D_Project.Project3D.StoneColumnSections
      CBX_STONEC.Items.Add(myStoneC.Name)
    Next
    ' Setting index 0 on an empty list throws, so it is only set when the list has entries.
    If CBX_HelicalPile.Items.Count > 0 Then CBX_HelicalPile.SelectedIndex = 0
    If CBX_GenPileSec.Items.Count > 0 Then CBX_GenPileSec.SelectedIndex = 0

  End Sub

  Private Sub RB_RegularPiles_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_RegularPiles.CheckedChanged
    CBX_GenPileSec.Visible = RB_RegularPiles.Checked
  End Sub

  Private Sub RB_Helical_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Helical.CheckedChanged
    CBX_HelicalPile.Visible = RB_Helical.Checked
  End Sub

#Region "Update dims and Units"
  ''' <summary>
  ''' Maps the shape index to visible panels: 0 shows size and pile counts, 2 size and chamfer, 1, 3
  ''' and 4 radius, 5 the user panel; any other index hides them all.
  ''' </summary>
  Private Sub UpdateMyDims(ByRef MyShape As Integer)

    Dim useRect As Boolean,
      useRad As Boolean,
      useChamf As Boolean,
      useUsr As Boolean,
      useNxy As Boolean
    Select Case MyShape
      Case 1, 3, 4
        useRad = True
      Case 0
        useRect = True
        useNxy = True
      Case 2
        useRect = True
        useChamf = True
      Case 5
        useUsr = True
    End Select
    PAN_DIM_RECT.Visible = useRect
    PAN_DIM_RAD.Visible = useRad
    PAN_DIM_USER.Visible = useUsr
    PAN_DIM_CHAMFER.Visible = useChamf
    PAN_PILES_RECT.Visible = useNxy
    ' Round shapes always show spacing; rectangular ones only when the checkbox is ticked, e.g.
    ' shape 2 unticked shows no spacing panel.
    PAN_PILE_SPACE.Visible = useRad OrElse (useRect AndAlso CHK_UsePileSpacing.Checked)
    CHK_UsePileSpacing.Visible = useRect

  End Sub

  Private Sub UpdateUnits(ByRef MyI As MODprojectInfo.ProjectInformation)
    LAB_L1.Text = MyI.UnitL
    LAB_L2.Text = MyI.UnitL
    LAB_L3.Text = MyI.UnitL
    LAB_L4.Text = MyI.UnitL
    LAB_L5.Text = MyI.UnitL
    '
    LAB_L9.Text = MyI.UnitL
    LAB_L10.Text = MyI.UnitL
    LAB_L12.Text = MyI.UnitL
    LAB_L13.Text = MyI.UnitL

    ' Unit system 1 keeps the designer's default values; any other system gets these defaults.
    If MOD_3D_Project.GeneralInfo.UnitSystem <> 1 Then
      TXT_Bx.Text = 10
      TXT_By.Text = 10
      TXT_T.Text = 1
      TXT_Radius.Text = 5
      TXT_Chamfer.Text = 1
    End If

  End Sub

  Private Sub CBX_Shape_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_Shape.SelectedIndexChanged
    'Update form with available shape options
    With CBX_Shape
      UpdateMyDims(.SelectedIndex)
    End With
  End Sub
#End Region

  ''' <summary>
  ''' When the section's own pile is used, the manual pile section panel is disabled.
  ''' </summary>
  Private Sub CHK_UseDSpile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_UseDSpile.CheckedChanged
    'update user input pile options
    Dim flg As Boolean = Not CHK_UseDSpile.Checked
    PAN_PILE_SEC.Enabled = flg
  End Sub

  Private Sub RB_NoPile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_NoPile.CheckedChanged
    ' Choosing no piles hides the whole spacing group.
    GRB_PILE_SPACE.Visible = Not RB_NoPile.Checked
  End Sub

  Private Sub BTNok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNok.Click
    GetVals = True
    ' Hiding the modal form ends ShowDialog, returning control to the constructor.
    Me.Hide()
  End Sub

  Private Sub BTNcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNcancel.Click
    Me.Hide()
  End Sub

  Private Sub CHK_UsePileSpacing_CheckedChanged(ByVal sender As Object, e As EventArgs) Handles CHK_UsePileSpacing.CheckedChanged
    ' The checkbox is visible only for rectangular shapes, so this is the route by which the user
    ' toggles spacing for them.
    PAN_PILE_SPACE.Visible = CHK_UsePileSpacing.Checked
  End Sub

  Private Sub RB_STONEC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_STONEC.CheckedChanged
    CBX_STONEC.Visible = RB_STONEC.Checked
  End Sub

End Class
