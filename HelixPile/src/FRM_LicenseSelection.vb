' Shows a modal dialog where the user picks one of three mutually exclusive licensing options, and
' returns the choice in the public val field. The constructor turns the incoming code into a
' selection index and syncs the checkboxes through getCkBoxes. It then blocks in ShowDialog until
' a button hides the form. Confirming converts the index back to a code; otherwise the incoming
' code is kept, with 0 turned into 3.
Imports System.ComponentModel

Public Class FRM_LicenseSelection

    ''' <summary>
    ''' Selection index: 0, 1 or 2 for the three option boxes; it is -1 until set. A code outside
    ''' 0–3 leaves it at -1, so getCkBoxes leaves every box as it is.
    ''' </summary>
    Public selectedLicenseing As Integer = -1
    Public StandardCloudLicensing As Integer = 0
    Public UsbSingleLicensing As Integer = 0
    Public UsbNetworkLicensing As Integer = 0
    Public GetVals As Object = False
    Public val As Integer = 0
    Friend Sub New(ByRef MyVal As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        UsbOptionsPanel.Visible = False
        ' Codes 0 and 3 both select index 0. For code 3 the panel stays hidden because it was
        ' hidden just above.
        Select Case MyVal
            Case 0
                selectedLicenseing = 0
                CkBx_DX_CLOUD2.Checked = False
                UsbOptionsPanel.Visible = False
            Case 1
                selectedLicenseing = 1
                UsbOptionsPanel.Visible = True
                CkBx_DX_CLOUD2.Checked = True
            Case 2
                selectedLicenseing = 2
                UsbOptionsPanel.Visible = True
                CkBx_DX_CLOUD2.Checked = True
            Case 3
                selectedLicenseing = 0
                CkBx_DX_CLOUD2.Checked = False
        End Select

        getCkBoxes()

        val = MyVal
        ' ShowDialog blocks until Button1 or Button2 calls Hide, so the code below runs only after
        ' the user answers.
        Me.ShowDialog()


        ' Index 0 goes back as code 3, so passing 0 and confirming without a change gives 3.
        If GetVals Then
            Select Case selectedLicenseing
                Case 0
                    val = 3
                Case 1
                    val = 1
                Case 2
                    val = 2
            End Select
        Else
            If val = 0 Then
                val = 3
            End If
        End If


    End Sub

    Private Sub getCkBoxes()

        Select Case selectedLicenseing
            Case 0
                CkBx_DX_CLOUD.Checked = True
                Chk_Usb.Checked = False
                Chck_Usb_Network.Checked = False
            Case 1
                CkBx_DX_CLOUD.Checked = False
                Chk_Usb.Checked = True
                Chck_Usb_Network.Checked = False
            Case 2
                CkBx_DX_CLOUD.Checked = False
                Chk_Usb.Checked = False
                Chck_Usb_Network.Checked = True
            Case Else
                Exit Sub
        End Select

    End Sub

    Private Sub CkBx_DX_CLOUD2_CheckedChanged(sender As Object, e As EventArgs) Handles CkBx_DX_CLOUD2.CheckedChanged

        Select Case CkBx_DX_CLOUD2.Checked
            Case True
                UsbOptionsPanel.Visible = True
            Case False
                UsbOptionsPanel.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' These handlers use Click rather than CheckedChanged, so the Checked changes made in
    ''' getCkBoxes do not call them again. Setting Checked back to True stops a click from clearing
    ''' the only selected box.
    ''' </summary>
    Private Sub CkBx_DX_CLOUD_CheckedChanged(sender As Object, e As EventArgs) Handles CkBx_DX_CLOUD.Click

        CkBx_DX_CLOUD.Checked = True
        selectedLicenseing = 0
        getCkBoxes()

    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles Chk_Usb.Click

        Chk_Usb.Checked = True
        selectedLicenseing = 1
        getCkBoxes()

    End Sub

    Private Sub Chck_Usb_Network_CheckedChanged(sender As Object, e As EventArgs) Handles Chck_Usb_Network.Click

        Chck_Usb_Network.Checked = True
        selectedLicenseing = 2
        getCkBoxes()

    End Sub


    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click

        GetVals = True
        Me.Hide()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        GetVals = False
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Ignores the incoming value, sets the caller's variable to 3 and returns that same 3.
    ''' </summary>
    Shared Function GoToNew(ByRef MyVal As Integer) As Integer

        MyVal = 3
        Return MyVal

    End Function

End Class
