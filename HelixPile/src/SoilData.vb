' Soil-property editor form with two constructors. One builds the form only to write its control,
' form and context-menu texts into a localization XML document. The other clones every project
' soil into a working list for editing, then shows and enables groups according to the release,
' demo and soil-spring settings. Each working clone is paired by position with its starting
' project index, kept in MyOriginalSoilNumber.
Imports System.Xml
Imports vb = Microsoft.VisualBasic

Partial Public Class SoilData
    Inherits System.Windows.Forms.Form

#Region "0. PARAMETRI DI LOCALLIZZAZIONE"
    ''' <summary>
    ''' Localization constructor: after designer and locale setup, it adds this form's texts under
    ''' node, then passes each top-level item of every context menu to RecurseToolMenuItemItemXml
    ''' with the form's element as parent.
    ''' </summary>
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        InitFormLocale(Me)

        'Add control and form text to Localization XML
        Dim xEl As XmlElement
        ' xEl is the element created for this form; all menu items are placed under it rather than
        ' directly under node.
        xEl = AddControlFormToXml(Me, xDoc, node)

        'Add tool menu items
        For Each itm As ToolStripMenuItem In CNTM_ATM.Items
            ' Every entry in each menu's Items must be a ToolStripMenuItem, because the typed loop
            ' variable casts each entry.
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_Bond.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_Cohesion.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_DR_Estimate.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_EST_AlphaH.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_EST_AlphaV.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_EST_EUR.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_EST_Evc.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_EST_EXP.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_Est_Ko.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_EST_Kx.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_EST_Kz.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_EstKa.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_EstKp.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_Eu.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_FR_Calc.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_FrCV_Clay.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        ' CNTM_FrCV_Clay1 is passed directly rather than through an Items collection, so it is
        ' handled as a single item.
        RecurseToolMenuItemItemXml(CNTM_FrCV_Clay1, xDoc, xEl)
        For Each itm As ToolStripMenuItem In CNTM_FRcv_Estimate.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_FRpeak_EstClay.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_FRpeak_Estimate.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_Gsat.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_n60.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_Poisson.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_PoissonClay.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
        For Each itm As ToolStripMenuItem In CNTM_Su_Est.Items
            RecurseToolMenuItemItemXml(itm, xDoc, xEl)
        Next
    End Sub

    Private kP_EstimateTag As Integer = -1
    Private kA_EstimateTag As Integer = -1
#End Region

#Region "1. SOIL DATA FORM MANAGEMENT"

    ''' <summary>
    ''' Working copies being edited, one clone per project soil, in project order.
    ''' </summary>
    Private MySoils As New List(Of MODsoils.Soil)
    Private CopySoilIndex As Integer = -1
    ''' <summary>
    ''' Project index each working soil came from, matched by list position; on load it is simply 0,
    ''' 1, 2, and so on.
    ''' </summary>
    Private MyOriginalSoilNumber As New List(Of Integer)
    Public UserHasClickedOK As Boolean = False

    ''' <summary>
    ''' Editing constructor: nSindex is the 1-based soil to select first, and DoNotAllowEditingB
    ''' locks only EfgGroupBox1.
    ''' </summary>
    Public Sub New(ByVal nSectionCur1 As Integer, ByVal nSindex As Integer, ByVal DoNotAllowEditingB As Boolean)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        InitFormLocale(Me)

        nSectionCur = nSectionCur1

        If ModMain.VersionRelease Then
            GRB_SoilNails.Visible = False
            GRB_SoilNails2.Visible = False
        Else
            GRB_SoilNails.Visible = True
            GRB_SoilNails.Enabled = True
            GRB_SoilNails2.Visible = True
            GRB_SoilNails2.Enabled = True
        End If

        ' Language 1 replaces the first three model labels with Italian text.
        If ModMain.LangNumber = 1 Then
            LST_Model.Items(0) = "Elasto-Plastico (Carico-Ricarico Lineare)"
            LST_Model.Items(1) = "Esponenziale"
            LST_Model.Items(2) = "Costanti k"
        End If
        ' Drops the fourth model entry, so the list must start with at least four items and ends
        ' up with one fewer.
        LST_Model.Items.RemoveAt(3)

        TOG_ShowTestData.Pressed = ModMain.Show_SoilTestData

        ' Fills the known-soil choices from indices 0 to 53, which is 54 entries.
        For KnownIndex As Integer = 0 To 53
            CBX_KnownSoil.Items.Add(MOD_KnownSoils.KnownSoil.ReturnDescription(KnownIndex))
        Next

        ' Any exception in this block shows its full text in a message box and leaves the form
        ' partly set up.
        Try
            ' Demo disables most input groups; otherwise, when soil-spring parameters are off,
            ' only the spring and modulus groups and the FRpeak and FRcv boxes are disabled.
            If ModMain.VersionDemo Then
                MsgBox("Demo version can not edit soil properties.", MsgBoxStyle.OkOnly, "DALDADEX: DEMO VERSION")
                GRBSoilData.Enabled = False
                GroupBox10.Enabled = False
                GroupBox1.Enabled = False
                EfgGroupBox1.Enabled = False
                EfgGroupBox2.Enabled = False
                EfgGroupBox3.Enabled = False
                EfgGroupBox4.Enabled = False
                EfgGroupBox8.Enabled = False
                GRB_Eload.Enabled = False
                GRB_Ereload.Enabled = False
                GRB_Springs.Enabled = False
                GRB_SubgradeModulus.Enabled = False
                TabControl2.Enabled = False
            ElseIf Not ModMain.EnableSoilSpringParameters Then
                GRB_Eload.Enabled = False
                GroupBox1.Enabled = False
                GRB_Ereload.Enabled = False
                GRB_Springs.Enabled = False
                GRB_SubgradeModulus.Enabled = False
                TXT_FRpeak.Enabled = False
                TXT_FRcv.Enabled = False
            End If

            Dim I As Integer
            ' Errors here are ignored, so if reading the unit system fails, loading goes on with
            ' the units left unchanged.
            Try
                CHK_Auto_KaKP.Checked = ModMain.Auto_SoilKP
                CHK_Caquot_KeriselKP.Checked = ModMain.Auto_SoilKP_Caquot
                UpdateSoilUnits(MOD_3D_Project.DesignSections(nSectionCur).MyInfo.UnitSystem)
            Catch ex As Exception
            End Try

            UpdateClassificationOptions()

            ' Count - 1 is the last index: 4 soils give MyNsoils = 3 and a loop over 0 to 3, while
            ' an empty list gives -1 and no iterations.
            MyNsoils = MOD_3D_Project.Project3D.Soils.Count - 1
            MODsoils.Nsoils = MOD_3D_Project.Project3D.Soils.Count - 1
            For I = 0 To MyNsoils
                ' Empty slots are filled in the project list itself before cloning, so Clone is
                ' never called on Nothing.
                If MOD_3D_Project.Project3D.Soils(I) Is Nothing Then MOD_3D_Project.Project3D.Soils(I) = New MODsoils.Soil(False)
                MyOriginalSoilNumber.Add(I)
                MySoils.Add(MOD_3D_Project.Project3D.Soils(I).Clone(False, False))
            Next

            ' Values below 1 become 1; the list selection is 0-based, so nSindex = 3 selects item
            ' 2.
            nSindex = Math.Max(nSindex, 1)
            UpdateSoilsForm(nSindex)

            TabControl1.TabPages.Remove(TabPage2)
            TabControl1.TabPages.Remove(TabPage4)

            SoilsList.SelectedIndex = nSindex - 1

            If DoNotAllowEditingB Then
                EfgGroupBox1.Enabled = False
            End If

            ' Hides both soil-nail groups whatever the release check set earlier, whenever
            ' construction reaches this point.
            GRB_SoilNails.Visible = False
            GRB_SoilNails2.Visible = False

            ' Sets the form's width to the main panel's right edge plus 5 pixels, and the OK panel
            ' to 15 pixels less than the form.
            Me.Width = PANEL_MAIN.Location.X + PANEL_MAIN.Width + 5
            PanelOk.Width = Me.Width - 15
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

#End Region

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only when disposing is true, meaning an explicit Dispose call
        ' rather than finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form

End Class
