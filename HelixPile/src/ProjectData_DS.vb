''' <summary>
''' Name and model limits of one design section. The limits are the full model extents
''' (ProjectInfo); the view extents (MyInfo) are reset to them. Shows itself from the constructor.
''' </summary>
Public Class ProjectData_DS
    ''' <summary>
    ''' Only set by OK once all four limits parse and pass the order check; Cancel leaves it False,
    ''' so the caller can tell whether the section changed.
    ''' </summary>
    Public GetVals As Boolean
    Private nDS As Integer

    Public Sub New(ByVal nDesignSectionEdit As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        nDS = nDesignSectionEdit
        With Project3D.DesignSections(nDS)
            TXT_Name.Text = .Name
            TXT_Left.Text = .ProjectInfo.Left
            TXT_Right.Text = .ProjectInfo.Right
            TXT_Top.Text = .ProjectInfo.Top
            TXT_Bottom.Text = .ProjectInfo.Bottom
            LAB_Units.Text = "Units: " & .ProjectInfo.UnitL
        End With
        ' Blocks here until OK or Cancel hides the form.
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim L, R, T, B As Double
        ' And, not AndAlso, runs every TryParse; if any one fails, the dialog stays open and
        ' nothing is written.
        If Not (Double.TryParse(TXT_Left.Text, L) And Double.TryParse(TXT_Right.Text, R) And Double.TryParse(TXT_Top.Text, T) And Double.TryParse(TXT_Bottom.Text, B)) Then
            MsgBox("Model limits must be numbers.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
        End If
        ' Equal values also fail (e.g. left 5, right 5), so a zero-width or zero-height extent is
        ' refused.
        If R <= L Or T <= B Then
            MsgBox("Right must exceed left and top must exceed bottom.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
        End If
        With Project3D.DesignSections(nDS)
            ' A blank name keeps the existing name.
            If TXT_Name.Text.Trim <> "" Then .Name = TXT_Name.Text.Trim
            .ProjectInfo.Left = L : .ProjectInfo.Right = R : .ProjectInfo.Top = T : .ProjectInfo.Bottom = B
            .MyInfo.Left = L : .MyInfo.Right = R : .MyInfo.Top = T : .MyInfo.Bottom = B
        End With
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub
End Class
