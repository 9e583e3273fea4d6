' Builds and runs a modal dialog for editing one support (a pile, slab or similar element) and
' writes the edits back into the global Project3D model. The first constructor only registers the
' form's controls into an XML document. The other two fill the controls, show the dialog, and copy
' values back when GetValues is set. One of those takes a support by index within a design
' section. The other takes any support object and accepts a negative section index to mean "no
' section". Both share the same order of steps: resolve the parent section, set unit labels, load
' the support into MySP and the temp material fields, fill the form, call ShowDialog, then on
' acceptance call GetSupport and the follow-up model updates. After that the form disposes itself.
Imports Elegant.Ui
Imports System.ComponentModel

Partial Public Class FRM_ModSupport
    Inherits System.Windows.Forms.Form

#Region "Creator"

    ''' <summary>
    ''' Used only to add this form's controls under the given XML node. Unlike the other overloads,
    ''' it never loads a support or shows the dialog.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call.
        AddControlFormToXml(Me, xDoc, node)

    End Sub
    ''' <summary>
    ''' Defaults to True. Only the support-element overload overwrites it, with its
    ''' OptConsiderXlimits argument, alongside the MyXmin/MyXmax range.
    ''' </summary>
    Dim OptionLimitX As Boolean = True

    ''' <summary>
    ''' Blocks inside ShowDialog until the user closes the form. The caller learns the outcome only
    ''' through ValuesAreChangedB, which is set after the dialog returns. MyCurrentSP must be a
    ''' valid index into the resolved section's Supports list.
    ''' </summary>
    Public Sub New(ByRef MyCurrentSP As Integer, MyStage As Integer, nSectionCur1 As Integer, ByRef ValuesAreChangedB As Boolean)

        ' This call is required by the Windows Form Designer.
        Elegant.Ui.RibbonLicenser.LicenseKey = "YOUR-ELEGANT-UI-LICENSE-KEY"
        InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call.
        MyStage1 = MyStage
        ' Recorded before the parent lookup, so nSectionCur first holds the caller's index and is
        ' then replaced with its parent's index.
        nSectionCur = nSectionCur1

        ' fix index to parent
        nSectionCur = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        ' Unit labels come from the section's own MyInfo here, whereas the support-element
        ' overload uses Project3D.GeneralInfo.
        UpdateMyUnits(Project3D.DesignSections(nSectionCur).MyInfo)

        ' get current support
        ' ------------------------------------------------------
        MySP = Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP)
        MySPindexNew = MyCurrentSP
        ' ------------------------------------------------------

        ' translate if necessary
        If LangNumber = 1 Then
            ' With LangNumber 1, designer texts are replaced with alternate-language strings. The
            ' combo items at positions 0 and 1 must already exist.
            SLAB_EffectI.LabelText = " Grado di incastro agli estremi (%)"
            CBX_Permanent.Items(0) = "Vincolo temporaneo"
            CBX_Permanent.Items(1) = "Vincolo permanente"
            CHK_Slab_ApplySameLoad.Text = "Applica il carico a tutte le fasi"
        End If

        ' For stage 3, a title "Support" becomes "Support, Stage: 3".
        Me.Text = Me.Text & ", Stage: " & MyStage

        ' Exceptions
        ' -------------------------
        If Not Project3D.DesignSections(nSectionCur).UseSprings Then
            LAB_ParatieBehave.Visible = False
        End If
        TXT_Rfix.Visible = True : LAB_Rfix1.Visible = True : LAB_Rfix2.Visible = True : PAN_Rfix.Visible = True
        ' Appends "3" as an exponent-like suffix. With UnitF "kN" and UnitL "m" this reads
        ' "kN/m3".
        LAB_FSUB.Text = Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & "3"

        ' layout rearrangment
        CBX_PileTypeMethod.Items.Clear()
        ' Starts at index 2, so the first two PileTypeStrings entries are never offered. If the
        ' array's upper bound is below 2, the list stays empty.
        For i = 2 To PileTypeStrings.GetUpperBound(0)
            CBX_PileTypeMethod.Items.Add(PileTypeStrings(i))
        Next

        ' stiffness correlations
        PAN_StiffnessOptions.Visible = True
        CHK_AdjustStiffness.Visible = True

        ' shared supports
        UpdateSharedSupList(Project3D.DesignSections(nSectionCur).Supports, CBX_SharedSuppIndx)

        ' print the wall identity
        ' -------------------------
        LAB_Windex.Text = LAB_Windex.Text & " " & MySP.WallIndex & ", End: " & MySP.WallIndexEnd

        ' sanity check on matching wall index
        If MySP.WallIndex > Project3D.DesignSections(nSectionCur).GetNumberOfWalls() Then
            ' Caps the wall index at the section's wall count, so the later
            ' Staging(MySP.WallIndex) lookups use an index no greater than that count.
            MySP.WallIndex = Project3D.DesignSections(nSectionCur).GetNumberOfWalls()
        End If
        ' A negative wall index is resolved here. It defaults to wall 0 and switches to wall 1
        ' only when a right wall is used and the support's X lies within that wall's [X, X+W]. For
        ' example, a wall at X=10 with W=0.5 and a support at X=10.2 gives index 1.
        If MySP.WallIndex < 0 Then
            MySP.WallIndex = 0
            If Project3D.DesignSections(nSectionCur).UseRightWall Then
                If MySP.X >= Project3D.DesignSections(nSectionCur).Staging(1).MyWall.X And MySP.X <= (Project3D.DesignSections(nSectionCur).Staging(1).MyWall.X + Project3D.DesignSections(nSectionCur).Staging(1).MyWall.W) Then
                    MySP.WallIndex = 1
                End If
            End If
        End If

        ' assign current material
        tempMatIndex = MySP.MatIndex
        tempMatType = MySP.MatType

        MyZmax = Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex).MyWall.Top
        ' The allowed elevation range starts as the wall's own span: Top=0 with L=12 gives
        ' MyZmax=0 and MyZmin=-12.
        MyZmin = MyZmax - Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex).MyWall.L

        Try

            ' With no wall elements, the range stays wall-based. Otherwise it widens to cover the
            ' elements' top and bottom at this stage. Any exception is swallowed, so the range
            ' from the step before remains.
            If Project3D.DesignSections(nSectionCur).WallElements.Count = 0 Then GoTo JumpToHere
            MyZmax = Math.Max(MyZmax, Project3D.DesignSections(nSectionCur).WallElements(0).WallElementTopCurrentStage(MyStage, Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex),
            Project3D.DesignSections(nSectionCur).WallElements, MySP.WallIndex))
            MyZmin = Math.Min(MyZmin, Project3D.DesignSections(nSectionCur).WallElements(0).WallElementBottomCurrentStage(MyStage, Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex),
            Project3D.DesignSections(nSectionCur).WallElements, MySP.WallIndex))

        Catch ex As Exception

        End Try
JumpToHere:

        ' add to support list
        Try
            ' provision for slab momnets
            CorrelationValuePicker1.YAxisTitle = CorrelationValuePicker1.YAxisTitle & " (" & Project3D.GeneralInfo.UnitF & ")"
            CorrelationValuePicker1.XAxisTitle = CorrelationValuePicker1.XAxisTitle & " (" & Project3D.GeneralInfo.UnitM & ")"
            CorrelationValuePicker1.showPanel(False)
            DGV_SLabs.Enabled = False
            ' The moment envelope is shown only for driven slab piles, and only when both this
            ' stage and the whole section are calculated. Otherwise the "no envelope" label is
            ' shown and the picker is disabled. Errors in this block leave the picker as it stood.
            If Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).Type = eSupportType.drivenslabpile And Project3D.DesignSections(nSectionCur).Stages(MyStage).IsCalculated And Project3D.DesignSections(nSectionCur).IsCalculated Then
                CorrelationValuePicker1.Visible = True
                CorrelationValuePicker1.Enabled = True
                LAB_EnvelopeNo.Visible = False
                UpdateMomentEnv(Project3D.Slabs(Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).Index), Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).Index, Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).Fx, Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).M, Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).S, Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).FS_ULT(MyStage))
            Else
                LAB_EnvelopeNo.Visible = True
                CorrelationValuePicker1.Enabled = False
            End If
        Catch ex As Exception

        End Try

        ' update heel wall
        UpdateHeelBlocks(Project3D.DesignSections(nSectionCur))

        'update form
        UpdateSupportForm(MySP, MyStage)  ' call update support form
        ' Results are read from the section's stored support at MyCurrentSP, while the form fields
        ' come from MySP.
        UpdateResults(Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP), MyStage)
        MySPIndex = MySP.Index

        ' deal with avaialbe point supports
        DisableNotApplicableItemsForTwoWalls(MySP.Type, MySP)
        ' Reads the material again after the form update and item filtering, so the temp values
        ' match MySP as it stands just before the dialog opens.
        tempMatIndex = MySP.MatIndex
        tempMatType = MySP.MatType

        ' translate slave master
        If LangNumber = 1 Then
            Me.BTN_SlaveNo.Text = "Collega ai nodi master"
            Me.BTN_SlaveYes.Text = "Collega ai nodi Slave"
            Me.Right0DegToolStripMenuItem.Text = "Destra"
            Me.Left180DegToolStripMenuItem.Text = "Sinistra"
        End If

        ' if two walls are used, allow change of X coordinateds
        If Project3D.DesignSections(nSectionCur).Staging(MySP.WallIndex).MyWall.UseRT_Wall Then
            ' Only enables X editing. Nothing here disables TXT_X when the wall is not a two-wall
            ' setup.
            TXT_X.Enabled = True
        End If

        ' slab envelopes
        If MySP.Type = eSupportType.drivenslabpile Then
            If Project3D.DesignSections(nSectionCur).ConcCodeIndex > 1 Then
                LAB_SLAB_ENVELOPES.Visible = True
            End If
        End If

        ' update spring properties
        CHK_ChangeType.Checked = True
        ' Switching on and then off raises the box's change event twice. Anything wired to it
        ' therefore runs, and the box still ends up unchecked.
        CHK_ChangeType.Checked = False

        ' translate if necessary
        If LangNumber = 1 Then
            CHK_ChangeType.Text = "Modifica tipo di supporto"
        End If

        ' display form
        ShowDialog()

        ' update support modifications
        ValuesAreChangedB = False
        ' GetValues is evaluated after ShowDialog returns. When it is false, the model is left
        ' untouched and ValuesAreChangedB stays False.
        If GetValues Then
            ValuesAreChangedB = True
            ' Form values are written into the stored support first. The length recheck,
            ' wall-index repair, waler updates and link checks below all read the updated support.
            GetSupport(Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP), MyStage)

            ' renumber supports
            Recheck_SupportLengths(Project3D.DesignSections(nSectionCur).Supports, Project3D.DesignSections(nSectionCur).Staging(0).S, Project3D.DesignSections(nSectionCur).ProjectInfo, Project3D.DesignSections(nSectionCur), Project3D)

            ' update empty wall index
            If Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).WallIndex < 0 Then
                ' If the written-back support still has a negative wall index, it takes the index
                ' resolved into MySP before the dialog was shown.
                Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).WallIndex = MySP.WallIndex
            End If

            ' update waler assigned coordinates
            Try
                ' Each waler beam bound to this support index gets its coordinates passed on again
                ' for this stage. Errors are swallowed, so a failure partway leaves earlier beams
                ' updated.
                If Project3D.DesignSections(nSectionCur).WaleBeams.Count = 0 Then GoTo JumpToHere1
                For i = 0 To Project3D.DesignSections(nSectionCur).WaleBeams.Count - 1
                    If Project3D.DesignSections(nSectionCur).WaleBeams(i).Supportindex = MyCurrentSP Then
                        Project3D.DesignSections(nSectionCur).WaleBeams(i).PassSupportCoordinates(Project3D.DesignSections(nSectionCur), MyStage, Project3D.WaleSections, i, Project3D.HydraulicWalers, Project3D.TimberWalerSections, Project3D)
                    End If
                Next
            Catch ex As Exception

            End Try
JumpToHere1:

            ' update effectiveness
            Try
                ' A value that cannot be converted to Double throws and is ignored, so
                ' MomentEffective keeps its previous value.
                Dim jEf As Double = CDbl(SLAB_EffectI.Value)
                Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).MomentEffective = jEf
            Catch ex As Exception

            End Try

            ' adjust for steep support
            If Project3D.DesignSections(nSectionCur).Supports(MyCurrentSP).SupportIsSteep Then
                ' Runs only after the edited values are saved, so the steepness test sees the new
                ' geometry.
                Project3D.DesignSections(nSectionCur).AdjustForSteepSupportWithAsk()
            End If

            ' update links
            ExamineAllLinks(nSectionCur, Project3D.DesignSections)

        End If

        ' clean up
        Me.Dispose()

    End Sub

    ' overload for support elements
    ' -----------------------------

    Public Sub New(ByRef SP As Object, MyStage As Integer, ByRef nSectionCur1 As Integer, ByRef ValuesAreChangedB As Boolean, OptEnableElev As Boolean, xMin As Double, xMax As Double, OptConsiderXlimits As Boolean,
                   OptAllowAngleChangeSlabs As Boolean, ConnectionDescribe As String)

        ' This call is required by the Windows Form Designer.
        Elegant.Ui.RibbonLicenser.LicenseKey = "YOUR-ELEGANT-UI-LICENSE-KEY"
        InitializeComponent()
        ' SP is late-bound (As Object), so every member access on it below is resolved at run
        ' time. A nSectionCur1 below zero means the support belongs to no design section, and
        ' every section-dependent step is then skipped.
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call.
        MyStage1 = MyStage
        nSectionCur = nSectionCur1

        ' fix index to parent
        If nSectionCur1 >= 0 Then
            ' The parent lookup is skipped for a negative index, so nSectionCur keeps the caller's
            ' negative value until it is normalised before ShowDialog.
            nSectionCur = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        End If
        ' Uses the project-wide units because there may be no section to take them from.
        UpdateMyUnits(Project3D.GeneralInfo)

        ' get current support
        ' ------------------------------------------------------
        MySP = SP
        ' ------------------------------------------------------

        ' translate if necessary
        If LangNumber = 1 Then
            SLAB_EffectI.LabelText = " Grado di incastro agli estremi (%)"
            CBX_Permanent.Items(0) = "Vincolo temporaneo"
            CBX_Permanent.Items(1) = "Vincolo permanente"
            CHK_Slab_ApplySameLoad.Text = "Applica il carico a tutte le fasi"
        End If

        Me.Text = Me.Text & ", Stage: " & MyStage

        ' Exceptions
        ' -------------------------
        If nSectionCur >= 0 Then
            ' Hides the behaviour label when springs are off. A non-empty ConnectionDescribe later
            ' makes it visible again with that text.
            If Not Project3D.DesignSections(nSectionCur).UseSprings Then
                LAB_ParatieBehave.Visible = False
            End If
        End If

        ' layout rearrangment
        CBX_PileTypeMethod.Items.Clear()
        For i = 2 To PileTypeStrings.GetUpperBound(0)
            CBX_PileTypeMethod.Items.Add(PileTypeStrings(i))
        Next

        ' These Rfix controls are made visible for every support, regardless of its type.
        TXT_Rfix.Visible = True : LAB_Rfix1.Visible = True : LAB_Rfix2.Visible = True : PAN_Rfix.Visible = True
        ' stiffness correlations
        PAN_StiffnessOptions.Visible = True
        CHK_AdjustStiffness.Visible = True
        ' shared supports
        If nSectionCur >= 0 Then
            UpdateSharedSupList(Project3D.DesignSections(nSectionCur).Supports, CBX_SharedSuppIndx)
        End If

        ' print the wall identity
        ' -------------------------
        LAB_Windex.Visible = False

        ' assign current material
        tempMatIndex = MySP.MatIndex
        ' As in the other overload, the material is read here and again after the form update.
        tempMatType = MySP.MatType

        If nSectionCur >= 0 Then
            ' With a section, the elevation range is the project's Top to Bottom. Without one, it
            ' falls back to a fixed ±1,000,000.
            MyZmax = Project3D.DesignSections(nSectionCur).ProjectInfo.Top
            MyZmin = Project3D.DesignSections(nSectionCur).ProjectInfo.Bottom
        Else
            MyZmax = 1000000
            MyZmin = -1000000
        End If

        ' add to support list
        ' hide unwanted parts
        CHK_ChangeType.Visible = False
        ' X limits
        OptionLimitX = OptConsiderXlimits
        ' The X range and OptionLimitX are stored here, before the dialog opens.
        MyXmin = xMin
        MyXmax = xMax

        Try
            ' provision for slab momnets
            CorrelationValuePicker1.YAxisTitle = CorrelationValuePicker1.YAxisTitle & " (" & Project3D.GeneralInfo.UnitF & ")"
            CorrelationValuePicker1.XAxisTitle = CorrelationValuePicker1.XAxisTitle & " (" & Project3D.GeneralInfo.UnitM & ")"
            CorrelationValuePicker1.showPanel(False)
            DGV_SLabs.Enabled = False
            If nSectionCur >= 0 Then
                ' Same envelope rule as the section-index overload, but it reads the late-bound SP
                ' directly instead of a Supports list entry.
                If SP.Type = eSupportType.drivenslabpile And Project3D.DesignSections(nSectionCur).Stages(MyStage).IsCalculated And Project3D.DesignSections(nSectionCur).IsCalculated Then
                    CorrelationValuePicker1.Visible = True
                    CorrelationValuePicker1.Enabled = True
                    LAB_EnvelopeNo.Visible = False
                    UpdateMomentEnv(Project3D.Slabs(SP.Index), SP.Index, SP.Fx, SP.M, SP.S, SP.FS_ULT(MyStage))
                Else
                    LAB_EnvelopeNo.Visible = True
                    CorrelationValuePicker1.Enabled = False
                End If
            Else
                LAB_EnvelopeNo.Visible = True
                CorrelationValuePicker1.Enabled = False
            End If
        Catch ex As Exception

        End Try

        'update form
        UpdateSupportForm(MySP, MyStage)  ' call update support form
        ' Unlike the section overload, results come from MySP itself.
        UpdateResults(MySP, MyStage)
        MySPIndex = MySP.Index

        ' deal with avaialbe point supports
        DisableNotApplicableItemsForTwoWalls(MySP.Type, MySP)
        ' assign current material
        tempMatIndex = MySP.MatIndex
        tempMatType = MySP.MatType

        ' translate slave master
        If LangNumber = 1 Then
            Me.BTN_SlaveNo.Text = "Collega ai nodi master"
            Me.BTN_SlaveYes.Text = "Collega ai nodi Slave"
            Me.Right0DegToolStripMenuItem.Text = "Destra"
            Me.Left180DegToolStripMenuItem.Text = "Sinistra"
        End If

        ' slab envelopes
        If MySP.Type = eSupportType.drivenslabpile Then
            If nSectionCur >= 0 Then
                If Project3D.DesignSections(nSectionCur).ConcCodeIndex > 1 Then
                    LAB_SLAB_ENVELOPES.Visible = True
                End If
            End If
        End If

        ' update spring properties
        CHK_ChangeType.Checked = True
        CHK_ChangeType.Checked = False

        ' translate if necessary
        If LangNumber = 1 Then
            CHK_ChangeType.Text = "Modifica tipo di supporto"
        End If

        ' activate X coordiantes
        TXT_X.Enabled = True
        ' X is always editable here. Z is editable only when the caller allows it, and angle
        ' editing needs OptAllowAngleChangeSlabs.
        TXT_Z.Enabled = OptEnableElev
        If OptAllowAngleChangeSlabs Then
            GRB_5.Enabled = True
            TXT_Angle.Enabled = True
        End If

        ' update link anchor info
        If ConnectionDescribe <> "" Then
            LAB_ParatieBehave.Visible = True
            LAB_ParatieBehave.Text = ConnectionDescribe
        End If

        ' flag for support element
        IsSupportElement = True
        If nSectionCur1 < 0 Then
            ' Turns any negative section index into exactly -1, so -3 becomes -1, for code that
            ' runs while the dialog is open.
            nSectionCur = -1
        End If

        ' display form
        ShowDialog()

        ' update support modifications
        ValuesAreChangedB = False
        If GetValues Then
            ValuesAreChangedB = True
            ' GetSupport writes into SP, the caller's object.
            GetSupport(SP, MyStage)
            ' allow angle change
            If OptAllowAngleChangeSlabs Then
                ' Assigns the raw text, which the late-bound Angle property converts at run time.
                ' Text that cannot be converted would raise here.
                SP.Angle = TXT_Angle.Text
            End If
            ' adjust for steep support
            If SP.SupportIsSteep AndAlso nSectionCur1 >= 0 Then
                Project3D.DesignSections(nSectionCur).AdjustForSteepSupportWithAsk()
            End If
            ' update links
            If nSectionCur1 >= 0 Then ExamineAllLinks(nSectionCur, Project3D.DesignSections)
        End If

        ' clean up
        Me.Dispose()

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Copies unit strings from MyI into the suffix labels beside the form's inputs. Composite
    ''' suffixes are built by concatenation, so UnitF "kN" and UnitD "mm" give "kN/mm" on LAB_SP1.
    ''' </summary>
    Private Sub UpdateMyUnits(MyI As MODprojectInfo.ProjectInformation)

        ' Every moment label uses UnitM, read once into MyL.
        Dim MyL As String = MyI.UnitM
        Me.LAB_SP1.Text = MyI.UnitF & "/" & MyI.UnitD
        Me.LAB_Frot.Text = MyI.UnitF & "/rad"
        Me.LAB_S1.Text = MyI.UnitS
        Me.LAB_FL1.Text = MyI.UnitWL
        Me.LAB_FL2.Text = MyI.UnitWL
        Me.LAB_WL1.Text = MyI.UnitS
        Me.LAB_F1.Text = MyI.UnitF
        Me.LAB_F2.Text = MyI.UnitF
        Me.LAB_F3.Text = MyI.UnitF
        Me.LAB_F4.Text = MyI.UnitF
        Me.LAB_F5.Text = MyI.UnitF
        Me.LAB_F6.Text = MyI.UnitF
        Me.LAB_F7.Text = MyI.UnitF
        Me.LAB_F8.Text = MyI.UnitF
        Me.LAB_F9.Text = MyI.UnitF
        Me.LAB_F10.Text = MyI.UnitF
        Me.LAB_F11.Text = MyI.UnitF
        Me.LAB_F12.Text = MyI.UnitF
        Me.LAB_F13.Text = MyI.UnitF
        Me.LAB_F14.Text = MyI.UnitF
        Me.LAB_F15.Text = MyI.UnitF
        Me.LAB_F16.Text = MyI.UnitF
        Me.LAB_F17.Text = MyI.UnitF
        Me.LAB_F22.Text = MyI.UnitF
        Me.LAB_F25.Text = MyI.UnitF
        Me.LAB_F26.Text = MyI.UnitF
        Me.LAB_M1.Text = MyL
        Me.LAB_M2.Text = MyL
        Me.LAB_M3.Text = MyL
        Me.LAB_M4.Text = MyL
        Me.LAB_M5.Text = MyL
        Me.LAB_M7.Text = MyL
        Me.LAB_M8.Text = MyL
        Me.LAB_M9.Text = MyL
        Me.LAB_M10.Text = MyL
        Me.LAB_M11.Text = MyL
        Me.LAB_M12.Text = MyL
        Me.LAB_L2.Text = MyI.UnitL
        Me.LAB_L3.Text = MyI.UnitL
        Me.LAB_L5.Text = MyI.UnitL
        Me.LAB_L6.Text = MyI.UnitL
        Me.LAB_L8.Text = MyI.UnitL
        Me.LAB_L9.Text = MyI.UnitL
        Me.LAB_L10.Text = MyI.UnitL
        Me.LAB_L11.Text = MyI.UnitL
        ' The temperature label is changed only when UnitSystem exceeds 1. Otherwise it keeps its
        ' designer text.
        If MyI.UnitSystem > 1 Then
            Me.LAB_TEMP.Text = "C"
        End If
        Me.LAB_DX20.Text = MyI.UnitD
        ' Force over force, so the label reads like "kN/kN" for a dimensionless ratio.
        Me.LAB_WL10.Text = MyI.UnitF & "/" & MyI.UnitF
        Me.LAB_F50.Text = MyI.UnitF

    End Sub

#End Region


End Class
