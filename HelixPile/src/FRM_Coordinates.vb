' Modal dialog for editing one point's X and Z coordinates, with a second constructor that only
' sets up the form and passes it to AddControlFormToXml with the given document and node. The
' editing constructor fills the boxes, blocks in ShowDialog, and writes the values back through
' its ByRef arguments only if OK set GetValues. The Validating handlers enforce the allowed
' ranges. The OK handler may ask before clearing the calculated flags of the section chosen at
' construction.
Imports System.Xml
Public Class FRM_Coordinates

    Public Structure DDpoint
        Dim X As Double
        Dim Y As Double
    End Structure
    Public GetValues As Boolean
    Private MyP1 As MODgraphs.Dpoint
    ''' <summary>
    ''' The Y member carries the Z coordinate. Both points start as the caller's values rounded to 3
    ''' decimals, so 1.23456 shows as 1.235.
    ''' </summary>
    Private MyP As MODgraphs.Dpoint
    Private MyXmin As Double
    Private MyXmax As Double
    Private MyZmin As Double
    Private MyZmax As Double
    Private nSectionCur As Integer

    Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    Sub New(ByRef Xpp As Double, ByRef Ypp As Double, ByVal EnableX As Boolean, ByVal EnableZ As Boolean, ByVal Xmin As Double, _
    ByVal Xmax As Double, ByVal Zmin As Double, ByVal Zmax As Double, ByVal nSectionCur1 As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        Me.nSectionCur = nSectionCur1
        ' The section index is replaced by GetMyDSparent's result, which the OK handler and
        ' ExamineAllLinks then both use.
        Me.nSectionCur = GetMyDSparent(DesignSections, Me.nSectionCur)
        MyXmin = Xmin
        MyXmax = Xmax
        MyZmin = Zmin
        MyZmax = Zmax
        MyP.X = Math.Round(Xpp, 3)
        MyP.Y = Math.Round(Ypp, 3)
        TXT_X.Text = CStr(MyP.X)
        TXT_Z.Text = CStr(MyP.Y)
        MyP1 = MyP
        TXT_X.Enabled = EnableX
        TXT_Z.Enabled = EnableZ
        Label1.Text = GeneralInfo.UnitL
        Label2.Text = GeneralInfo.UnitL

        ' ShowDialog returns once OK or Cancel hides the form, so the code below sees the final
        ' GetValues.
        ShowDialog()

        If GetValues Then
            Xpp = MyP1.X
            Ypp = MyP1.Y
            ExamineAllLinks(Me.nSectionCur, DesignSections)
        End If

    End Sub


    ''' <summary>
    ''' An empty box becomes "0", so a blank entry is accepted as zero. A non-numeric entry throws,
    ''' and the calling handler's Catch turns that into the error text.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As System.Object)

        If sender.Text.Length = 0 Then sender.Text = "0"
        If Not IsNumeric(CStr(sender.Text)) Then
            Throw New System.Exception("Enter a numeric value")
        End If

    End Sub

    Private Sub TXT_X_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles TXT_X.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_X_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles TXT_X.Validating

        Dim aValue As Double
        Dim strError As String

        Try
            ValidateNumber(sender)
            aValue = CDbl(sender.Text)
            ' Bounds are inclusive and only checked when the box is enabled. With Xmin 0 and Xmax
            ' 10, 10 passes and 10.001 fails. The message rounds the bounds to 2 decimals.
            If (TXT_X.Enabled AndAlso ((aValue < MyXmin) Or (aValue > MyXmax))) Then
                strError = "X must be between " & CStr(Math.Round(MyXmin, 2)) & " & " & CStr(Math.Round(MyXmax, 2))
                Throw New System.Exception(strError)
            End If

        Catch ex As System.Exception
            ' Cancelling validation keeps focus in the box until the entry is valid.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Z_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles TXT_Z.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Z_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles TXT_Z.Validating

        Dim aValue As Double
        Dim strError As String

        Try
            ValidateNumber(sender)
            aValue = CDbl(sender.Text)
            ' Same inclusive check as for X, using the Z limits.
            If (TXT_Z.Enabled AndAlso ((aValue < MyZmin) Or (aValue > MyZmax))) Then
                strError = "Zmust be between " & CStr(Math.Round(MyZmin, 2)) & " & " & CStr(Math.Round(MyZmax, 2))
                Throw New System.Exception(strError)
            End If
        Catch ex As System.Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Dim s As Integer
        ' OK stores the typed values into MyP1 before any prompt.
        GetValues = True
        MyP1.X = CDbl(TXT_X.Text)
        MyP1.Y = CDbl(TXT_Z.Text)

        If IsCalculated Then
            If LangNumber = 1 Then
                s = MsgBox("Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf & _
                           "Si desidera procedere?", MsgBoxStyle.OkCancel, MyProgName & " Avviso")
            Else
                s = MsgBox("This action will reset project results." & vbCrLf & _
                           "Do you want to proceed?", MsgBoxStyle.OkCancel, MyProgName & " WARNING")
            End If
            ' 1 is the OK result. Accepting clears the calculated flag of the current stage and of
            ' the section before closing.
            If s = 1 Then
                MyP1.X = CDbl(TXT_X.Text)
                MyP1.Y = CDbl(TXT_Z.Text)
                DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).IsCalculated = False
                DesignSections(nSectionCur).IsCalculated = False
            Else
                MyP1.X = CDbl(TXT_X.Text)
                MyP1.Y = CDbl(TXT_Z.Text)
                ' Declining leaves the dialog open with GetValues false, so the caller's values
                ' stay unchanged unless OK is pressed again.
                GetValues = False
                Exit Sub
            End If
        End If

        GetValues = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        ' Hiding without setting GetValues makes the constructor skip the write-back unless an
        ' earlier accepted OK already set it.
        Me.Hide()
    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub
End Class
