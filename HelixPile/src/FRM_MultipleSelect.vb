''' <summary>
''' Shows a modal list of item numbers of one kind (left or right points, line loads, surcharges,
''' footings or supports), lets the user pick one, then opens an editor for it or erases it. The
''' array constructor runs the whole cycle itself: it stores the arrays and checks a radio button.
''' That button's CheckedChanged handler refills LST_Items through Update_Multiple_Form. The
''' constructor then shows the dialog, acts on the choice after OK, and disposes the form. The list
''' index of the chosen entry is used as an index into the array of the checked kind. That array
''' gives the stored number used against DesignSections(nSectionCur) and stage nST.
''' </summary>
Public Class FRM_MultipleSelect


#Region "Private Variables"
    ''' <summary>
    ''' Index into DesignSections; it is set only by the array constructor and is read by every edit
    ''' and erase step.
    ''' </summary>
    Private nSectionCur As Integer
#End Region

    ''' <summary>
    ''' Stored item numbers per kind; list entry i shows the value at index i of the array of the
    ''' checked kind.
    ''' </summary>
    Public PL() As Integer
    Public PR() As Integer
    Public L() As Integer
    Public S() As Integer
    Public F() As Integer
    Public SP() As Integer
    ''' <summary>
    ''' Stage index, copied from the section's StageCur when the array constructor runs.
    ''' </summary>
    Public nST As Integer
    ''' <summary>
    ''' Set only by BTNOk; after the dialog closes it decides whether anything is edited or erased.
    ''' </summary>
    Public EditVal As Boolean = False
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()
        ' This constructor fills no arrays and shows no dialog; it only passes the form to
        ' AddControlFormToXml with the given document and element.
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    Sub New(ByVal LST_PL() As Int32, ByVal LST_PR() As Int32, ByVal LST_L() As Int32, ByVal LST_S() As Int32, ByVal LST_SP() As Int32, ByVal LST_F() As Int32, ByVal xT1 As Double, ByVal ZT1 As Double, ByVal nSectionCur1 As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        Me.nSectionCur = nSectionCur1
        Me.nST = DesignSections(Me.nSectionCur).StageCur

        ' Erase mode is on when either the PushErase flag or the "PushErase" command is active;
        ' the same test picks the action after the dialog closes.
        If PushErase = True Or DeepCommandManager.IsActive("PushErase") Then
            Me.Text = "Available items to ERASE"
            Me.BTNOk.Text = "ERASE"
        End If
        TXT_X.Text = Math.Round(xT1, 3)
        TXT_Z.Text = Math.Round(ZT1, 3)
        ' Add any initialization after the InitializeComponent() call.
        Dim nE As Int32
        ' A Nothing array makes GetUpperBound throw, which moves on to the next kind. An empty
        ' array returns -1 and is still taken. So PR is read only when LST_PL is Nothing, and the
        ' other four kinds only when both point arrays are Nothing.
        Try 'PL
            nE = LST_PL.GetUpperBound(0)
            ReDim PL(nE)
            ' The ReDim above is replaced at once, so the field holds the caller's array itself.
            PL = LST_PL
            RB_Points.Checked = True
        Catch ex As Exception
            Try 'PR
                nE = LST_PR.GetUpperBound(0)
                ReDim PR(nE)
                PR = LST_PR
                RB_Points.Checked = True
            Catch ex2 As Exception
                ' These four blocks each check their own button, so among non-Nothing arrays the
                ' last in the order L, S, F, SP ends up checked and fills the list.
                Try
                    nE = LST_L.GetUpperBound(0)
                    ReDim L(nE)
                    L = LST_L
                    RB_LineLoads.Checked = True
                    RB_LineLoads.Enabled = True
                Catch ex3 As Exception

                End Try
                Try
                    nE = LST_S.GetUpperBound(0)
                    ReDim S(nE)
                    S = LST_S
                    RB_Surcharges.Checked = True
                    RB_Surcharges.Enabled = True
                Catch ex3 As Exception

                End Try
                Try
                    nE = LST_F.GetUpperBound(0)
                    ReDim F(nE)
                    F = LST_F
                    RB_Footings.Checked = True
                    RB_Footings.Enabled = True
                Catch ex3 As Exception

                End Try
                Try
                    nE = LST_SP.GetUpperBound(0)
                    ReDim SP(nE)
                    SP = LST_SP
                    RB_Supports.Checked = True
                    RB_Supports.Enabled = True
                Catch ex3 As Exception

                End Try
            End Try
        End Try
        ' Assumes the handler run by the Checked assignments has put at least one entry in
        ' LST_Items.
        LST_Items.SelectedIndex = 0
        ' Blocks until BTNOk or BTNCancel hides the form, which ends the modal loop.
        Me.ShowDialog()

        ' The edit branch runs unless PushErase is True or the "PushErase" command is active, as
        ' with the title switch above.
        If PushErase <> True And Not DeepCommandManager.IsActive("PushErase") Then
            If EditVal = True Then
                Me.LaunchEditOptions()
            End If
        Else
            ' And binds tighter than Or, so this reads (PushErase And EditVal) Or (command active
            ' And EditVal); Cancel leaves EditVal False and nothing is erased.
            If PushErase = True And EditVal = True Or DeepCommandManager.IsActive("PushErase") And EditVal = True Then
                MyForm_EraseItems()
            End If
        End If

        Me.Hide()
        Try
            ' The form disposes itself, so the caller only constructs it and reads no result from
            ' it.
            Me.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' nI selects the type: 0 points, 1 line loads, 2 surcharges, 3 footings, 4 supports.
    ''' </summary>
    Sub Update_Multiple_Form(ByVal MyN As Int32, ByVal nI As Integer, ByRef PL() As Integer, ByRef PR() As Integer, ByRef L() As Int32, ByRef S() As Int32, ByRef SP() As Int32, ByRef F() As Int32)
        Dim sTmp() As String
        LST_Items.Items.Clear()
        Dim i, nU1, nU2, nE As Int32
        nU1 = 0
        nU2 = 0
        Select Case nI
            Case 0
                'PL
                Try
                    nU1 = PL.GetUpperBound(0)
                    If nU1 >= 0 Then
                        nE = nU1
                        ReDim sTmp(nE)
                        For i = 0 To nU1
                            ' Left points go first. Entry k then maps to PL(k) for k up to nU1,
                            ' and a later entry k maps to PR(k - nU1 - 1).
                            LST_Items.Items.Add("Left Point " & PL(i))
                        Next
                    End If
                Catch ex As Exception

                End Try
                'PR
                Try
                    nU2 = PR.GetUpperBound(0)

                    If nU2 >= 0 Then
                        nE = nU1 + nU2
                        ReDim Preserve sTmp(nE)
                        For i = 0 To nU2
                            LST_Items.Items.Add("Right Point " & PR(i))
                        Next
                    End If
                Catch ex As Exception

                End Try
            Case 1
                Try
                    nU1 = L.GetUpperBound(0)

                    If nU1 >= 0 Then
                        nE = nU1
                        ReDim sTmp(nE)
                        For i = 0 To nU1
                            LST_Items.Items.Add("Line Load " & L(i))
                        Next
                    End If
                Catch ex As Exception

                End Try
            Case 2
                Try
                    nU1 = S.GetUpperBound(0)

                    If nU1 >= 0 Then
                        nE = nU1
                        ReDim sTmp(nE)
                        For i = 0 To nU1
                            LST_Items.Items.Add("Surcharge " & S(i))
                        Next
                    End If
                Catch ex As Exception

                End Try

            Case 3
                Try
                    nU1 = F.GetUpperBound(0)

                    If nU1 >= 0 Then
                        For i = 0 To nU1
                            LST_Items.Items.Add("Footing " & F(i))
                        Next
                    End If
                Catch ex As Exception

                End Try

            Case 4
                Try
                    nU1 = SP.GetUpperBound(0)

                    If nU1 >= 0 Then
                        nE = nU1
                        ReDim sTmp(nE)
                        For i = 0 To nU1
                            LST_Items.Items.Add("Support " & SP(i))
                        Next
                    End If
                Catch ex As Exception

                End Try
        End Select

    End Sub

    ''' <summary>
    ''' Each handler acts only for the button being checked, so the button being unchecked in the
    ''' same switch does not refill the list a second time.
    ''' </summary>
    Sub RB_Points_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Points.CheckedChanged
        If sender.checked = True Then
            Update_Multiple_Form(nST, 0, PL, PR, L, S, SP, F)
        End If
    End Sub

    Private Sub RB_LineLoads_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_LineLoads.CheckedChanged
        If sender.checked = True Then
            Update_Multiple_Form(nST, 1, PL, PR, L, S, SP, F)
        End If
    End Sub

    Private Sub RB_Surcharges_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Surcharges.CheckedChanged
        If sender.checked = True Then
            Update_Multiple_Form(nST, 2, PL, PR, L, S, SP, F)
        End If
    End Sub

    Private Sub RB_Footings_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Footings.CheckedChanged
        If sender.checked = True Then
            Update_Multiple_Form(nST, 3, PL, PR, L, S, SP, F)
        End If
    End Sub

    Private Sub RB_Supports_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Supports.CheckedChanged
        If sender.checked = True Then
            Update_Multiple_Form(nST, 4, PL, PR, L, S, SP, F)
        End If
    End Sub

    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Hiding, not closing, returns control to the constructor after ShowDialog while the form can
    ''' still be read.
    ''' </summary>
    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        EditVal = True
        Me.Hide()

    End Sub
    ''' <summary>
    ''' Only the first checked kind whose array is not Nothing opens an editor. Exit Sub stops the
    ''' later checks. Each editor form is built and then disposed here, so any work it does must
    ''' happen in its constructor.
    ''' </summary>
    Private Sub LaunchEditOptions()
        Dim nU1, I1 As Int32
        Dim bRet As Boolean = False
        I1 = LST_Items.SelectedIndex
        Dim bBtm As Boolean
        If RB_Points.Checked = True Then
            Try
                nU1 = PL.GetUpperBound(0)
                ' bBtm compares the stored number with the upper bound of PL. For PL = {0, 3, 5},
                ' nU1 = 2: entry 0 holds 0, giving False, and entry 2 holds 5, which is not 2,
                ' giving True.
                If PL(I1) = 0 Or PL(I1) = nU1 Then
                    bBtm = False
                Else
                    bBtm = True
                End If
                If nU1 >= 0 Then
                    ' The stored number indexes the stage's SurfaceL to get the X and Y passed to
                    ' the editor, with the project's left, right, bottom and top limits.
                    Dim FCoor As New FRM_Coordinates(DesignSections(Me.nSectionCur).Stages(Me.nST).SurfaceL(PL(I1)).X, DesignSections(Me.nSectionCur).Stages(Me.nST).SurfaceL(PL(I1)).Y, bBtm, True, DesignSections(Me.nSectionCur).ProjectInfo.Left, DesignSections(Me.nSectionCur).ProjectInfo.Right, DesignSections(Me.nSectionCur).ProjectInfo.Bottom, DesignSections(Me.nSectionCur).ProjectInfo.Top, Me.nSectionCur)
                    FCoor.Dispose()
                    Exit Sub
                End If
            Catch ex As Exception

            End Try
        End If
        If RB_LineLoads.Checked = True Then

            Try
                nU1 = L.GetUpperBound(0)

                If nU1 >= 0 Then

                    Dim FLin As New FRM_EditLineLoad(L(I1), Me.nST, Me.nSectionCur)
                    FLin.Dispose()
                    Exit Sub
                End If
            Catch ex As Exception

            End Try
        End If
        If RB_Surcharges.Checked = True Then

            Try
                nU1 = S.GetUpperBound(0)

                If nU1 >= 0 Then

                    Dim FsurfL As New FRM_EditSurfaceLoad(S(I1), Me.nST, Me.nSectionCur)
                    FsurfL.Dispose()
                    Exit Sub
                End If
            Catch ex As Exception

            End Try
        End If
        If RB_Supports.Checked = True Then

            Try
                nU1 = SP.GetUpperBound(0)

                If nU1 >= 0 Then

                    ' bRet is passed in but not read after the call returns.
                    Dim FSup As New FRM_HelicalPileSupport(SP(I1), Me.nST, Me.nSectionCur, bRet)
                    FSup.Dispose()
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs after OK in erase mode. The user must answer Yes before anything changes. Only line
    ''' loads, supports and surcharges have an erase branch, so points and footings leave the
    ''' section unchanged.
    ''' </summary>
    Public Sub MyForm_EraseItems()
        Dim erT1 As MsgBoxResult
        Dim I1 As Int32
        Dim sT1, s As String
        I1 = LST_Items.SelectedIndex
        s = "Are you sure you want to erase this item?"
        Beep()
        sT1 = "DEEP: WARNING"
        erT1 = MsgBox(s, MsgBoxStyle.YesNo, sT1)
        If erT1 = MsgBoxResult.Yes Then
            If RB_LineLoads.Checked = True Then
                ' Line loads and surcharges are removed from the section collections by their
                ' stored numbers L(I1) and S(I1). Each erase is followed by ResetCalculated on the stages.
                DesignSections(Me.nSectionCur).LineLoads.RemoveAt(L(I1))
                ' Erasing changes the section's inputs, so ResetCalculated is called on the stages
                ' after each erase.
                ResetCalculated(DesignSections(Me.nSectionCur).Stages(), DesignSections(Me.nSectionCur).StageCur, True)
            ElseIf RB_Supports.Checked = True Then
                Dim mySup As New Helical_Pile
                ' Supports are removed through Helical_Pile.Erase_HelicalSupport, which is given
                ' the section and its PileSupports collection rather than a plain RemoveAt.
                mySup.Erase_HelicalSupport(SP(I1), DesignSections(Me.nSectionCur).PileSupports, DesignSections(Me.nSectionCur), True)
                ResetCalculated(DesignSections(Me.nSectionCur).Stages(), DesignSections(Me.nSectionCur).StageCur, True)
            ElseIf RB_Surcharges.Checked = True Then
                DesignSections(Me.nSectionCur).Surcharges.RemoveAt(Me.S(I1))
                ResetCalculated(DesignSections(Me.nSectionCur).Stages(), DesignSections(Me.nSectionCur).StageCur, True)
            End If
            Exit Sub
        Else
            Exit Sub
        End If
    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)

    End Sub

End Class
