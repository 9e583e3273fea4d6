' Handlers and helpers of the helical pile wizard for the casing pipe section, pile geometry
' defaults and soil test data. PipeSectionEnter reads a pipe designation into diameter and wall
' thickness, builds a circular steel section in the design section's units and writes D and t into
' the casing boxes. UpdateNHtypeInitialProp fills default geometry given in inches and feet,
' converted when the project uses another unit system. The CFA and drilled-in displacement boxes
' exclude each other and each picks a cylinder method. The remaining buttons open editors for CPT,
' SPT, DCP, borings, soils and helical sections, then rebuild the wizard's lists from Project3D.
Imports ModMain
Imports MODprojectINFO

Partial Public Class FRM_HelicalWizard
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Declared WithEvents so Handles clauses can bind to them; the two CPT method boxes and the
  ''' percent box are set together by the ductile iron import.
  ''' </summary>
  Private WithEvents CBX_CPT_TipMethod As Elegant.Ui.ComboBox
  Private WithEvents TXT_CPT_fs_PercentToUpper As Elegant.Ui.TextBox
  Private WithEvents CBX_CPT_SideMethod As Elegant.Ui.ComboBox
  Private WithEvents CBX_TXCONE As Elegant.Ui.ComboBox
  Private WithEvents CBX_DCP As Elegant.Ui.ComboBox

  ''' <summary>
  ''' Accepts designations that start with "PM", "CHS" or "PP", followed by diameter, "X" and wall
  ''' thickness; "CHS356X10" gives D = 356 and TP = 10. Any other prefix, a non-numeric part or a
  ''' wall over half the diameter returns without touching the form.
  ''' </summary>
  Private Sub PipeSectionEnter(PipeDesignation As String)
    Dim BM As New MOD_SteelBeams.SteelBeam
    'CHS356X10{Fy345}
    Dim DES As String = PipeDesignation.ToUpper
    ' The appended CrLf gives the thickness read a terminator to stop at, since the thickness is
    ' the last field.
    DES = DES.TrimEnd(" ") + vbCrLf

    Dim N = DES.Length
    Dim D As Double, TP As Double
    Dim P0 As Integer
    ' The appended CrLf makes DES at least two characters long, so an empty designation yields CR
    ' and LF here, matches no prefix and exits.
    Dim GR16 As String = DES(0) & DES(1)
    If StrComp(GR16, "PM", vbTextCompare) = 0 Or DES.StartsWith("CHS") Then
      P0 = 2
      ' "CHS" has three letters, so its diameter text starts one position later than for "PM".
      If DES.StartsWith("CHS") Then P0 = 3
      GR16 = GetTextToChar(DES, P0, N, "X", True)
      Try : D = CDbl(GR16) : Catch : Exit Sub : End Try
      ' Moves past the diameter text and the one-character "X" separator to the start of the
      ' thickness.
      P0 = P0 + GR16.Length + 1
      GR16 = GetTextToChar(DES, P0, N, vbCrLf, True)
      Try : TP = CDbl(GR16) : Catch : Exit Sub : End Try

      ' A wall over half the diameter would leave a negative bore, so such input is dropped.
      If TP > D / 2 Then Exit Sub
      BM.Section = PipeDesignation
      BM.DES = PipeDesignation
      ' In millimetre design units both dimensions become inches, so 356 / 25.4 = 14.016.
      If DesignSections(nDesignSection).MyInfo.UnitSystem = 1 Then '1=mm
        D = D / 25.4
        TP = TP / 25.4
      Else
        D = D / 10 * UnitConvert(1).Dx / UnitConvert(GeneralInfo.UnitSystem - 1).Dx 'stored as cm
        TP = TP / 10 * UnitConvert(1).Dx / UnitConvert(GeneralInfo.UnitSystem - 1).Dx   'stored as cm
      End If
    ElseIf StrComp(GR16, "PP", vbTextCompare) = 0 Then
      P0 = 2
      GR16 = GetTextToChar(DES, P0, N, "X", True)
      Try : D = CDbl(GR16) : Catch : Exit Sub : End Try
      P0 = P0 + GR16.Length + 1
      GR16 = GetTextToChar(DES, P0, N, vbCrLf, True)
      Try : TP = CDbl(GR16) : Catch : Exit Sub : End Try
      If TP > D / 2 Then Exit Sub
      BM.Section = PipeDesignation
      BM.DES = PipeDesignation
      ' "PP" values are used as typed in unit system 1 and rescaled by the ratio of length factors
      ' otherwise.
      If DesignSections(nDesignSection).MyInfo.UnitSystem > 1 Then 'stored in feet
        D = D * UnitConvert(0).Dx / UnitConvert(GeneralInfo.UnitSystem - 1).Dx
        TP = TP * UnitConvert(0).Dx / UnitConvert(GeneralInfo.UnitSystem - 1).Dx
      End If

    Else : Exit Sub
    End If
    With BM
      .Type = DeepSoilBase.SectionType.PipeSection
      .IsCustom = False
      .D = D
      .tP = TP
      ' A round tube has one wall thickness and the same properties about both axes, so tw, Iyy,
      ' Syy, rY and Zyy repeat the x values.
      .tw = TP
      .Ixx = PipeI(D, TP, Project3D.GeneralInfo.RoundIX)
      .Iyy = .Ixx
      .Sxx = PipeSxx(D, TP, Project3D.GeneralInfo.RoundSX)
      .Syy = .Sxx
      .A = PipeA(D, TP, Project3D.GeneralInfo.RoundA)
      .rX = Math.Round(Radius_Gyration(.Ixx, .A), Project3D.GeneralInfo.RoundDX)
      .rY = Math.Round(Radius_Gyration(.Iyy, .A), Project3D.GeneralInfo.RoundDX)
      .Zxx = PipeZ(D, TP, Project3D.GeneralInfo.RoundSX)
      .Zyy = PipeZ(D, TP, Project3D.GeneralInfo.RoundSX)
      .J = PipeJ(D, TP, Project3D.GeneralInfo.RoundIX)
      .Cw = 1
      ' Area in square inches divided by 144 gives square feet, and times 490 pcf for steel gives
      ' weight per foot; A = 10 gives 34.03.
      .W = .A / 144 * 490
      Dim DesUnits As Integer = DesignSections(nDesignSection).MyInfo.UnitSystem
      ' Design unit systems 2 and up rescale the weight by the area ratio and then by the weight
      ' ratio of the unit tables.
      If DesUnits >= 2 Then
        .W *= (UnitConvert(GeneralInfo.UnitSystem - 1).A / UnitConvert(0).A)
        .W *= (UnitConvert(0).W / UnitConvert(DesignSections(nDesignSection).MyInfo.UnitSystem - 1).W)
      End If

      Dim markUnits = DetermineUnitConvertor(UnitConvert(DesUnits - 1), UnitConvert(DesUnits - 1))
      ' The section conversion is skipped only in project unit system 4 when the weight rounds to
      ' zero.
      If GeneralInfo.UnitSystem <> 4 OrElse Math.Round(.W, markUnits.rW) <> 0 Then
        MOD_SteelBeams.ModifyUnits_SteelBeam(BM, markUnits, True)
      End If

      ' BM is local, so these two boxes are the only place the parsed section ends up.
      TXT_Dcasing.Text = CStr(.D)
      TXT_Tcasing.Text = CStr(.tP)
    End With
    ' Section and DES are set again after the unit conversion, so they hold the designation
    ' exactly as typed.
    With BM
      .Section = PipeDesignation
      .DES = PipeDesignation
    End With

  End Sub


  ''' <summary>
  ''' Defaults are in inches for section sizes and feet for lengths. In other unit systems sizes are
  ''' converted and rounded to RoundDX, and lengths to three decimals.
  ''' </summary>
  Private Sub UpdateNHtypeInitialProp()
    Dim tC As Double = 1 / 2 '0.5
    Dim dC As Double = 12 '12.0
    Dim Dpile As Double = 12 '12.0
    Dim C As Double = 3 '3.0
    Dim Dt As Double = 8 '8.0
    Dim D_Tim As Double = 12 '12.0
    Dim Lcaps As Double = 5
    Dim Lfix As Double = 15 '15.0
    Dim H As Double = 5
    Dim Ho As Double = 5 '5.0

    Dim Rb As Double = 1 '1.0
    Dim Db As Double = 5 '5.0

    If GeneralInfo.UnitSystem > 1 Then
      Dim mycu = DetermineUnitConvertor(UnitConvert(0), UnitConvert(GeneralInfo.UnitSystem - 1))
      tC = Math.Round(tC * mycu.Dx, Project3D.GeneralInfo.RoundDX)
      dC = Math.Round(dC * mycu.Dx, Project3D.GeneralInfo.RoundDX)
      Dpile = Math.Round(Dpile * mycu.Dx, Project3D.GeneralInfo.RoundDX)
      C = Math.Round(C * mycu.Dx, Project3D.GeneralInfo.RoundDX)
      Dt = Math.Round(Dt * mycu.Dx, Project3D.GeneralInfo.RoundDX)
      D_Tim = Math.Round(D_Tim * mycu.Dx, Project3D.GeneralInfo.RoundDX)
      Lcaps = Math.Round(Lcaps * mycu.L, 3)
      Lfix = Math.Round(Lfix * mycu.L, 3)
      H = Math.Round(H * mycu.L, 3)
      Ho = Math.Round(Ho * mycu.L, 3)
      Rb = Math.Round(Rb * mycu.L, 3)
      Db = Math.Round(Db * mycu.L, 3)
    End If

    TXT_Tcasing.Text = CStr(tC)
    TXT_Dcasing.Text = CStr(dC)
    TXT_TimberD.Text = CStr(D_Tim)
    TXT_Dtap.Text = CStr(Dt)
    TXT_D.Text = CStr(Dpile)
    TXT_C.Text = CStr(C)

    TXT_Lcasing.Text = CStr(Lfix)
    TXT_Lfix2.Text = CStr(Lcaps)

    TXT_H.Text = CStr(Ho)
    TXT_Ho.Text = CStr(Rb)
    TXT_Db.Text = CStr(Db)

    ' Selects item 7, or the last item when the list is shorter.
    CBX_Rtop.SelectedIndex = Math.Min(7,
                                      CBX_Rtop.Items.Count - 1)
  End Sub


  ''' <summary>
  ''' CheckedChanged keeps the two construction types mutually exclusive even when a box is set from
  ''' code.
  ''' </summary>
  Private Sub CHK_IsCFA_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_IsCFA.CheckedChanged
    If CHK_IsCFA.Checked Then CHK_IsDrilledInDisp.Checked = False
  End Sub

  Private Sub CHK_IsDrilledInDisp_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_IsDrilledInDisp.CheckedChanged
    If CHK_IsDrilledInDisp.Checked Then CHK_IsCFA.Checked = False
  End Sub

  ''' <summary>
  ''' Click fires only on user action, so loading saved values does not overwrite the cylinder
  ''' method: index 2 for CFA, 6 for drilled displacement.
  ''' </summary>
  Private Sub CHK_IsCFA_Click(sender As Object, e As EventArgs) Handles CHK_IsCFA.Click
    If CHK_IsCFA.Checked Then Me.CBX_CylinderMethod.SelectedIndex = 2
  End Sub

  Private Sub CHK_IsDD_Click(sender As Object, e As EventArgs) Handles CHK_IsDrilledInDisp.Click
    If CHK_IsDrilledInDisp.Checked Then Me.CBX_CylinderMethod.SelectedIndex = 6
  End Sub


  ''' <summary>
  ''' Row 0 is "Not assigned", so the CPT log index is the row minus one, and -1 when nothing is
  ''' assigned. On OK, calculated results are reset and the list rebuilt.
  ''' </summary>
  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BTN_CPT.Click
    Dim i = Me.CBX_CPTs.SelectedIndex - 1
    Dim cpt As New FRM_CPT(i)
    If cpt.GetvaluesB Then
      ResetCalculatedDesignSection(DesignSections())
      Update_CPTListElegant(Me.CBX_CPTs, Project3D.CPTlogs)
    End If
  End Sub

  ''' <summary>
  ''' Row n + 1 holds CPTlogs(n); a Nothing list leaves only the placeholder row.
  ''' </summary>
  Private Sub Update_CPTListElegant(ByRef L As Elegant.Ui.ComboBox, ByRef B As List(Of MOD_ImportCPT.CPTlog))
    L.Items.Clear()
    L.Items.Add("Not assigned")
    If B Is Nothing = True Then Exit Sub
    For i = 0 To B.Count - 1
      Dim S = B(i).Name
      L.Items.Add(S)
    Next
  End Sub


    ''' <summary>
    ''' A positive yield strength from the material dialog goes to the casing Fy; any exception is
    ''' ignored and leaves the box unchanged.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Dim FRM As New FRM_SteelBeam_Mat
            If FRM.valFy > 0 Then
                Me.CBX_FyCasing.Text = CStr(FRM.valFy)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            Dim FRM As New FRM_SteelBeam_Mat
            If FRM.valFy > 0 Then
                Me.CBX_STEEL_H_Fy.Text = CStr(FRM.valFy)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' For micropiles the total fixed length is the sum of both boxes, 5 + 15 = 20. The preview
    ''' pile is refreshed for every pile type.
    ''' </summary>
    Private Sub TXT_Lfix2_Validated(sender As Object, e As EventArgs) Handles TXT_Lcasing.Validated, TXT_Lfix2.Validated
        If RB_PT_MICROPILE.Checked = True Then
            Dim Diam_C As Double
            Dim Lcasing As Double
            ' An empty or non-numeric box leaves the total and the preview pile as they are.
            If Not (Double.TryParse(Me.TXT_Lfix2.Text, Diam_C) AndAlso Double.TryParse(Me.TXT_Lcasing.Text, Lcasing)) Then Exit Sub
            Dim Lfix = Diam_C + Lcasing
            Me.TXT_Lfix.Text = CStr(Lfix)
        End If
        SetTempHelicalPile()
    End Sub


    ''' <summary>
    ''' Every risk-based option after the first hides the factor of safety panel.
    ''' </summary>
    Private Sub CBX_RiskBased_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_RiskBased.SelectedIndexChanged
        If CBX_RiskBased.SelectedIndex > 0 Then
            PAN_GEO_FS.Visible = False
        Else
            PAN_GEO_FS.Visible = True
        End If
    End Sub

    Private Sub CBX_CODE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_CODE.SelectedIndexChanged
        ' Picking option 1 also hides the factor of safety panel through the handler above; 10 / 9
        ' is stored as 1.111.
        If CBX_CODE.SelectedIndex = 3 Then 'SF =10 / 9
            TXT_FS_STR.Text = CStr(Math.Round(10 / 9, 3))
            CBX_RiskBased.SelectedIndex = 1
        End If
    End Sub
    Private Sub CHK_LimitTensionSVE_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_LimitTensionSVE.CheckedChanged
        Panel_LimQtensSVE.Visible = CHK_LimitTensionSVE.Checked
    End Sub


    ''' <summary>
    ''' Row 0 is the placeholder, so no record gives -1. Texas cone records show their panel and
    ''' bearing equation 7; everything else gets equation 0.
    ''' </summary>
    Private Sub CBX_SPTS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SPTS.SelectedIndexChanged
        Dim i = Me.CBX_SPTS.SelectedIndex - 1
        If i >= 0 Then
            If Project3D.SPT_Records(i).IsTexasCone Then
                PAN_TXcone.Visible = True
                CBX_BearingCapEquation.SelectedIndex = 7
            Else
                PAN_TXcone.Visible = False
                CBX_BearingCapEquation.SelectedIndex = 0
            End If
        Else
            PAN_TXcone.Visible = False
            CBX_BearingCapEquation.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Only choices 1 and 2 set the factors, bearing 2 and shaft 3; other choices keep what the
    ''' user typed.
    ''' </summary>
    Private Sub CBX_TXCONE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_TXCONE.SelectedIndexChanged
        Select Case Me.CBX_TXCONE.SelectedIndex
            Case 1, 2
                TXT_FS_BEARING.Text = 2
                TXT_FS_SHAFT.Text = 3
        End Select


    End Sub
    ''' <summary>
    ''' Each manufacturer button opens that library and marks the pile section as edited.
    ''' </summary>
    Private Sub BTN_Ideal_Click(sender As Object, e As EventArgs) Handles BTN_Ideal.Click
        OpenStandardManufacturer("Ideal")
        PileSectionEdited = True
    End Sub
    Private Sub BTN_CHANCE_Click(sender As Object, e As EventArgs) Handles BTN_CHANCE.Click
        OpenStandardManufacturer("Chance")
        PileSectionEdited = True
    End Sub
    Private Sub BTN_RamJack_Click(sender As Object, e As EventArgs) Handles BTN_RamJack.Click
        OpenStandardManufacturer("RamJack")
        PileSectionEdited = True
    End Sub
    Private Sub BTN_Magnum_Click(sender As Object, e As EventArgs) Handles BTN_Magnum.Click
        OpenStandardManufacturer("Magnum")
        PileSectionEdited = True
    End Sub
    ''' <summary>The database is the sections folder itself.</summary>
    Private Sub BTN_DataBase_Click(sender As Object, e As EventArgs) Handles BTN_DataBase.Click
        OpenStandardManufacturer("")
        PileSectionEdited = True
    End Sub

    ''' <summary>
    ''' BM here is the form's member, filled by the dialog. On OK its D, T and Fy fill the casing
    ''' boxes, both CPT methods become 6 and the percent becomes 10.
    ''' </summary>
    Private Sub BTN_ImportDuctilePipe1_Click(sender As Object, e As EventArgs) Handles BTN_ImportDuctilePipe1.Click
        'Import Ductile Iron Piles CAST-IN-DUCTILE-IRON-PILE
        Dim FRM As New FRM_DuctileIronPiles(BM)
        If FRM.GetVALS Then
            Me.LAB_DIP_PILE.Text = BM.DES
            Me.TXT_Dcasing.Text = CStr(BM.D)
            Me.TXT_Tcasing.Text = CStr(BM.T)
            Me.CBX_FyCasing.Text = CStr(BM.Fy)
            Me.CBX_CPT_SideMethod.SelectedIndex = 6
            Me.CBX_CPT_TipMethod.SelectedIndex = 6
            Me.TXT_CPT_fs_PercentToUpper.Text = CStr(10)
        End If
    End Sub


    ''' <summary>
    ''' On OK the DCP list is rebuilt from Project3D.DCP_Records.
    ''' </summary>
    Private Sub BTN_EDIT_DCP_Click(sender As Object, e As EventArgs) Handles BTN_EDIT_DCP.Click
        Dim Lay As Integer = 0
        Dim ID As Integer = 0
        Dim FRM As New FRM_DCP(Lay, ID)
        If FRM.GetValues Then
            FRM_Main.Update_DCPListElegant(Me.CBX_DCP, Project3D.DCP_Records)
        End If
    End Sub

    ''' <summary>
    ''' On OK every design section is reset and the SPT list rebuilt. The old row is kept within
    ''' range: row 5 with three items becomes 2.
    ''' </summary>
    Private Sub BTN_SPT_Click(sender As Object, e As EventArgs) Handles BTN_SPT.Click
        Dim i = CBX_SPTS.SelectedIndex
        If New FRM_SPT(nDesignSection, 0).GetValues Then
            ResetALLDesignSections(DesignSections())
            FRM_Main.Update_SPTListElegant(CBX_SPTS, Project3D.SPT_Records)
            CBX_SPTS.SelectedIndex = Math.Min(Math.Max(i, 0), CBX_SPTS.Items.Count - 1)
        End If
    End Sub

    Private Sub BTN_BORINGS_Click(sender As Object, e As EventArgs) Handles BTN_BORINGS.Click
        ' The boring editor opens on the chosen boring (row n is boring n + 1) and writes back on OK.
        Dim i = CBX_Borings.SelectedIndex
        Dim F As New LayerData(i + 1, nDesignSection, True, True)
        F.Dispose()
        FRM_Main.Update_BoringListElegant(CBX_Borings, Project3D.Borings)
        ' A previous row of -1 stays -1, leaving no selection.
        CBX_Borings.SelectedIndex = Math.Min(i, CBX_Borings.Items.Count - 1)
    End Sub

    Private Sub BTN_EDIT_SOIL_TYPES_Click(sender As Object, e As EventArgs) Handles BTN_EDIT_SOIL_TYPES.Click
        ' Opened modally; nothing is refreshed afterwards.
        Dim F As New SoilData(nDesignSection, 1, False)
        F.ShowDialog()
    End Sub

    Private Sub BTN_SEC_Edit_Click(sender As Object, e As EventArgs) Handles BTN_SEC_Edit.Click
        ' The section editor works on the project's sections, so the wizard's copies go there first
        ' and come back as edited.
        Dim i = CBX_PILE_SECTION.SelectedIndex
        MOD_Helical.Helical_Anchor.Copy(Htemp, Project3D.HelicalAnchors)
        Dim F As New FRM_Helical(i, nDesignSection)
        MOD_Helical.Helical_Anchor.Copy(Project3D.HelicalAnchors, Htemp)
        CBX_PILE_SECTION.Items.Clear()
        For Each H As MOD_Helical.Helical_Anchor In Htemp
            CBX_PILE_SECTION.Items.Add(H.Name)
        Next
        ' The old row is clamped to Htemp's bounds; an empty Htemp gives -1 and clears the
        ' selection.
        CBX_PILE_SECTION.SelectedIndex = Math.Min(Math.Max(i, 0), Htemp.GetUpperBound(0))
        PileSectionEdited = True
        UpdatePileSecDrawing()
    End Sub

    ''' <summary>
    ''' Formulation 11 sets three method boxes together: bearing 11, cylinder 9, reductions 14.
    ''' </summary>
    Private Sub CBX_Formulation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Formulation.SelectedIndexChanged
        Dim j = Me.CBX_Formulation.SelectedIndex
        Select Case j
            Case 11
                CBX_BearingCapEquation.SelectedIndex = 11
                CBX_CylinderMethod.SelectedIndex = 9
                CBX_Creductions.SelectedIndex = 14
        End Select
    End Sub

    Private Sub BTN_MAP_Click(sender As Object, e As EventArgs) Handles BTN_MAP.Click
        ' Every known coordinate goes to the map; OK marks the location as passed.
        Dim points = SoilParametersGeneration.GetAllLatLong()
        Dim Frm As New FRM_MapLocateNew(False, points)
        If Frm.GetVals Then LatLongValuesPassed = True

    End Sub
End Class
