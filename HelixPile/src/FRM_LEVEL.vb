' Provides a dialog that sets stage ground levels or shifts a design section's whole set of
' coordinates. The second constructor configures the form for the requested side mode and stage.
' It then shows the form modally and, after OK, calls GetLEVELValues and then ExamineAllLinks, so
' all the work finishes inside the constructor. The OK and Cancel handlers hide the form, which
' ends ShowDialog, and leave their choice in getvals. Validating handlers keep the elevation and
' the stage range numeric before GetLEVELValues reads them.
Imports System.ComponentModel
Imports System.Xml

Public Class FRM_LEVEL
    ''' <summary>
    ''' Selects the mode: 0 is both sides, -1 is left side, 1 is right side, 2 shifts coordinates.
    ''' It comes from the constructor's nn argument.
    ''' </summary>
    Private MySide As Integer = -1
    ''' <summary>
    ''' Stage used when "this stage" is chosen. It is only assigned when nW is 0, and otherwise
    ''' stays 0.
    ''' </summary>
    Private MynST As Integer
    Private nW1 As Integer
    ''' <summary>
    ''' Set by the OK handler and read after ShowDialog returns. False means nothing is applied.
    ''' </summary>
    Private getvals As Boolean = False
    Private nSectionCur As Integer
    ''' <summary>
    ''' Only initialises the form and passes it, with the XML document and node, to
    ''' AddControlFormToXml. This constructor never shows the dialog.
    ''' </summary>
    Sub New(ByRef xDoc As XmlDocument,
                  ByRef node As XmlElement)
        InitializeComponent()
        ' Localization.   
        InitFormLocale()
        Call AddControlFormToXml(Me, xDoc, node)
    End Sub
    ''' <summary>
    ''' MyN is a stage index and nn the side mode. When nW is not 0, the elevation box, the
    ''' mode-specific layout and MynST are left untouched.
    ''' </summary>
    Sub New(ByVal MyN As Integer, ByVal nn As Integer, ByVal nW As Integer, ByVal nSectionCur1 As Integer)

        InitializeComponent()
        ' Localization.   
        InitFormLocale()
        nSectionCur = nSectionCur1
        ' Resolved through GetMyDSparent, so every later read and write uses the returned section
        ' rather than nSectionCur1 itself.
        nSectionCur = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        MySide = nn
        nW1 = nW

        ' Unit system 1 shows feet. Any other value uses the general length unit label.
        If (Project3D.DesignSections(nSectionCur).MyInfo.UnitSystem = 1) Then
            LAB_L1.Text = "ft"
        Else
            LAB_L1.Text = GeneralInfo.UnitL
        End If

        ' By default every category is moved except boreholes (item 2) and foundations and
        ' buildings (item 7). GetLEVELValues reads these items by position, so their order must
        ' stay fixed.
        CHK_Move.SetItemChecked(0, True)
        CHK_Move.SetItemChecked(1, True)
        CHK_Move.SetItemChecked(2, False)
        CHK_Move.SetItemChecked(3, True)
        CHK_Move.SetItemChecked(4, True)
        CHK_Move.SetItemChecked(5, True)
        CHK_Move.SetItemChecked(6, True)
        CHK_Move.SetItemChecked(7, False)
        ' For language 1 only the item texts change. Positions and check states stay the same.
        If ModMain.LangNumber = 1 Then
            CHK_Move.Items.Item(0) = "Coord. Design Section"
            CHK_Move.Items.Item(1) = "Strati (corrente)"
            CHK_Move.Items.Item(2) = "Perforazioni (terreno)"
            CHK_Move.Items.Item(3) = "Quote per stage"
            CHK_Move.Items.Item(4) = "Quote paratia"
            CHK_Move.Items.Item(5) = "Quote supporti"
            CHK_Move.Items.Item(6) = "Quote sovraccarichi"
            CHK_Move.Items.Item(7) = "Fondazioni & edifici"
        End If
        If (nW = 0) Then
            Dim I As Integer
            Dim ELN As Double
            ' Proposes an elevation. Side 0 takes the highest Y of the stage's left surface points
            ' and side -1 the lowest, while other modes leave ELN at 0. Example: Y values 3, 5.2
            ' and 4 give 5.2 for side 0 and 3 for side -1. Point 0 seeds the value, so SurfaceL
            ' needs at least one point.
            Select Case MySide
                Case 0
                    Dim n As Integer = Project3D.DesignSections(nSectionCur).Stages(MyN).SurfaceL.GetUpperBound(0)
                    ELN = Project3D.DesignSections(nSectionCur).Stages(MyN).SurfaceL(0).Y
                    For I = 1 To n
                        ELN = Math.Max(Project3D.DesignSections(nSectionCur).Stages(MyN).SurfaceL(I).Y, ELN)
                    Next
                Case -1
                    Dim n As Integer = Project3D.DesignSections(nSectionCur).Stages(MyN).SurfaceL.GetUpperBound(0)
                    ELN = Project3D.DesignSections(nSectionCur).Stages(MyN).SurfaceL(0).Y
                    For I = 1 To n
                        ELN = Math.Min(Project3D.DesignSections(nSectionCur).Stages(MyN).SurfaceL(I).Y, ELN)
                    Next
                ' Shifting coordinates always covers all stages, so the other stage-range choices
                ' are disabled.
                Case 2
                    RB_PrestALL.Checked = True
                    RB_PrestFromTo.Enabled = False
                    RB_PrestThisStage.Enabled = False
            End Select
            TXT_EL.Text = ELN
            Select Case MySide
                Case 0
                    TXT_LABEL.Text = "For both sides"
                    Me.Text = "SET UNIFORM STAGE LEVEL"
                    If ModMain.LangNumber = 1 Then
                        TXT_LABEL.Text = "Entrambi i lati"
                        Me.Text = "Usa sup. orizzontale"
                    End If
                Case 1
                    TXT_LABEL.Text = "Only for right side"
                    Me.Text = "SET UNIFORM STAGE LEVEL"
                    If ModMain.LangNumber = 1 Then
                        TXT_LABEL.Text = "Solo lato destro"
                        Me.Text = "Usa sup. orizzontale"
                    End If
                Case -1
                    TXT_LABEL.Text = "Only for left side"
                    Me.Text = "SET UNIFORM STAGE LEVEL"
                    If ModMain.LangNumber = 1 Then
                        TXT_LABEL.Text = "Solo lato sinistro"
                        Me.Text = "Usa sup. orizzontale"
                    End If
                Case 2
                    If ModMain.LangNumber = 1 Then
                        TXT_LABEL.Text = "Quota sommità paratia"
                        Me.Text = "Azzera XYZ"
                    Else
                        TXT_LABEL.Text = "Top of wall EL"
                        Me.Text = "Reset ALL XYZ"
                    End If
                    ' Mode 2 grows the form by 110 and moves the lower controls down to make room
                    ' for the CHK_Move list, which is made visible only in this mode.
                    Me.EfgGroupBox1.Height += 100
                    Me.EfgGroupBox2.Top += 110
                    Me.RBTN_cancel.Top += 110
                    Me.RBTN_OK.Top += 110
                    Me.Height += 110
                    Me.CHK_Move.Enabled = True
                    Me.CHK_Move.Visible = True
            End Select
            MynST = MyN
        End If
        ' Blocks until OK or Cancel hides the form.
        ShowDialog()
        If getvals Then
            Dim nsect = nSectionCur
            ' When more than one design section exists, the user may shift all of them. Passing -1
            ' makes GetLEVELValues loop over every section.
            If (MySide = 2 AndAlso Project3D.DesignSections.GetUpperBound(0) > 0) Then
                Dim ris = MsgBox("Would you like to move the coordinates for all the design sections?", vbYesNo, "Warning: Option")
                If ris = vbYes Then nsect = -1
            End If
            GetLEVELValues(nsect)
            ExamineAllLinks(nSectionCur, Project3D.DesignSections)
        End If
    End Sub
    ''' <summary>
    ''' Applies the dialog to section nSECT, or to every section when nSECT is negative. EL comes
    ''' from TXT_EL by implicit conversion, which its validation keeps numeric. The move flags are
    ''' read by list position, matching the constructor's order.
    ''' </summary>
    Public Sub GetLEVELValues(ByVal nSECT As Integer)
        Dim i1 As Integer
        Dim j As Integer
        Dim nTo As Integer
        Dim nFrom As Integer
        Dim EL0 As Double
        Dim EL As Double = TXT_EL.Text

        Dim cbSURF As Boolean = CHK_Move.GetItemChecked(0)
        Dim cbSOIL As Boolean = CHK_Move.GetItemChecked(1)
        Dim cbPERF As Boolean = CHK_Move.GetItemChecked(2)
        Dim cbWALL As Boolean = CHK_Move.GetItemChecked(3)
        Dim cbSTAGE As Boolean = CHK_Move.GetItemChecked(4)
        Dim cbANCH As Boolean = CHK_Move.GetItemChecked(5)
        Dim cbSURC As Boolean = CHK_Move.GetItemChecked(6)
        Dim cbFOOT As Boolean = CHK_Move.GetItemChecked(7)

        ' When all sections are moved, soil layers and boreholes are kept out of the per-section
        ' Move_All. The boreholes are moved once, after the loop, so a shared set is not shifted
        ' once per section, and only when one of them is checked and a section was moved.
        Dim bMoveBorings As Boolean = cbSOIL Or cbPERF
        Dim dBorings As Double = 0
        If (nSECT < 0) Then
            cbSOIL = False
            cbPERF = False
        End If

        Dim i0 = nSECT
        Dim i9 = nSECT
        If (nSECT < 0) Then
            i0 = 0
            i9 = Project3D.DesignSections.GetUpperBound(0)
        End If

        ' Works out the stage range per section. "All" uses each section's own stage count,
        ' "from-to" takes the boxes' values as stage indices, and "this stage" uses MynST. If none
        ' is checked, nFrom and nTo keep their earlier values.
        For i1 = i0 To i9
            If RB_PrestALL.Checked Then
                nFrom = 0
                nTo = Project3D.DesignSections(i1).Stages.Count - 1
            End If
            If RB_PrestFromTo.Checked Then
                nFrom = CInt(TXT_Pr1.Text)
                nTo = CInt(TXT_Pr2.Text)
            End If

            If RB_PrestThisStage.Checked Then
                nFrom = MynST
                nTo = MynST
            End If

            If (nW1 = 0) Then
                ' Modes 0 and -1 set the Y of every left surface point of each stage in the range
                ' to EL.
                If MySide <= 0 Then
                    For j = nFrom To nTo
                        For i = 0 To Project3D.DesignSections(i1).Stages(j).SurfaceL.GetUpperBound(0)
                            Project3D.DesignSections(i1).Stages(j).SurfaceL(i).Y = EL
                        Next
                    Next
                End If
                ' Mode 2 measures the shift from the first surface point of stage 0. Example: EL
                ' 12 and EL0 10.5 give a shift of 1.5, shown rounded to two decimals. Move_All
                ' runs only if the user picks OK, which makes MsgBox return 1; nFrom is reused to
                ' hold that answer.
                If MySide = 2 Then
                    With Project3D.DesignSections(i1)
                        EL0 = .Stages(0).SurfaceL(0).Y
                        If EL <> EL0 Then
                            nFrom = CInt(MsgBox("           WARNING                  " & vbCrLf _
                                                + " THIS ACTION WILL READJUST ALL COORDINATES BY " & Math.Round(EL - EL0, 2) & vbCrLf _
                        & " DO YOU WANT TO PROCEED?", vbOKCancel, "DEEP WARNING: COORDINATE READJUSTMENT"))
                            If nFrom = 1 Then
                                Call Move_All(0, EL - EL0, Project3D.DesignSections(i1), cbSURF, cbSOIL, cbPERF, cbWALL, cbSTAGE, cbANCH, cbSURC, cbFOOT)
                                ' Holds the shift of the last section actually moved. Move_Borings
                                ' applies this value once after the loop.
                                dBorings = EL - EL0
                            End If
                        End If
                    End With
                End If
            End If
        Next
        ' The For loop leaves i1 one past i9, so step back to the last section index. EL0 also
        ' still holds that last section's value, and it sets the shift applied to the layer
        ' lines below.
        i1 = i1 - 1
        If (nSECT < 0) Then
            If bMoveBorings AndAlso dBorings <> 0 Then Call Move_Borings(Project3D.Borings, 0, dBorings)
            ' Only the last section's layer lines are moved, and only when that section has any.
            If (Project3D.DesignSections(i1).LayerLines IsNot Nothing) Then
                For i = 0 To Project3D.DesignSections(i1).LayerLines.Count - 1
                    Project3D.DesignSections(i1).LayerLines(i).Move(0, EL - EL0)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used for the stage boxes. It throws on blank, non-numeric or negative text, so the
    ''' Validating handler can show the message as an error.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        If (sender.Text.Length = 0) Then
            Throw New System.Exception("This is a required field")
        End If
        Dim bNumeric As Boolean = IsNumeric(CStr(sender.Text))
        If Not bNumeric Then
            Throw New System.Exception("Enter a numeric value")
        End If
        ' Negative numbers are rejected. Zero is allowed.
        If (bNumeric AndAlso CDbl(sender.Text) < 0) Then
            Throw New System.Exception("Enter a positive value")
        End If
    End Sub
    ''' <summary>
    ''' Used for the elevation. Blank text silently becomes "0" and negative values are accepted;
    ''' only non-numeric text throws.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)
        If (sender.Text.Length = 0) Then
            sender.Text = "0"
            Exit Sub
        End If
        Dim bNumeric As Boolean = IsNumeric(CStr(sender.Text))
        If Not bNumeric Then
            Throw New System.Exception("Enter a numeric value")
        End If
    End Sub
    
    ''' <summary>
    ''' Clears the error marker once the value has passed validation.
    ''' </summary>
    Private Sub TXT_EL_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
       Handles TXT_EL.Validated
        ErrorProvider1.SetError(CType(sender, Control), "")
    End Sub

    ''' <summary>
    ''' Setting e.Cancel keeps focus in the box until the value is valid.
    ''' </summary>
    Private Sub TXT_EL_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) _
        Handles TXT_EL.Validating
        Try
            ValidateNumber(sender)
        Catch ex As System.Exception
            e.Cancel = True
            ErrorProvider1.SetError(CType(sender, Control), ex.Message)
        End Try
    End Sub

    Private Sub TXT_Pr1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
       Handles TXT_Pr1.Validated
        ErrorProvider1.SetError(CType(sender, Control), "")
    End Sub

    ''' <summary>
    ''' Rounds the first stage with CInt, writes it back, and checks it against 0 and the upper
    ''' limit. Example: a "to" box of 5 with 8 stages allows 0 through 5. A conversion failure,
    ''' including one of the "to" box, is caught and shown the same way.
    ''' </summary>
    Private Sub TXT_Pr1_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) _
        Handles TXT_Pr1.Validating
        Dim TXT As Integer
        Try
            ValidatePositiveNumber(sender)
            TXT = CInt(sender.Text)
            sender.Text = TXT
            Dim MaxS = CInt(TXT_Pr2.Text)
            ' The upper limit for the first stage is the smaller of the "to" box and the section's
            ' Nstages.
            MaxS = Math.Min(MaxS, Project3D.DesignSections(nSectionCur).Nstages)
            Dim MinS = 0
            If (TXT < MinS) Or (TXT > MaxS) Then Throw New System.Exception("Enter a stage between " & MinS & " and " & MaxS)

        Catch ex As System.Exception
            e.Cancel = True
            ErrorProvider1.SetError(CType(sender, Control), ex.Message)
        End Try
    End Sub

    Private Sub TXT_Pr2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
       Handles TXT_Pr2.Validated
        ErrorProvider1.SetError(CType(sender, Control), "")
    End Sub

    ''' <summary>
    ''' The last stage must lie between the "from" box value (at least 0) and Nstages. Example:
    ''' "from" 2 with 8 stages allows 2 through 8.
    ''' </summary>
    Private Sub TXT_Pr2_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) _
        Handles TXT_Pr2.Validating
        Dim TXT As Integer
        Try
            ValidatePositiveNumber(sender)
            TXT = CInt(sender.Text)
            sender.Text = TXT
            Dim MaxS = Project3D.DesignSections(nSectionCur).Nstages
            Dim MinS = CInt(TXT_Pr1.Text)
            MinS = Math.Max(0, MinS)
            If (TXT < MinS) Or (TXT > MaxS) Then Throw New System.Exception("Enter a stage between " & MinS & " and " & MaxS)
        Catch ex As System.Exception
            e.Cancel = True
            ErrorProvider1.SetError(CType(sender, Control), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' When results exist, the user must confirm they will be reset. Confirming clears the
    ''' calculated flags of the section and its current stage. Declining leaves getvals False, so
    ''' hiding the form applies nothing.
    ''' </summary>
    Private Sub BTNok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_OK.Click
        If IsCalculated Then
            Dim ris As Integer
            If ModMain.LangNumber = 1 Then
                ris = CInt(MsgBox("Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf _
                                           & "Si desidera procedere?", vbOKCancel, MyProgName & " Avviso"))
            Else
                ris = CInt(MsgBox("This action will reset project results." & vbCrLf _
                          & "Do you want to proceed?", vbOKCancel, MyProgName & " WARNING"))
            End If


            If (ris = vbOK) Then
                getvals = True
                Project3D.DesignSections(nSectionCur).IsCalculated = False
                Project3D.DesignSections(nSectionCur).Stages(Project3D.DesignSections(nSectionCur).StageCur).IsCalculated = False
            End If
        Else
            getvals = True
        End If
        Hide()
    End Sub

    ''' <summary>
    ''' Hiding with getvals False makes the constructor skip GetLEVELValues.
    ''' </summary>
    Private Sub BTNcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_cancel.Click
        getvals = False
        Hide()
    End Sub
    Private Sub InitFormLocale()
        ' The call is qualified with the module name, so it reaches the module routine rather than
        ' this method.
        Call MOD_Localization.InitFormLocale(Me)
    End Sub


End Class
