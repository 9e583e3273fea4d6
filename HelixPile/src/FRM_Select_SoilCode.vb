Public Class FRM_Select_SoilCode

    ''' <summary>
    ''' Set to True only by the OK handler. Each constructor checks it after ShowDialog returns, and
    ''' writes the choices back to the stages only if it is True.
    ''' </summary>
    Public GetVals As Boolean
    ''' <summary>
    ''' Index into DesignSections of the section whose stages this dialog edits. It is set from
    ''' nDES1 before any other code reads it.
    ''' </summary>
    Dim nDES As Integer

    ''' <summary>
    ''' Loads stage MyN of section nDES1 into the controls and shows the form modally from inside
    ''' the constructor, so creating the form blocks until the user closes it. After that it applies
    ''' the choices and resets the section's calculated results.
    ''' </summary>
    Public Sub New(ByVal MyN As Integer, ByVal nDES1 As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        nDES = nDES1
        ' Add any initialization after the InitializeComponent() call.
        Dim myST As Stage
        myST = DesignSections(nDES1).Stages(MyN)
        UpdateMyFRM(myST)

        ' The range boxes default to the current stage and the last stage index. For example, with
        ' 5 stages and MyN = 2, From shows 2 and To shows 4.
        TXT_Pr1.Text = MyN
        TXT_Pr2.Text = DesignSections(nDES).Stages.Count - 1
        ' OK and Cancel both hide the form rather than close it. Hiding ends the modal loop, so
        ' execution resumes on the next line with the controls still readable.
        Me.ShowDialog()
        If GetVals = True Then
            GetFRMvalues(MyN)
            ResetCalculatedDesignSection(DesignSections(nDES), False)
        End If
    End Sub

    ''' <summary>
    ''' Starts from a given code and case instead of a stored stage. CodeIndex and CaseIndex are
    ''' passed ByRef but are only read; nothing in this class assigns them. When ForceCodeB is True,
    ''' the code cannot be changed and only the case can be picked.
    ''' </summary>
    Public Sub New(ByVal MyN As Integer, ByVal nDES1 As Integer, ByRef ForceCodeB As Boolean, ByRef CodeIndex As Integer, ByRef CaseIndex As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        nDES = nDES1
        ' Add any initialization after the InitializeComponent() call.
        UpdateMyFRM(CodeIndex, CaseIndex, ForceCodeB)

        TXT_Pr1.Text = MyN
        TXT_Pr2.Text = DesignSections(nDES).Stages.Count - 1
        Me.ShowDialog()
        If GetVals = True Then
            GetFRMvalues(MyN)
            ResetCalculatedDesignSection(DesignSections(nDES), False)
        End If
    End Sub

    Private Sub RBTN_OK__Click(sender As Object, e As EventArgs) Handles RBTN_OK_.Click
        ' A from/to range that is not two numbers is refused, and the dialog stays open.
        If RB_PrestFromTo.Checked AndAlso Not (IsNumeric(TXT_Pr1.Text) AndAlso IsNumeric(TXT_Pr2.Text)) Then
            MsgBox("Enter the first and last stage as numbers.", MsgBoxStyle.OkOnly, MyProgName & ": Warning")
            Exit Sub
        End If
        ' GetVals must be set before Hide, because Hide returns control to the constructor, which
        ' reads the flag at once.
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub UpdateMyFRM(ByRef MyST As Stage)
        For I1 As Integer = 0 To SoilCodes.GetUpperBound(0)
            CBX_SoilCode.Items.Add(SoilCodes(I1).Name)
        Next
        ' Each change of SelectedIndex runs CBX_SoilCode_SelectedIndexChanged, which refills the
        ' case list for the chosen code. The case list therefore matches the stored code before
        ' the next lines select the stored case.
        CBX_SoilCode.SelectedIndex = 0
        CBX_SoilCode.SelectedIndex = MyST.SoilCode_Index
        CBX_SoilCodeCase.SelectedIndex = MyST.SoilCode_Case
        ' UseMultipleCodes takes priority: a stage with both flags set opens in multi-code mode,
        ' whatever SoilCode_Use holds.
        If MyST.UseMultipleCodes Then
            RB_Code_Multi.Checked = True
        Else
            If MyST.SoilCode_Use = True Then
                RB_Code_OneCase.Checked = True
            Else
                RB_Code_No.Checked = True
            End If
        End If
    End Sub

    Private Sub UpdateMyFRM(ByRef SoilCode_Index As Integer, ByRef SoilCode_Case As Integer, ByVal OptForceCode As Boolean)
        For I1 As Integer = 0 To SoilCodes.GetUpperBound(0)
            CBX_SoilCode.Items.Add(SoilCodes(I1).Name)
        Next
        CBX_SoilCode.SelectedIndex = 0
        CBX_SoilCode.SelectedIndex = SoilCode_Index
        CBX_SoilCodeCase.SelectedIndex = SoilCode_Case
        ' This overload always works in single-code mode. It hides the other two modes, fixes the
        ' range to all stages and disables the range group, so GetFRMvalues writes to every stage.
        RB_Code_OneCase.Checked = True
        RB_Code_Multi.Visible = False
        RB_Code_No.Visible = False
        If OptForceCode = True Then
            RB_Code_OneCase.Enabled = False
            CBX_SoilCode.Enabled = False
        End If
        RB_PrestAll.Checked = True
        EfgGroupBox2.Enabled = False
    End Sub

    ''' <summary>
    ''' Picks the stage range from the range buttons, then copies the mode flags, and in single-code
    ''' mode also the code and case, onto each stage in that range. For example, with "this stage"
    ''' checked and MyN = 3, only stage 3 is written.
    ''' </summary>
    Private Sub GetFRMvalues(ByRef MyN As Integer)
        Dim nFrom, nTo As Integer
        Dim CNT As Integer = DesignSections(nDES).Stages.Count - 1
        If RB_PrestAll.Checked Then
            nFrom = 0
            nTo = CNT
        End If
        If RB_PrestThisStage.Checked Then
            nFrom = MyN
            nTo = MyN
        End If
        If RB_PrestFromTo.Checked Then
            ' The range comes from the text boxes, which OK has checked are numbers. It is converted
            ' implicitly and is not checked against CNT.
            nFrom = TXT_Pr1.Text
            nTo = TXT_Pr2.Text
        End If
        Try
            Dim MultiCodes_L As Boolean = RB_Code_Multi.Checked
            Dim UseCode_L As Boolean = RB_Code_OneCase.Checked
            Dim SoilCode_Case_L As Integer = CBX_SoilCodeCase.SelectedIndex
            Dim SoilCode_Index_L As Integer = CBX_SoilCode.SelectedIndex

            ' Multi-code mode overrides any chosen range with all stages. Answering No or Cancel
            ' leaves every stage unchanged, but the constructor still resets the calculated
            ' section afterwards.
            If MultiCodes_L Then
                If MsgBox("Multiple codes will have to be applied to all stages." & vbCrLf &
                          "Do you want to proceed?", MsgBoxStyle.YesNoCancel, "Warning: Apply to All Stages") = MsgBoxResult.Yes Then
                    nFrom = 0
                    nTo = DesignSections(nDES).Stages.Count - 1
                Else
                    Exit Sub
                End If
            End If
            ' When single-code mode is off, only the two flags are written. Each stage keeps its
            ' previous SoilCode_Index and SoilCode_Case.
            For S As Integer = nFrom To nTo
                DesignSections(nDES).Stages(S).UseMultipleCodes = MultiCodes_L
                DesignSections(nDES).Stages(S).SoilCode_Use = UseCode_L
                If UseCode_L Then
                    DesignSections(nDES).Stages(S).SoilCode_Index = SoilCode_Index_L
                    DesignSections(nDES).Stages(S).SoilCode_Case = SoilCode_Case_L
                End If

            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each mode button handles both CheckedChanged and Click but acts only when it is the checked
    ''' one. Switching modes is therefore handled entirely by the newly checked button's handler.
    ''' </summary>
    Private Sub RB_Code_No_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Code_No.CheckedChanged, RB_Code_No.Click
        If RB_Code_No.Checked Then
            Me.LAB_SoilCase.Visible = False
            CBX_SoilCodeCase.Enabled = False
            CBX_SoilCode.Enabled = False
            RBTN_SCODES_EDIT.Visible = False
        End If
    End Sub

    Private Sub RB_Code_OneCase_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Code_OneCase.CheckedChanged, RB_Code_OneCase.Click
        If RB_Code_OneCase.Checked Then
            Me.LAB_SoilCase.Visible = True
            CBX_SoilCodeCase.Visible = True
            CBX_SoilCodeCase.Enabled = True
            CBX_SoilCode.Enabled = True
            RBTN_SCODES_EDIT.Visible = False
        End If
    End Sub

    Private Sub RB_Code_Multi_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Code_Multi.CheckedChanged, RB_Code_Multi.Click
        If RB_Code_Multi.Checked Then
            Me.LAB_SoilCase.Visible = True
            CBX_SoilCodeCase.Visible = True
            CBX_SoilCodeCase.Enabled = False
            CBX_SoilCode.Enabled = False
            ' The edit button is shown only in multi-code mode; both of the other modes hide it.
            RBTN_SCODES_EDIT.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the case list from the S collection of the selected code and selects its first
    ''' case. An exception, for example from an index of -1 or a code with no cases, is swallowed
    ''' and leaves the list as far as it was filled.
    ''' </summary>
    Private Sub CBX_SoilCode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SoilCode.SelectedIndexChanged
        Dim I As Integer
        Dim I2 As Integer = CBX_SoilCode.SelectedIndex
        Try
            CBX_SoilCodeCase.Items.Clear()
            For I = 0 To SoilCodes(I2).S.Count - 1
                CBX_SoilCodeCase.Items.Add(SoilCodes(I2).S(I).Name)
            Next
            CBX_SoilCodeCase.SelectedIndex = 0
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies UserSoilCodes and reads the current stage's multi-code flags, then splits the first
    ''' case of each copy into parallel arrays, one per factor, all indexed by code.
    ''' </summary>
    Private Sub RBTN_SCODES_EDIT_Click(sender As Object, e As EventArgs) Handles RBTN_SCODES_EDIT.Click
        Dim mySC(UserSoilCodes.Count - 1) As General_SoilCode
        Dim myStageMultSC(UserSoilCodes.Count - 1) As Boolean
        Dim I As Integer
        For I = 0 To UserSoilCodes.Count - 1
            mySC(I) = New General_SoilCode
            mySC(I).ResetCases(0)
            mySC(I) = UserSoilCodes(I).Clone
            ' The flags come from the section's StageCur stage, not from the stage number this
            ' dialog was opened for.
            myStageMultSC(I) = DesignSections(nDES).Stages(DesignSections(nDES).StageCur).Mult_Codes(I)
        Next
        Dim nSC As New Integer
        ' BM has the same length as the flag array. With 3 user codes, nSC is 2 and BM holds 3
        ' flags; with none, nSC is -1 and every loop is skipped.
        nSC = myStageMultSC.GetUpperBound(0)
        Dim BM(nSC) As Boolean
        For I = 0 To nSC
            BM(I) = myStageMultSC(I)
        Next
        Dim IC As Integer = mySC.GetUpperBound(0)
        Dim SCODE_Name(IC) As String
        Dim SCODE_Case_Name(IC) As String
        Dim Fr(IC) As Double
        Dim F_C(IC) As Double
        Dim F_Su(IC) As Double
        Dim F_Wall(IC) As Double
        Dim F_ANCH_T(IC) As Double
        Dim F_ANCH_P(IC) As Double
        Dim F_Lv(IC) As Double
        Dim F_Lp(IC) As Double
        Dim F_EQ(IC) As Double
        Dim F_gDistub(IC) As Double
        Dim F_gSTab(IC) As Double
        Dim F_RES(IC) As Double
        Dim F_DriveEarth(IC) As Double
        Dim F_WaterDR(IC) As Double
        Dim F_WaterRES(IC) As Double
        Dim F_HYDgDST(IC) As Double
        Dim F_HYDgSTAB(IC) As Double

        Dim F_ParatieUseGlobalMult(IC) As Boolean
        Dim CheckCodeCase As Boolean = False

        ' Only case S(0) of each code is read, so any later cases of a code do not reach these
        ' arrays.
        For I = 0 To IC
            SCODE_Name(I) = mySC(I).Name
            SCODE_Case_Name(I) = mySC(I).S(0).Name
            Fr(I) = mySC(I).S(0).F_Fr
            F_C(I) = mySC(I).S(0).F_C
            F_Su(I) = mySC(I).S(0).F_Su
            F_Wall(I) = mySC(I).S(0).F_Wall
            F_ANCH_T(I) = mySC(I).S(0).F_ANCH_T
            F_ANCH_P(I) = mySC(I).S(0).F_ANCH_P
            F_Lv(I) = mySC(I).S(0).F_LV
            F_Lp(I) = mySC(I).S(0).F_LP
            F_EQ(I) = mySC(I).S(0).F_EQ
            F_gDistub(I) = mySC(I).S(0).F_gDSTAB
            F_gSTab(I) = mySC(I).S(0).F_gSTAB
            F_RES(I) = mySC(I).S(0).F_RES

            F_DriveEarth(I) = mySC(I).S(0).F_DriveEarth
            F_WaterDR(I) = mySC(I).S(0).F_WaterDR
            F_WaterRES(I) = mySC(I).S(0).F_WaterRES
            F_HYDgDST(I) = mySC(I).S(0).F_HYDgDST
            F_HYDgSTAB(I) = mySC(I).S(0).F_HYDgSTAB

            F_ParatieUseGlobalMult(I) = mySC(I).S(0).UseGlobalMultiplierInParatie
        Next


        Dim IC2 As Integer
        Try
            ' Only when CheckCodeCase is True does this block replace the contents of
            ' UserSoilCodes. It adds one new code per name, each holding a single case rebuilt
            ' from the arrays.
            If CheckCodeCase Then
                IC2 = SCODE_Name.GetUpperBound(0)
                ReDim mySC(IC2)
                ReDim myStageMultSC(IC2)
                UserSoilCodes.Clear()
                For I = 0 To IC2
                    mySC(I) = New General_SoilCode
                    mySC(I).ResetCases(0)
                    UserSoilCodes.Add(New General_SoilCode)
                    UserSoilCodes(I).ResetCases(0)
                    myStageMultSC(I) = BM(I)
                    mySC(I).Name = SCODE_Name(I)
                    mySC(I).S(0).Name = SCODE_Case_Name(I)
                    mySC(I).S(0).F_ANCH_P = F_ANCH_P(I)
                    mySC(I).S(0).F_ANCH_T = F_ANCH_T(I)
                    mySC(I).S(0).F_C = F_C(I)
                    mySC(I).S(0).F_EQ = F_EQ(I)
                    mySC(I).S(0).F_Fr = Fr(I)
                    mySC(I).S(0).F_LP = F_Lp(I)
                    mySC(I).S(0).F_LV = F_Lv(I)
                    mySC(I).S(0).F_Su = F_Su(I)
                    mySC(I).S(0).F_Wall = F_Wall(I)
                    mySC(I).S(0).F_gDSTAB = F_gDistub(I)
                    mySC(I).S(0).F_gSTAB = F_gSTab(I)
                    mySC(I).S(0).F_RES = F_RES(I)
                    mySC(I).S(0).F_DriveEarth = F_DriveEarth(I)
                    mySC(I).S(0).F_WaterDR = F_WaterDR(I)
                    mySC(I).S(0).F_WaterRES = F_WaterRES(I)

                    mySC(I).S(0).F_HYDgDST = F_HYDgDST(I)
                    mySC(I).S(0).F_HYDgSTAB = F_HYDgSTAB(I)

                    mySC(I).S(0).UseGlobalMultiplierInParatie = F_ParatieUseGlobalMult(I)
                    ' The list entry becomes the same object as mySC(I). The second assignment
                    ' then stores that object's own first case back into itself.
                    UserSoilCodes(I) = mySC(I)
                    UserSoilCodes(I).S(0) = mySC(I).S(0)
                Next


                For S As Integer = 0 To DesignSections(nDesignSection).Stages.Count - 1
                    For I = 0 To myStageMultSC.GetUpperBound(0)
                        DesignSections(nDesignSection).Stages(S).Mult_CodesIsIncludedSet(I, myStageMultSC(I))
                    Next
                Next
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Cancel hides the form without setting GetVals, so the constructor skips writing values and
    ''' skips the reset.
    ''' </summary>
    Private Sub RBTN_Cancel__Click(sender As Object, e As EventArgs) Handles RBTN_Cancel_.Click
        Me.Hide()
    End Sub
End Class
