' This partial form edits the seismic settings of one construction stage. It loads them into its
' controls, shows them in a modal dialog and writes them back. Each numeric constructor fills the
' controls with Update_CalcForm, shows the dialog and disposes the form before returning, so the
' caller only has to construct it. If GetValues is set after the dialog closes, GetCalcData saves
' the edits. The XML constructor shows nothing and only adds the form and its context-menu items
' under a node of a supplied document. The private subs without parameters set which groups and
' options each calculation method enables, and some of them read PARATIE_OKB, which the
' constructors copy from the design section's UseSprings flag.
Partial Public Class FRM_SeismicNew
    Inherits System.Windows.Forms.Form

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        ' This call is required by the designer.
        InitializeComponent()
        InitFormLocale()

        ' AddControlFormToXml returns the node that receives the item trees of all seven context
        ' menus below.
        Dim flowNode = AddControlFormToXml(Me, xDoc, node)
        ' Each context menu is handled the same way, one top-level item per call, and all its
        ' items go under the shared flowNode.
        For Each item As ToolStripMenuItem In CNTM_Abase.Items
            RecurseToolMenuItemItemXml(item, xDoc, flowNode)
        Next
        For Each item As ToolStripMenuItem In CNTM_Importance.Items
            RecurseToolMenuItemItemXml(item, xDoc, flowNode)
        Next
        For Each item As ToolStripMenuItem In CNTM_R.Items
            RecurseToolMenuItemItemXml(item, xDoc, flowNode)
        Next
        For Each item As ToolStripMenuItem In CNTM_S.Items
            RecurseToolMenuItemItemXml(item, xDoc, flowNode)
        Next
        For Each item As ToolStripMenuItem In CNTM_Stopo.Items
            RecurseToolMenuItemItemXml(item, xDoc, flowNode)
        Next
        For Each item As ToolStripMenuItem In CNTM_VmaxByAmax.Items
            RecurseToolMenuItemItemXml(item, xDoc, flowNode)
        Next
        For Each item As ToolStripMenuItem In ContextMenuStrip1.Items
            RecurseToolMenuItemItemXml(item, xDoc, flowNode)
        Next
    End Sub

    'CONSTRUCTOR CON OUTPUT SeismicA
    Public Sub New(ByVal MyN As Integer, ByVal EditRight As Boolean, ByVal EditBoth As Boolean, ByVal nDES As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call

        EditRight1 = EditRight
        EditBoth1 = EditBoth
        EFG7_UserEQ.Visible = False

        ' nDS starts as the requested section and is replaced by the result of GetMyDSparent.
        ' Stage loading, saving and link checks use that resolved section, but the UseSprings test
        ' just below still reads section nDES.
        Dim nDS As Integer = nDES

        '*************************************************
        nDS = MOD_DesignSection.GetMyDSparent(Project3D.DesignSections, nDS)
        ' MyDSnumber keeps the resolved section index for the rest of the form's life.
        MyDSnumber = nDS
        '*************************************************


        If Project3D.DesignSections(nDES).UseSprings Then
            PARATIE_OKB = True
        Else
            PARATIE_OKB = False
        End If

        ' Controls are filled before the dialog opens, so stage MyN must exist in section nDS.
        Update_CalcForm(Project3D.DesignSections(nDS).Stages(MyN), Project3D.DesignSections(nDS))
        MyWindex = 0

        ' A LangNumber of 1 gives the Italian caption suffix, and any other value gives the
        ' English one.
        If ModMain.LangNumber = 1 Then
            Me.Text = Me.Text & " per entrambe le paratie"
        Else
            Me.Text = Me.Text & " for Both Walls"
        End If

        ' MyWindex holds -1 while this dialog is open, whereas the section-object constructor sets
        ' 1.
        MyWindex = -1
        ' Unit labels come from the project's general units: accelerations get "/sec2" appended
        ' and velocities "/sec".
        LAB_Amax.Text = Project3D.GeneralInfo.UnitL & "/sec2"
        LAB_Vmax.Text = Project3D.GeneralInfo.UnitL & "/sec"
        LAB_DX1.Text = Project3D.GeneralInfo.UnitD
        LAB_S1.Text = Project3D.GeneralInfo.UnitS
        LAB_S2.Text = Project3D.GeneralInfo.UnitS
        Label13.Text = Project3D.GeneralInfo.UnitL
        Label14.Text = Project3D.GeneralInfo.UnitD
        ' IsUpdatingB is cleared after every loading step and just before the dialog opens.
        IsUpdatingB = False

        ' ShowDialog blocks until the user closes the form, and only then is GetValues read to
        ' decide whether to save.
        ShowDialog()

        If GetValues Then
            ' Any exception from GetCalcData is shown to the user, and ExamineAllLinks then
            ' does not run.
            Try
                GetCalcData(MyN, EditRight, EditBoth, Project3D.DesignSections(nDS))
                ' The links of the whole section list are examined only after a successful save
                ' into the resolved section.
                ExamineAllLinks(nDS, Project3D.DesignSections)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If


        ' Dispose runs inside the constructor, so the object handed back to the caller is already
        ' disposed.
        Dispose()

    End Sub

    'CONSTRCUTOR SEISMIC B
    Friend Sub New(ByVal MyN As Integer, ByVal EditRight As Boolean, ByVal EditBoth As Boolean, ByVal DS As DesignSection)

        ' This call is required by the designer.
        InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call

        EditRight1 = EditRight
        EditBoth1 = EditBoth
        EFG7_UserEQ.Visible = False

        'BLOCCO CHECKBOX PARATIE
        If DS.UseSprings Then
            PARATIE_OKB = True
        Else
            PARATIE_OKB = False
        End If

        ' This constructor takes the section object directly and does no parent lookup; Nst
        ' records the stage index.
        Update_CalcForm(DS.Stages(MyN), DS)
        MyWindex = 1
        Nst = MyN

        LAB_Amax.Text = Project3D.GeneralInfo.UnitL & "/sec2"
        LAB_Vmax.Text = Project3D.GeneralInfo.UnitL & "/sec"
        LAB_DX1.Text = Project3D.GeneralInfo.UnitD
        LAB_S1.Text = Project3D.GeneralInfo.UnitS
        LAB_S2.Text = Project3D.GeneralInfo.UnitS
        Label13.Text = Project3D.GeneralInfo.UnitL
        Label14.Text = Project3D.GeneralInfo.UnitD

        IsUpdatingB = False

        ShowDialog()

        If GetValues Then
            Try
                ' This path saves into DS only and does not call ExamineAllLinks afterwards.
                GetCalcData(MyN, EditRight, EditBoth, DS)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If


        Dispose()

    End Sub

    '-----------------------------------------------------------------------------
    'SUBROUTINES
    '-----------------------------------------------------------------------------

    Private Sub Update_CalcForm(ByRef MyST As Stage, ByRef DS As DesignSection)
        '---
        ' CARICA DATI
        CH_UseEQ.Checked = MyST.EQ_Use
        ' Stage values are assigned straight to Text properties and rely on Visual Basic's
        ' implicit conversion to string.
        TXT_EQ_Ptop.Text = MyST.EQ_Utop
        TXT_EQ_Pbot.Text = MyST.EQ_Ubot
        TXT_EQ_Ztop.Text = MyST.EQ_Ztop
        TXT_EQ_Zbot.Text = MyST.EQ_Zbot
        TXT_EQ_Ru.Text = MyST.EQ_Ru
        ' EQ_kFlag values 1, 0 and -1 select pervious, impervious and automatic water. Any other
        ' value leaves all three buttons unchanged.
        If MyST.EQ_kFlag = 1 Then
            RB_EQ_Pervious.Checked = True
        ElseIf MyST.EQ_kFlag = 0 Then
            RB_EQ_Impervious.Checked = True
        ElseIf MyST.EQ_kFlag = -1 Then
            RB_EQwatAuto.Checked = True
        End If
        TXT_Ax.Text = MyST.EQ_ax
        TXT_Ay.Text = MyST.EQ_ay
        TXT_EQ_B.Text = MyST.EQ_B
        TXT_AxBase.Text = MyST.EQ_aHbase
        TXT_EQ_S.Text = MyST.EQ_S
        TXT_EQ_I.Text = MyST.EQ_Gamma
        TXT_EQ_R.Text = MyST.EQ_R
        TXT_EQ_St.Text = MyST.EQ_St
        TXT_EQ_Dx.Text = MyST.EQ_DXallowDes
        TXT_aMax.Text = MyST.EQ_aMax
        TXT_Vmax.Text = MyST.EQ_vMax
        TXT_VmaxByAmax.Text = MyST.EQ_VmaxByAmax

        ' The Ru box and its label show only for sections that use springs, and the method subs
        ' may change this later.
        LAB_EQ_ExcessRu.Visible = DS.UseSprings
        TXT_EQ_Ru.Visible = DS.UseSprings
        RB_EQ_Impervious.Visible = True
        RB_EQ_Pervious.Visible = True

        If MyST.EQ_Hexc Then
            RB_EQtoHexc.Checked = True
        Else
            RB_EQtoBottom.Checked = True
        End If

        ' EQ_Method is used as a list index, so the stored numbers must match the item order of
        ' CBX_Method. This line has no Try around it.
        CBX_Method.SelectedIndex = MyST.EQ_Method
        CHK_EQ_UseCodeAx.Checked = MyST.EQ_UseCodeAx
        LST_EQ_Code.Enabled = MyST.EQ_UseCodeAx
        LST_EQ_SoilClass.Enabled = MyST.EQ_UseCodeAx

        CHK_EQ_UseCustomTrapezoi.Checked = MyST.EQ_UseCustomTrapezoid
        TXT_EQ_TrapezoidTop.Text = MyST.EQ_TrapTopPercent

        ' No value is ever assigned to args, so the handlers called below receive Nothing as their
        ' EventArgs.
        Dim args As EventArgs
        Try
            ' The soil class list is rebuilt for the stored code before the code and class are
            ' selected. A failure here is ignored and loading goes on.
            UpdateSoilTypeClassForCode(MyST.EQ_CodeIndex, LST_EQ_SoilClass)
        Catch ex As Exception
        End Try
        LST_EQ_Code.SelectedIndex = MyST.EQ_CodeIndex
        ' The code text is taken from the item at the same index, so an EQ_CodeIndex outside the
        ' list throws here with no Try around it.
        LST_EQ_Code.Text = LST_EQ_Code.Items(MyST.EQ_CodeIndex)
        Try
            ' Soil type is matched by text, and any error in setting it is swallowed.
            LST_EQ_SoilClass.Text = MyST.EQ_SoilType
        Catch ex As Exception
        End Try

        Try
            If MyST.EQ_WallIsRigid = False Then
                RB_Wall_Flexible.Checked = True
            Else
                RB_Wall_Rigid.Checked = True
            End If
        Catch ex As Exception
        End Try

        Try
            ' For values 1 to 3 the handler is also called directly, because setting Checked on a
            ' button that is already checked raises no CheckedChanged, so dependent controls would
            ' otherwise stay stale. Value 0 calls no handler.
            Select Case MyST.EQ_Rmethod
                Case 0
                    RB_R_User.Checked = True
                Case 1
                    RB_R_BuildingCode.Checked = True
                    RB_R_BuildingCode_Click(RB_R_BuildingCode, args)
                Case 2
                    RB_R_LiaoWhitman.Checked = True
                    RB_R_LiaoWhitman_CheckedChanged(RB_R_LiaoWhitman, args)
                Case 3
                    RB_R_RichardsElms.Checked = True
                    RB_R_RichardsElms_CheckedChanged(RB_R_RichardsElms, args)
            End Select
        Catch ex As Exception
        End Try

        Try
            ' The wall height is copied even when it is not custom; an empty box would stop
            ' GetCalcData at EQ_Hwall.
            TXT_Hwall.Text = MyST.EQ_Hwall
            TXT_ITA_aFactor.Text = MyST.EQ_ITA_alpha
            TXT_ITA_bFactor.Text = MyST.EQ_ITA_beta
            TXT_ITA_Us.Text = MyST.EQ_ITA_Us
        Catch ex As Exception
        End Try
        ' From here on the assignments sit outside any Try, so a bad stored value stops the whole
        ' load.
        CHK_IncludeWallInertia.Checked = MyST.EQ_UseWallInertia
        CHK_ItaManual.Checked = MyST.EQ_UseCustomHwall
        TXT_EQ_Fo.Text = MyST.EQ_Fo
        CHK_EQ_HydroPressures.Checked = MyST.EQ_HydroDynamic_UsePressures
        CHK_IgnoreFreeWaterHydrodynamic.Checked = MyST.EQ_IgnoreFreeWaterHydrodynamic
        ' MononobeFormulation is also used directly as an index and must lie within the items of
        ' CBX_MO_Formulation.
        CBX_MO_Formulation.SelectedIndex = MyST.MononobeFormulation


    End Sub

    Private Sub RB_SemiRigid_CheckedChanged()

        EFG_Water.Enabled = False
        EFG_Depth.Enabled = True
        TXT_EQ_B.Enabled = True
        EFG7_UserEQ.Visible = False
        TXT_EQ_B.Enabled = True

        ' bOK is always False here, so the water options stay visible but disabled and the Ru box
        ' and label end up hidden.
        Dim bOK As Boolean = False

        RB_EQ_Impervious.Visible = True
        RB_EQ_Pervious.Visible = True

        RB_EQ_Impervious.Enabled = bOK
        RB_EQ_Pervious.Enabled = bOK
        LAB_EQ_ExcessRu.Visible = False
        RB_EQwatAuto.Enabled = False

        TXT_EQ_Ru.Enabled = bOK
        TXT_EQ_Ru.Visible = bOK
        LAB_EQ_ExcessRu.Visible = bOK
        ' When code accelerations are used and code index 1 is selected, B is fixed at 1 and
        ' locked. The same rule is repeated in two other method subs.
        If (CHK_EQ_UseCodeAx.Checked = True And LST_EQ_Code.SelectedIndex = 1) Then ' tierru code selected
            TXT_EQ_B.Enabled = False
            TXT_EQ_B.Text = 1
        End If
        ' The GRB3 groups are enabled only for a flexible wall; otherwise they keep whatever state
        ' they had before.
        If RB_Wall_Flexible.Checked = True Then
            GRB3.Enabled = True
            GRB3B.Enabled = True
            GRB3C.Enabled = True
        End If
    End Sub

    Private Sub RB_RichardsShi_CheckedChanged()

        EFG_Water.Enabled = True
        EFG_Depth.Enabled = True
        TXT_EQ_B.Enabled = True
        EFG7_UserEQ.Visible = False
        RB_EQwatAuto.Enabled = False


        ' With bOK set to True, this method enables and shows the pervious, impervious and
        ' automatic water options and the Ru box.
        Dim bOK As Boolean = True

        RB_EQ_Impervious.Visible = True
        RB_EQ_Pervious.Visible = True

        RB_EQ_Impervious.Enabled = bOK
        RB_EQ_Pervious.Enabled = bOK

        ' MOD_06_07_2022
        RB_EQwatAuto.Enabled = bOK
        RB_EQwatAuto.Visible = bOK

        TXT_EQ_Ru.Enabled = bOK
        TXT_EQ_Ru.Visible = bOK
        LAB_EQ_ExcessRu.Visible = bOK

        If (CHK_EQ_UseCodeAx.Checked = True And LST_EQ_Code.SelectedIndex = 1) Then ' tierru code selected
            TXT_EQ_B.Enabled = False
            TXT_EQ_B.Text = 1
        End If
        If RB_Wall_Flexible.Checked = True Then
            GRB3.Enabled = True
            GRB3B.Enabled = True
            GRB3C.Enabled = True
        End If
    End Sub

    Private Sub RB_WoodAutomatic_CheckedChanged()
        ' MOD_06_07_2022
        EFG_Water.Enabled = True
        EFG_Water.Visible = True
        RB_EQ_Impervious.Visible = True
        RB_EQ_Pervious.Enabled = True
        RB_EQ_Impervious.Enabled = True
        RB_EQ_Pervious.Visible = True

        RB_EQ_Pervious.Enabled = True
        TXT_EQ_Ru.Visible = True
        TXT_EQ_Ru.Enabled = True
        LAB_EQ_ExcessRu.Visible = True
        EFG_Depth.Enabled = True
        TXT_EQ_B.Enabled = True
        EFG7_UserEQ.Visible = False
        RB_EQwatAuto.Enabled = True

        If (CHK_EQ_UseCodeAx.Checked = True And LST_EQ_Code.SelectedIndex = 1) Then ' tierru code selected
            TXT_EQ_B.Enabled = False
            TXT_EQ_B.Text = 1
        End If

        'MOD_06_07_2022
        GRB3.Enabled = True
        GRB3B.Enabled = False
        GRB3C.Enabled = False

    End Sub

    Private Sub RB_BuildingCode_CheckedChanged()
        ' This method turns off the water and depth groups and the B box and changes no water
        ' option.
        EFG_Water.Enabled = False
        EFG_Depth.Enabled = False
        TXT_EQ_B.Enabled = False
        EFG7_UserEQ.Visible = False
        If RB_Wall_Flexible.Checked = True Then
            GRB3.Enabled = True
            GRB3B.Enabled = True
            GRB3C.Enabled = True
        End If
    End Sub

    ' MOD_06_07_2022
    Private Sub RB_WoodManual_CheckedChanged()
        EFG_Water.Enabled = True
        EFG_Depth.Enabled = False
        TXT_EQ_B.Enabled = False
        EFG7_UserEQ.Visible = True
        EFG7_UserEQ.Enabled = True

        ' The automatic water option is not allowed to stay selected here. It is switched to
        ' pervious and then re-enabled only when PARATIE_OKB is set.
        If (RB_EQwatAuto.Checked = True) Then
            RB_EQwatAuto.Checked = False
            RB_EQwatAuto.Enabled = False
            RB_EQ_Pervious.Checked = True
        End If

        RB_EQwatAuto.Enabled = PARATIE_OKB
        Label22.Visible = PARATIE_OKB

        RB_EQ_Impervious.Visible = True
        RB_EQ_Pervious.Enabled = True
        RB_EQ_Impervious.Enabled = True
        RB_EQ_Pervious.Enabled = True

        ' Availability of the Ru box and its label follows PARATIE_OKB, i.e. the springs flag of
        ' the section.
        TXT_EQ_Ru.Enabled = PARATIE_OKB
        LAB_EQ_ExcessRu.Visible = PARATIE_OKB
    End Sub
    Private Sub RB_UserEQ()
        EFG_Water.Enabled = True
        EFG_Depth.Enabled = False
        TXT_EQ_B.Enabled = False
        EFG7_UserEQ.Visible = True
        EFG7_UserEQ.Enabled = True

        If (RB_EQwatAuto.Checked = True) Then
            RB_EQwatAuto.Checked = False
            RB_EQwatAuto.Enabled = False
            RB_EQ_Pervious.Checked = True
        End If

        RB_EQwatAuto.Enabled = PARATIE_OKB
        Label22.Visible = PARATIE_OKB

        RB_EQ_Impervious.Visible = True
        RB_EQ_Pervious.Enabled = True
        RB_EQ_Impervious.Enabled = True
        RB_EQ_Pervious.Enabled = True

        ' Unlike the manual Wood method, this one always disables Ru whatever PARATIE_OKB holds.
        TXT_EQ_Ru.Enabled = False
        LAB_EQ_ExcessRu.Visible = False

        ' For a flexible wall only GRB3 stays usable, and for a rigid wall the three groups keep
        ' their previous state.
        If RB_Wall_Flexible.Checked = True Then
            GRB3.Enabled = True
            GRB3B.Enabled = False
            GRB3C.Enabled = False
        End If
    End Sub
    Private Sub RB_MononobeOkabe_CheckedChanged()
        EFG_Water.Enabled = True
        EFG_Depth.Enabled = True
        ' B stays disabled here whatever code is selected, unlike the methods that lock it to 1
        ' only for code index 1.
        TXT_EQ_B.Enabled = False
        EFG7_UserEQ.Visible = False
        RB_EQwatAuto.Enabled = False

        Dim bOK As Boolean = True

        RB_EQ_Impervious.Visible = True
        RB_EQ_Pervious.Visible = True

        RB_EQ_Impervious.Enabled = bOK
        RB_EQ_Pervious.Enabled = bOK

        ' MOD_06_07_2022
        RB_EQwatAuto.Enabled = bOK
        RB_EQwatAuto.Visible = bOK

        ' MOD_06_07_2022
        Label22.Visible = False
        TXT_EQ_Ru.Enabled = bOK
        TXT_EQ_Ru.Visible = bOK

        '***************************************
        'MOD_02_09_2021
        PANEL_Ru.Visible = False
        LAB_EQ_ExcessRu.Visible = bOK
        '***************************************

        If RB_Wall_Flexible.Checked = True Then
            GRB3.Enabled = True
            GRB3B.Enabled = True
            GRB3C.Enabled = True
        End If
    End Sub

End Class
