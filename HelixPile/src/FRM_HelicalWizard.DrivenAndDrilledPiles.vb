' Handles the non-helical pile types in the pile wizard. The type radio buttons show or hide tabs
' and input panels and preset the three formulation combo boxes. WizardpileNH then reads the
' checked type and calls one builder. Each builder clears Pile.Li and NonHelicalSections and adds
' one section object, referenced by a single Lsection that spans Lfree + Lfix. UpdateNH_Labels
' must fill the material combo boxes first, because the builders index project materials and
' Rebars by the combos' SelectedIndex. UpdatePileSecDrawing renders MyPile1 into MyBMP for the
' preview tab.
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.Office.Crypto
Imports DevExpress.XtraLayout.Customization
Imports DevExpress.XtraRichEdit.Model.History
Imports DevExpress.XtraSpreadsheet.Model.History
Imports HelixPile.InterfaceAdditionalFunctions
Imports HelixPile.MOD_PileClass
Imports HelixPile.MOD_SteelBeams
Partial Public Class FRM_HelicalWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Opens the torque profile dialog for the current design section. The profile combo is rebuilt
    ''' only when GetValues returns True, so closing the dialog without accepting leaves the list as
    ''' it was.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim FRMsetups As New FRM_TorqueProfiles(nDesignSection, 0)
        If FRMsetups.GetValues Then
            Update_TorqueProfileListElegant(CBX_TorqueProfile, TorqueInstallationProfiles)
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the preview from the current inputs. SetTempHelicalPile runs before the extents are
    ''' read, so Lfree and Lfix are up to date. The vertical range pads the pile by MyInfo.Right at
    ''' both ends: Right = 2, Lfree = 1 and Lfix = 10 give Top = 2 and Bottom = -13. Under On Error
    ''' Resume Next, a step that raises an error is skipped and the rest still runs, so PBX can end
    ''' up showing a partly drawn bitmap.
    ''' </summary>
    Private Sub UpdatePileSecDrawing()
        On Error Resume Next
        Dim g As Graphics = Graphics.FromImage(MyBMP)
        SetTempHelicalPile()
        MyInfo.Top = MyInfo.Right
        MyInfo.Bottom = -MyPile1.Lfree - MyPile1.Lfix() - MyInfo.Right
        Dim DrawingSettings As GraphSetting
        DrawingSettings.Xmax = MyInfo.Right
        DrawingSettings.Xmin = MyInfo.Left
        DrawingSettings.Ymax = MyInfo.Top
        DrawingSettings.Ymin = MyInfo.Bottom
        DrawingSettings.UseAutoScale = True
        DrawingSettings.UseAutoScaleX = True
        DrawingSettings.UseAutoScaleY = True
        DrawingSettings.ReverseY = True
        ' All three auto-scale flags and ReverseY are set before this call, so the scales are
        ' fitted to the picture box size with Y growing downward.
        SetDrawingScales(DrawingSettings, PBX.Width, PBX.Height)
        g.Clear(PBX.BackColor)
        ' Forces a vertical orientation, S = 1 and an active first element, so the preview does
        ' not depend on how the pile was last placed.
        MyPile1.MyPile.Angle = 90
        MyPile1.MyPile.S = 1
        MyPile1.MyPile.IsActive(0) = True
        ' Helical piles draw from the Htemp entry at the pile's Index. Other piles draw from
        ' TempNonHelicalSections, which the builders below fill.
        If MyPile1.IsHelical() Then
            MyPile1.Draw(g, Htemp(MyPile1.MyPile.Index), 0, 0, 0, DrawingSettings, MyInfo, False, 255, False, 0, MyFontMedium)

            MyPile1.MyPile.DrawDimensions(g, Htemp(MyPile1.MyPile.Index), 0, 0, 0, DrawingSettings, MyInfo, False, 255, False, 0, MyFontMedium)
        Else
            MyPile1.MyPile.drawNH(g, TempNonHelicalSections, 0, 0, 0, DrawingSettings, MyInfo, False, 255, False, 0, MyFontMedium)
            MyPile1.MyPile.drawdimensionsNH(g, TempNonHelicalSections, 0, 0, 0, DrawingSettings, MyInfo, False, 255, False, 0, MyFontMedium)
        End If

        ' The bitmap is assigned only after both draw calls, so the picture box shows the finished
        ' frame.
        PBX.Image = MyBMP
    End Sub
    ''' <summary>
    ''' The preview is only refreshed when the user enters tab index 3. It is not redrawn on every
    ''' input change.
    ''' </summary>
    Private Sub TAB_SELECTED_INDEX_CHANGED(sender As Object, e As EventArgs) Handles TAB_WIZ.SelectedIndexChanged
        If (TAB_WIZ.SelectedIndex = 3) Then

            UpdatePileSecDrawing()

        End If
    End Sub

    ''' <summary>
    ''' Shared by both type radio buttons. Exactly one of isHelical and isNonHelical ends up True,
    ''' and everything is derived from the current Checked state, so firing once for the button
    ''' being cleared and once for the button being set gives the same final layout.
    ''' </summary>
    Private Sub RB_Type_HelicalPile_CheckedChanged(sender As Object, e As EventArgs) Handles RB_TYPE_COMMON.CheckedChanged, RB_Type_HelicalPile.CheckedChanged
        Dim isHelical As Boolean
        Dim isNonHelical As Boolean

        If RB_Type_HelicalPile.Checked = True Then
            isHelical = True
        Else
            isNonHelical = True
        End If

        If isHelical Then
            If Not TBC_PileTypes.TabPages.Contains(TAB_PT_HELICAL) Then
                TBC_PileTypes.TabPages.Add(TAB_PT_HELICAL)
            End If
            If Not TAB_WIZ.TabPages.Contains(TabPage8) Then
                TAB_WIZ.TabPages.Add(TabPage8)
                ' Removing and re-adding TabPage10 moves it to the end, so it stays after the
                ' newly added TabPage8.
                TAB_WIZ.TabPages.Remove(TabPage10)
                TAB_WIZ.TabPages.Add(TabPage10)
            End If
        Else
            If TBC_PileTypes.TabPages.Contains(TAB_PT_HELICAL) Then
                TBC_PileTypes.TabPages.Remove(TAB_PT_HELICAL)
            End If

        End If
        PAN_MAX_SHAFT_R.Visible = isHelical
        If isNonHelical Then


            If Not TBC_PileTypes.TabPages.Contains(TAB_PT_NONHELICAL) Then
                TBC_PileTypes.TabPages.Add(TAB_PT_NONHELICAL)
            End If
            If TAB_WIZ.TabPages.Contains(TabPage8) Then
                TAB_WIZ.TabPages.Remove(TabPage8)

            End If
            ' Only moves off index 0 when it is still selected, so a non-zero choice the user made
            ' is kept. The helical branch below always resets to 0.
            If CBX_AcceptanceCriteria.SelectedIndex = 0 Then
                CBX_AcceptanceCriteria.SelectedIndex = 3
            End If

        Else
            If TBC_PileTypes.TabPages.Contains(TAB_PT_NONHELICAL) Then
                TBC_PileTypes.TabPages.Remove(TAB_PT_NONHELICAL)
            End If

            CBX_AcceptanceCriteria.SelectedIndex = 0
        End If
        GroupBox2.Visible = isHelical
        CBX_PILE_SECTION.Visible = isHelical
        BTN_SEC_Edit.Visible = isHelical
        ' Called last so the formulation combos follow the final pile type.
        UpdateGEOresMethods(RB_Type_HelicalPile.Checked)


    End Sub
    ''' <summary>
    ''' Shared by every non-helical type button. Each flag starts False except
    ''' GeneralConcreteVariableSection. Only the branch for the checked button raises flags, and
    ''' each flag then drives one panel. Timber is the only type that hides PAN_CONC_TAP. Some
    ''' branches also preset TXT_NRtop (6, 10, 1, 10); the other types leave its text unchanged.
    ''' </summary>
    Private Sub RB_PT_DRIVEN_H_CheckedChanged(sender As Object, e As EventArgs) Handles RB_PT_DRIVEN_PIPE.CheckedChanged, RB_PT_DRIVEN_H.CheckedChanged, RB_PT_DRIVEN_RC.CheckedChanged, RB_PT_DRILL_RC.CheckedChanged, RB_PT_DRILL_PIPE.CheckedChanged, RB_PT_MICROPILE.CheckedChanged, RB_PT_DRILL_BELLED.CheckedChanged, RB_PT_CAISSON_RC.CheckedChanged, RB_PT_CAISSON_H.CheckedChanged, RB_PT_DRIVEN_TAPERED.CheckedChanged, RB_PT_DRIVEN_TIMBER.CheckedChanged
        Dim HasPipeOptions As Boolean
        Dim HasCasing As Boolean
        Dim HasConc As Boolean
        Dim HasRebar As Boolean
        Dim HasSteelH As Boolean
        Dim HasLcasing As Boolean
        Dim HasLbond As Boolean
        Dim HasLbelled As Boolean
        Dim HasTapered As Boolean
        Dim GeneralConcreteVariableSection As Boolean = True
        Dim HasTimber As Boolean
        Dim IsDrilledCFA As Boolean
        Dim IsDrilledInDisp As Boolean
        If RB_PT_DRIVEN_H.Checked Then
            HasSteelH = True
            HasPipeOptions = True
            HasPipeOptions = True
        ElseIf RB_PT_DRIVEN_PIPE.Checked Then
            HasCasing = True
            HasPipeOptions = True
        ElseIf RB_PT_DRIVEN_TAPERED.Checked Then

            HasCasing = True
            HasPipeOptions = True
            HasTapered = True
        ElseIf RB_PT_DRIVEN_TIMBER.Checked Then
            HasCasing = False
            HasTimber = True
            HasPipeOptions = True
            GeneralConcreteVariableSection = False
            HasTapered = True
        ElseIf RB_PT_DRIVEN_RC.Checked Then
            HasConc = True
            HasRebar = True
        ElseIf RB_PT_DRILL_PIPE.Checked Then
            HasConc = True
            HasCasing = True
        ElseIf RB_PT_DRILL_RC.Checked Then
            HasConc = True
            HasRebar = True
            IsDrilledCFA = True
            IsDrilledInDisp = True
            TXT_NRtop.Text = 6
        ElseIf RB_PT_DRILL_BELLED.Checked Then
            HasConc = True
            HasRebar = True
            HasLbelled = True
            TXT_NRtop.Text = 10
        ElseIf RB_PT_MICROPILE.Checked Then
            HasConc = True
            HasRebar = True
            HasCasing = True
            HasLcasing = True
            HasLbond = True
            TXT_NRtop.Text = 1
        ElseIf RB_PT_CAISSON_H.Checked Then
            HasSteelH = True
            HasCasing = True
            HasLcasing = True
            HasConc = True
            HasLbond = True
        ElseIf RB_PT_CAISSON_RC.Checked Then
            HasConc = True
            HasRebar = True
            HasCasing = True
            HasLcasing = True
            HasLbond = True
            TXT_NRtop.Text = 10
        End If
        ' With no type checked, every panel except PAN_CONC_TAP is hidden.
        PAN_Casing.Visible = HasCasing
        PAN_Conc.Visible = HasConc
        PAN_Lcasing.Visible = HasLcasing
        PAN_STEEL_BM.Visible = HasSteelH
        Panel_Rebars_Top.Visible = HasRebar

        PAN_Lbond.Visible = HasLbond
        PAN_TAPERED.Visible = HasTapered
        PAN_CONC_TAP.Visible = GeneralConcreteVariableSection
        PAN_TIMBER_PILE.Visible = HasTimber
        CHK_IsCFA.Visible = IsDrilledCFA
        CHK_IsDrilledInDisp.Visible = IsDrilledInDisp
        CHK_TipIsPlugged.Visible = HasPipeOptions
        CHK_FILL_PIPE.Visible = HasPipeOptions
        PAN_BELLED.Visible = HasLbelled
        ' Refreshes the formulation combos, since they depend on the pile type and on the CFA and
        ' displacement check boxes.
        UpdateGEOresMethods(RB_Type_HelicalPile.Checked)
    End Sub
    ''' <summary>
    ''' Maps the pile type to indexes for three combo boxes, each starting at 0. Helical gives 0, 0,
    ''' 1. Driven H, pipe and RC give 5, 5, 4. Drilled pipe, drilled RC, belled, micropile and both
    ''' caissons give 4, 4, 3. Tapered and timber match no branch and keep 0, 0, 0. Each index must
    ''' exist in its combo's items, or the assignment at the end throws.
    ''' </summary>
    Private Sub UpdateGEOresMethods(ByRef IsHelical As Boolean)
        Dim CAP_FORM As Integer = 0
        Dim CRED_FORM As Integer = 0
        Dim CYLIN_FORM As Integer = 0
        If IsHelical = False Then

            If RB_PT_DRIVEN_H.Checked Then
                CAP_FORM = 5
                CRED_FORM = 5
                CYLIN_FORM = 4
            Else

                If RB_PT_DRIVEN_PIPE.Checked Then
                    CAP_FORM = 5
                    CRED_FORM = 5
                    CYLIN_FORM = 4
                End If

                If RB_PT_DRIVEN_RC.Checked Then
                    CAP_FORM = 5
                    CRED_FORM = 5
                    CYLIN_FORM = 4
                ElseIf RB_PT_DRILL_PIPE.Checked Then
                    CAP_FORM = 4
                    CRED_FORM = 4
                    CYLIN_FORM = 3
                ElseIf RB_PT_DRILL_RC.Checked Then
                    CAP_FORM = 4
                    CRED_FORM = 4
                    CYLIN_FORM = 3
                    ' Drilled RC with CFA checked gives 3, 3, 2.
                    If CHK_IsCFA.Checked Then
                        CAP_FORM = 3
                        CRED_FORM = 3
                        CYLIN_FORM = 2

                    End If
                    ' Checked after CFA, so when both boxes are ticked the result is 3, 3, 6.
                    If CHK_IsDrilledInDisp.Checked Then
                        CAP_FORM = 3
                        CRED_FORM = 3
                        CYLIN_FORM = 6

                    End If
                ElseIf RB_PT_DRILL_BELLED.Checked Then
                    CAP_FORM = 4
                    CRED_FORM = 4
                    CYLIN_FORM = 3
                ElseIf RB_PT_MICROPILE.Checked Then
                    CAP_FORM = 4
                    CRED_FORM = 4
                    CYLIN_FORM = 3
                ElseIf RB_PT_CAISSON_H.Checked Then
                    CAP_FORM = 4
                    CRED_FORM = 4
                    CYLIN_FORM = 3
                ElseIf RB_PT_CAISSON_RC.Checked Then
                    CAP_FORM = 4
                    CRED_FORM = 4
                    CYLIN_FORM = 3
                End If
            End If
        Else
            CAP_FORM = 0
            CRED_FORM = 0
            CYLIN_FORM = 1
        End If
        CBX_Formulation.SelectedIndex = CAP_FORM
        CBX_Creductions.SelectedIndex = CRED_FORM
        CBX_CylinderMethod.SelectedIndex = CYLIN_FORM
    End Sub
    ''' <summary>
    ''' Writes the project units into the input labels and fills the material combos. Items are
    ''' added in list order, so a combo index equals the index into the matching project material
    ''' list, which the builders rely on. A combo gets a selection only when its list is non-empty.
    ''' </summary>
    Private Sub UpdateNH_Labels(ByRef MyI As ProjectInformation)
        LAB_DX4.Text = MyI.UnitD
        LAB_DX5.Text = MyI.UnitD
        LAB_DX6.Text = MyI.UnitD
        LAB_DX10.Text = MyI.UnitD
        LAB_Fy1.Text = MyI.UnitFy
        LAB_Fy2.Text = MyI.UnitFy
        LAB_Fy3.Text = MyI.UnitFy
        LAB_Fy4.Text = MyI.UnitFy
        LAB_Fy5.Text = MyI.UnitFy
        LAB_L9.Text = MyI.UnitL
        LAB_L21.Text = MyI.UnitL
        Dim i As Integer
        If Project3D.Concrete.Count > 0 Then
            For i = 0 To Project3D.Concrete.Count - 1

                CBX_Fc.Items.Add(Concrete(i).Fc)
                CBX_Fc2.Items.Add(Concrete(i).Fc)

            Next
            CBX_Fc.SelectedIndex = 0
            CBX_Fc2.SelectedIndex = 0
        End If
        If Project3D.Steel.Count > 0 Then
            For i = 0 To Project3D.Steel.Count - 1

                CBX_FyCasing.Items.Add(Steel(i).Fb)
                CBX_STEEL_H_Fy.Items.Add(Steel(i).Fb)
            Next
            CBX_FyCasing.SelectedIndex = 0
            CBX_STEEL_H_Fy.SelectedIndex = 0
        End If

        If Project3D.RebarSteel.Count > 0 Then
            For i = 0 To Project3D.RebarSteel.Count - 1


                CBX_FyREB.Items.Add(RebarSteel(i).Fc)

            Next
            CBX_FyREB.SelectedIndex = 0
        End If
        ' Starts TXT_NRtop at 1 before any type button presets it.
        TXT_NRtop.Text = 1


        ' The beam list follows the design section's size standard.
        UpdateBeamListFromDataBase(CBX_STEEL_H_SEC, DesignSections(nDesignSection).SizeStandard, ReadMetricSteelMemberDatabase, False, True, ReadCanadianSteelMemberDatabase)
        UploadARebarCBX(CBX_Rtop, Rebars(), 0, 0)


    End Sub
    ''' <summary>
    ''' If a yield strength was typed that is not in a list (SelectedIndex &lt; 0 with non-empty
    ''' text), the first material is overwritten with it and renamed. For example, typing 60 gives
    ''' RebarSteel(0).Fb = 60 and Name "Grade 60". The combo is then pointed at index 0 so the
    ''' builders read a valid index. After that, exactly one builder runs for the checked type; with
    ''' none checked, the pile is left as it was.
    ''' </summary>
    Friend Sub WizardpileNH(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object), ByRef DS As DesignSection)
        Dim RebarIndex As Integer
        Dim SteelIndex As Integer
        If CBX_FyREB.SelectedIndex < 0 Then
            If CBX_FyREB.Text <> "" Then
                RebarIndex = 0
                Project3D.RebarSteel(RebarIndex).Fb = CBX_FyREB.Text
                Project3D.RebarSteel(RebarIndex).Name = "Grade " & RebarSteel(RebarIndex).Fb
                CBX_FyREB.SelectedIndex = 0
            End If
        End If
        If CBX_FyCasing.SelectedIndex < 0 Then
            If CBX_FyCasing.Text <> "" Then
                SteelIndex = 0
                Project3D.Steel(SteelIndex).Fb = CBX_FyCasing.Text
                Project3D.Steel(SteelIndex).Name = "Grade " & Steel(SteelIndex).Fb
                CBX_FyCasing.SelectedIndex = 0
            End If
        End If

        If RB_PT_DRIVEN_H.Checked Then


            WizardpileDrivenH(Pile, CBX_STEEL_H_SEC.Text, NonHelicalSections)
        ElseIf RB_PT_DRIVEN_PIPE.Checked Then


            WizardpileDrivenPipe(Pile, NonHelicalSections)


        ElseIf RB_PT_DRIVEN_RC.Checked Then


            WizardpileDrivenRC(Pile, NonHelicalSections)
        ElseIf RB_PT_DRILL_PIPE.Checked Then


            WizardpileDrilledPipe(Pile, NonHelicalSections)
        ElseIf RB_PT_DRILL_RC.Checked Then


            WizardpileDrilledRC(Pile, NonHelicalSections)
        ElseIf RB_PT_DRILL_BELLED.Checked Then


            WizardpileDrilledRCbelled(Pile, NonHelicalSections)


        ElseIf RB_PT_MICROPILE.Checked Then

            WizardpileMicroPile(Pile, NonHelicalSections)


        ElseIf RB_PT_CAISSON_H.Checked Then

            WizardpileCaissonH(Pile, CBX_STEEL_H_SEC.Text, NonHelicalSections)


        ElseIf RB_PT_CAISSON_RC.Checked Then

            WizardpileCaissonRC(Pile, NonHelicalSections)

        ElseIf RB_PT_DRIVEN_TAPERED.Checked Then

            WizardpileTapered(Pile, NonHelicalSections)

        ElseIf RB_PT_DRIVEN_TIMBER.Checked Then

            WizardpileTimber(Pile, NonHelicalSections)
        End If
        ' When the test holds, the drawing extents are rebuilt with a 10% margin around the pile
        ' length. Lfree + Lfix = 20 gives Bottom = -22, Left = -11 and Right = 11. MyInfo copies
        ' these, and Top is copied unchanged.
        If DS.ProjectInfo.Bottom < Pile.Lfree + Pile.Lfix Then
            DS.ProjectInfo.Bottom = -1.1 * (Pile.Lfree + Pile.Lfix)
            DS.ProjectInfo.Left = -1.1 * (Pile.Lfree + Pile.Lfix) / 2
            DS.ProjectInfo.Right = 1.1 * (Pile.Lfree + Pile.Lfix) / 2
            DS.MyInfo.Bottom = DS.ProjectInfo.Bottom
            DS.MyInfo.Left = DS.ProjectInfo.Left
            DS.MyInfo.Right = DS.ProjectInfo.Right
            DS.MyInfo.Top = DS.ProjectInfo.Top
        End If


    End Sub
    ''' <summary>
    ''' Builds a single steel H section. The segment label includes the list count taken before the
    ''' list is cleared, for example "Driven H Pile0" on an empty list. The section name is replaced
    ''' by the database designation only when the lookup succeeds.
    ''' </summary>
    Friend Sub WizardpileDrivenH(ByRef Pile As Helical_Pile, ByRef sectionName As String, ByRef NonHelicalSections As List(Of Object))
        Dim S As Lsection


        Pile.GeneralType = Definitions.PILETYPE_GEOTECH.COM
        Pile.UseBelledCaisson = False
        Dim segment As New SteelVarSec("Driven H Pile" & NonHelicalSections.Count)


        Dim I As MOD_SteelBeams.SteelBeam
        I.Fy = CBX_STEEL_H_Fy.Text

        If GetSteelBeamFromDataBaseNew(sectionName, I, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True) Then

            segment.Name = I.DES
        End If
        segment.WizardInput(0, 0, I, False)
        segment.ParametrizationConcreteSection()
        Pile.Li.Clear()
        NonHelicalSections.Clear()
        ' Created with index 0, then repointed at the last entry. That is always 0 here, because
        ' the list was just cleared and holds only this segment.
        S = New Lsection(Pile.Lfree + Pile.Lfix, 0)
        Pile.Li.Add(S)
        NonHelicalSections.Add(segment)

        Pile.Li(Pile.Li.Count - 1).NonHelicalIndex = NonHelicalSections.Count - 1
        ' The driven builders (H, pipe, RC) set 2; the drilled builders set 1, 5 or 6.
        Pile.PileInstallMethod = 2
    End Sub
    ''' <summary>
    ''' Builds a steel pipe from the casing diameter and wall thickness. Its yield strength comes
    ''' from the same combo as the H pile.
    ''' </summary>
    Friend Sub WizardpileDrivenPipe(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object))
        Dim S As Lsection
        Pile.GeneralType = Definitions.PILETYPE_GEOTECH.COM
        Pile.UseBelledCaisson = False
        Dim segment As New SteelVarSec("Driven Pipe Pile" & NonHelicalSections.Count)
        Dim I As MOD_SteelBeams.SteelBeam
        I.Fy = CBX_STEEL_H_Fy.Text
        CalculateSteelbeamPipe(I, TXT_Dcasing.Text, TXT_Tcasing.Text)

        ' The default name is φ, then D, then "x", then t, built from the raw text. When
        ' LAB_DIP_PILE holds text, the name and E come from BM instead.
        segment.Name = GREEK_PHI & TXT_Dcasing.Text & "x" & TXT_Tcasing.Text

        If LAB_DIP_PILE.Text <> "" Then

            segment.Name = BM.Name
            I.Name = LAB_DIP_PILE.Text
            I.DES = I.DES
            I.E = BM.E
        End If
        segment.WizardInput(0, 0, I, CHK_FILL_PIPE.Checked)
        segment.HasConcrete = CHK_FILL_PIPE.Checked
        ' A filled pipe uses the inner diameter for its concrete core: D = 0.3 with tP = 0.01
        ' gives 0.28.
        If segment.HasConcrete Then
            segment.D = I.D - 2 * I.tP
        End If
        segment.ParametrizationConcreteSection()
        Pile.Li.Clear()
        NonHelicalSections.Clear()
        ' Falls back to a name built from the computed pipe properties if the segment name came
        ' out empty.
        If segment.Name = "" Then
            segment.Name = GREEK_PHI & I.D & "x" & I.tP
        End If
        NonHelicalSections.Add(segment)
        Dim Sindex As Integer = NonHelicalSections.Count - 1

        S = New Lsection(Pile.Lfree + Pile.Lfix, Sindex)
        Pile.Li.Add(S)
        Pile.PileInstallMethod = 2
    End Sub
    ''' <summary>
    ''' Builds a rectangular concrete section that takes the bar diameter from Rebars, whereas the
    ''' circular builders take bar area (Ast). CBX_Rtop must have a selection, or Rebars(-1) fails.
    ''' </summary>
    Friend Sub WizardpileDrivenRC(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object))
        Dim S As Lsection

        Pile.GeneralType = Definitions.PILETYPE_GEOTECH.COM
        Pile.UseBelledCaisson = False
        Dim Segment As New ConcreteRecSec("Driven RC Pile" & NonHelicalSections.Count)
        Dim FcIndex As Integer = CBX_Fc.SelectedIndex
        Dim FyIndex As Integer = CBX_FyREB.SelectedIndex
        SetConcRebarMaterialIndexes(FcIndex, FyIndex)
        Segment.WizardInput(TXT_D.Text, TXT_C.Text, Rebars(CBX_Rtop.SelectedIndex).D, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, FcIndex, FyIndex)
        ' The name repeats the width, so D = 400 gives "RE400x400".
        Segment.Name = "RE" & TXT_D.Text & "x" & TXT_D.Text
        Segment.ParametrizationConcreteSection()
        Pile.Li.Clear()
        NonHelicalSections.Clear()
        NonHelicalSections.Add(Segment)
        Dim Sindex As Integer = NonHelicalSections.Count - 1


        S = New Lsection(Pile.Lfree + Pile.Lfix, Sindex)
        Pile.Li.Add(S)
        Pile.PileInstallMethod = 2
    End Sub
    ''' <summary>
    ''' Builds a steel casing with a concrete core of diameter D - 2·tP. E comes from the first
    ''' project steel rather than from the casing combo.
    ''' </summary>
    Friend Sub WizardpileDrilledPipe(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object))
        Dim S As Lsection
        Pile.GeneralType = Definitions.PILETYPE_GEOTECH.COM
        Pile.UseBelledCaisson = False
        Dim segment As New SteelVarSec("Drilled Pipe Pile" & NonHelicalSections.Count)


        Dim I As MOD_SteelBeams.SteelBeam

        I.Fy = CBX_STEEL_H_Fy.Text
        CalculateSteelbeamPipe(I, TXT_Dcasing.Text, TXT_Tcasing.Text)
        segment.Name = GREEK_PHI & TXT_Dcasing.Text & "x" & TXT_Tcasing.Text
        I.E = Steel(0).E
        Dim Dc As Double = I.D - 2 * I.tP
        Dim FcIndex As Integer = CBX_Fc.SelectedIndex
        ' The pipe has no rebars. Passing 0 keeps a new rebar material from being added.
        Dim FyIndex As Integer = 0
        SetConcRebarMaterialIndexes(FcIndex, FyIndex)
        ' The core diameter and concrete index are passed, and True marks the section as concrete
        ' filled.
        segment.WizardInput(Dc, FcIndex, I, True)
        segment.ParametrizationConcreteSection()
        Pile.Li.Clear()
        NonHelicalSections.Clear()
        NonHelicalSections.Add(segment)
        Dim Sindex As Integer = NonHelicalSections.Count - 1
        S = New Lsection(Pile.Lfree + Pile.Lfix, Sindex)
        Pile.Li.Add(S)
        Pile.PileInstallMethod = 1
    End Sub
    ''' <summary>
    ''' Builds a circular reinforced concrete section. The install method starts at 1 and is
    ''' overridden to 5 for CFA, then to 6 for drilled displacement. Because the displacement check
    ''' runs last, ticking both boxes gives 6.
    ''' </summary>
    Friend Sub WizardpileDrilledRC(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object))
        Dim S As Lsection
        Pile.GeneralType = Definitions.PILETYPE_GEOTECH.COM
        Pile.UseBelledCaisson = False
        Dim segment As New ConcreteCirSec("Drilled RC Pile" & NonHelicalSections.Count)
        Dim FcIndex As Integer = CBX_Fc.SelectedIndex
        Dim FyIndex As Integer = CBX_FyREB.SelectedIndex
        SetConcRebarMaterialIndexes(FcIndex, FyIndex)
        segment.WizardInput(TXT_D.Text, TXT_C.Text, Rebars(CBX_Rtop.SelectedIndex).Ast, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, FcIndex, FyIndex)

        segment.ParametrizationConcreteSection()
        ' Named after parametrization, from the raw diameter text, as φ followed by D.
        segment.Name = GREEK_PHI & TXT_D.Text
        Pile.Li.Clear()
        NonHelicalSections.Clear()
        NonHelicalSections.Add(segment)
        Dim Sindex As Integer = NonHelicalSections.Count - 1
        S = New Lsection(Pile.Lfree + Pile.Lfix, Sindex)
        Pile.Li.Add(S)
        Pile.PileInstallMethod = 1
        If CHK_IsCFA.Checked Then
            Pile.PileInstallMethod = 5
        End If
        If CHK_IsDrilledInDisp.Checked Then
            Pile.PileInstallMethod = 6
        End If
    End Sub
    ''' <summary>
    ''' Builds the same circular section as drilled RC, plus an optional bell. UseBelledCaisson is
    ''' not cleared first, so when the bell sizes are not both positive it keeps whatever value the
    ''' pile already had.
    ''' </summary>
    Friend Sub WizardpileDrilledRCbelled(ByRef Pile As Helical_Pile, ByRef NonHelicalSections As List(Of Object))
        Dim S As Lsection


        Pile.GeneralType = Definitions.PILETYPE_GEOTECH.COM

        Dim segment As New ConcreteCirSec("Drilled RC belled Pile" & NonHelicalSections.Count)
        Dim FcIndex As Integer = CBX_Fc.SelectedIndex
        Dim FyIndex As Integer = CBX_FyREB.SelectedIndex
        SetConcRebarMaterialIndexes(FcIndex, FyIndex)
        segment.WizardInput(TXT_D.Text, TXT_C.Text, Rebars(CBX_Rtop.SelectedIndex).Ast, TXT_NRtop.Text, Rebars(CBX_Rtop.SelectedIndex).Name, FcIndex, FyIndex)
        segment.ParametrizationConcreteSection()
        segment.Name = GREEK_PHI & TXT_D.Text
        Pile.Li.Clear()
        NonHelicalSections.Clear()
        NonHelicalSections.Add(segment)
        Dim Sindex As Integer = NonHelicalSections.Count - 1
        S = New Lsection(Pile.Lfree + Pile.Lfix, Sindex)

        Pile.Li.Add(S)
        Pile.PileInstallMethod = 1
        ' Both text boxes are converted and compared to zero; "And" evaluates both sides, so
        ' non-numeric text in either box throws. The bell fields are copied only when both the
        ' diameter and the height are greater than zero.
        If TXT_Db.Text > 0 And TXT_H.Text > 0 Then
            Pile.UseBelledCaisson = True
            Pile.BelledDiam = TXT_Db.Text
            Pile.BelledHeight = TXT_H.Text
            Pile.BelledTbase = TXT_Ho.Text
        End If
    End Sub

End Class
