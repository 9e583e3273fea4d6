' Lets the user query the program's USB protection key and license state, and shows the results.
' Both constructors build a ProtectionHelper, fill the status box, and then open the form modally,
' so construction does not return until the dialog closes. Each button calls one check routine,
' stores its Boolean in a flag outside this form (such as USBkeyFound or VersionEnableHelicals),
' and reports it in a message box. VALM carries the CheckSoilSpecialUBonly result and is handed
' back to the caller of the ByRef constructor once the dialog closes.
Imports DeepExLinkNet

Public Class FRM_Marks
    ''' <summary>
    ''' Holds the latest CheckSoilSpecialUBonly result, which several buttons refresh while the
    ''' dialog is open.
    ''' </summary>
    Public VALM As Boolean
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _protectionHelper = New ProtectionHelper(demoUPW)
        TXT_Status.Text = CheckCurrentUSBstatus()
        ShowDialog()

    End Sub
    Public Sub New(ByRef IsTestB As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _protectionHelper = New ProtectionHelper(demoUPW)
        TXT_Status.Text = CheckCurrentUSBstatus()
        ' The caller's variable gets the result now and is overwritten with VALM after ShowDialog
        ' returns, so a refresh made by a button while the dialog is open is what the caller
        ' finally sees.
        IsTestB = CheckSoilSpecialUBonly()
        VALM = IsTestB
        ShowDialog()
        IsTestB = VALM
    End Sub

    Private Sub BTN_Check_MainLicense_Click(sender As Object, e As EventArgs) Handles BTN_Check_MainLicense.Click
        'Check main license

        Dim DeviceSerial As String

        USBkeyFound = CheckMainVersion() 'This marks the USB key found

        ' DeviceSerial is assigned and used only when USBkeyFound is True, so the message never
        ' reads it unassigned.
        If USBkeyFound Then
            DeviceSerial = _protectionHelper.GetUSBserial()
        End If

        If USBkeyFound Then
            MsgBox("USB Key found with serial:" + DeviceSerial)
        Else
            MsgBox("USB key does not match software")
        End If

    End Sub

    Private Sub BTN_CheckALL_Click(sender As Object, e As EventArgs) Handles BTN_CheckALL.Click
        TXT_Status.Text = CheckCurrentUSBstatus()
        VALM = CheckSoilSpecialUBonly()
    End Sub

    Private Sub BTN_CheckModule1_Click(sender As Object, e As EventArgs) Handles BTN_CheckModule1.Click
        Dim mmessgage As String
        mmessgage = "Helical piles"
        VersionEnableHelicals = CheckModule1()


        If VersionEnableHelicals Then
            MsgBox(mmessgage + " is active")
        Else
            MsgBox(mmessgage + " is not active")
        End If

    End Sub

    Private Sub BTN_CheckModule2_Click(sender As Object, e As EventArgs) Handles BTN_CheckModule2.Click
        Dim mmessgage As String
        mmessgage = "Regular pile types"
        VersionNonHelical = CheckModule2()

        If VersionNonHelical Then
            MsgBox(mmessgage + " is active")
        Else
            MsgBox(mmessgage + " is not active")
        End If
    End Sub

    Private Sub BTN_CheckModule_3_Click(sender As Object, e As EventArgs) Handles BTN_CheckModule_3.Click
        Dim mmessgage As String
        mmessgage = "Lateral analysis"
        EnableLateralPileAnalysis = CheckModule3()
        If EnableLateralPileAnalysis Then
            MsgBox(mmessgage + " is active")
        Else
            MsgBox(mmessgage + " is not active")
        End If
    End Sub

    Private Sub BTN_CheckNetworkUSB_Click(sender As Object, e As EventArgs) Handles BTN_CheckNetworkUSB.Click

        VersionIsNetwork = CheckNetworkVersion()

        If VersionIsNetwork Then
            MsgBox("Network key found with maximum users")
        Else
            MsgBox("USB key is not a network version")
        End If

    End Sub

    Private Sub BTN_PCGUARD_Click(sender As Object, e As EventArgs) Handles BTN_PCGUARD.Click

        Dim myform As New FRM_ActivatePC_Guard
        Dim messagebox As String = "Program is not licensed (PCGC)"
        ' VALlicensed is read from a new instance straight after construction, and that form is
        ' not shown here.
        Dim isLicensed As Boolean = myform.VALlicensed
        If isLicensed Then
            messagebox = "Program is licensed (PCGC)"
        End If
        MsgBox(messagebox, , MyProgName + ": License check")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BTN_Check_License_Status.Click
        Dim tmeMessage As String = ""

        CheckDesignCodeSpecial(tmeMessage)

        ' Shows the shared GeneralLicStatus text, read after CheckDesignCodeSpecial has run.
        TXT_Status.Text = GeneralLicStatus
        VALM = CheckSoilSpecialUBonly()
    End Sub
End Class
