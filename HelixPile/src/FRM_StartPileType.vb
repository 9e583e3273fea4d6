''' <summary>
''' A modal dialog that runs entirely inside its constructor. It preselects the section type and
''' method from the caller's values, shows itself, and once Continue sets GetVals and hides it,
''' turns the choices into StartPTYPE.
''' </summary>
Public Class FRM_StartPileType
    Public StartPTYPE As Integer
    Public GetVals As Boolean
    Public Sub New(ByRef IsHelical As Boolean, ByRef PTYPE_NH As Integer)

        ' This call is required by the designer.
        InitializeComponent()
        If IsHelical = True Then
            Me.HsectionType.SelectedIndex = 0
        Else
            Me.HsectionType.SelectedIndex = 1
        End If
        ' When VersionNonHelical is False, index 0 is forced and locked, overriding IsHelical.
        If VersionNonHelical = False Then
            Me.HsectionType.SelectedIndex = 0
            Me.HsectionType.Enabled = False
        Else
            If VersionEnableHelicals = False Then
                Me.HsectionType.Enabled = False
            End If
        End If

        ' A PTYPE_NH of 0 or below selects the first method; 3 selects index 2.
        Me.CBX_PileTypeMethod.SelectedIndex = Math.Max((PTYPE_NH - 1), 0)
        Me.ShowDialog()
        If GetVals = True Then
            'defaults
            StartPTYPE = CBX_PileTypeMethod.SelectedIndex + 1
            If HsectionType.SelectedIndex = 0 Then
                ' Section index 0 yields -1 whatever method was chosen.
                StartPTYPE = -1
            End If
            ' This check runs last, so it overrides the -1 with 1.
            If VersionNonHelical = True And VersionEnableHelicals = False Then
                StartPTYPE = 1
            End If
        End If


    End Sub

    Private Sub BTN_Continue_Click(sender As Object, e As EventArgs) Handles BTN_Continue.Click
        GetVals = True
        ' Hide, not Close, lets ShowDialog return with the controls still readable.
        Me.Hide()
    End Sub
    Private Sub HsectionType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles HsectionType.SelectedIndexChanged
        Select Case Me.HsectionType.SelectedIndex
            Case = 0
                Me.PAN_PileTypeMethod.Visible = False
            Case = 1
                Me.PAN_PileTypeMethod.Visible = True
        End Select
    End Sub
End Class
