' Modal dialog for editing one reinforcement layer. Each editing constructor stores the layer,
' fills the rebar combo, loads the fields with UpdateFrm and blocks on ShowDialog. OK validates
' the entries, sets GetVals and hides the form, which ends ShowDialog. The constructor then reads
' the fields back with GetFrm or GetFrmPrestress and assigns the layer to the ByRef argument. The
' placement toggles write straight into myRL, and both readers copy that placement back.
Imports System.Xml

Public Class FRM_ReinforcementLayerEdit
    Public GetVals As Boolean

    Dim myRL As ReinforcementLayer
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub
    Private Sub InitFormLocale()
        Call MOD_Localization.InitFormLocale(Me)
    End Sub

    Public Sub New(ByRef RL As Object)

        ' This call is required by the designer.
        InitializeComponent()
        InitFormLocale()

        myRL = RL
        ' Offers rebars of the first design section's size standard.
        Call UploadARebarCBX(CBX_Rtop, Rebars(), DesignSections(0).SizeStandard, 0)

        Call UpdateFrm(myRL)

        'Showmodalform
        Me.ShowDialog() 'Showform

        ' Only OK sets GetVals, so Cancel leaves RL unassigned.
        If GetVals Then
            Call GetFrm(myRL)
            RL = myRL
        End If

    End Sub
    Public Sub New(ByRef RL As Object, PrestressedReb As Object)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        myRL = RL
        Me.CBX_Rtop.Items.Add(PrestressedReb.R.Name)

        Call UpdateFrm(myRL)

        'Showmodalform
        Me.ShowDialog() 'Showform

        If GetVals Then
            Call GetFrmPrestress(myRL)
            RL = myRL
            ' The combo holds only the prestressed rebar's name, so the rebar comes from
            ' PrestressedReb rather than a lookup.
            RL.R = PrestressedReb.R
        End If


    End Sub

    Private Sub UpdateFrm(ByRef R As ReinforcementLayer)
        Try
            ' An empty name shows a single space; exceptions, such as a missing rebar, are
            ' swallowed.
            If R.R.Name <> "" Then CBX_Rtop.Text = R.R.Name Else CBX_Rtop.Text = " "
        Catch ex As Exception

        End Try

        TXT_NRtop.Text = R.nBars

        TXT_X1.Text = R.X1
        TXT_X2.Text = R.X2
        TXT_Y1.Text = R.Y1
        TXT_Y2.Text = R.Y2
        TXT_Ang1.Text = R.ang1
        TXT_Ang2.Text = R.ang2
        TXT_Rad.Text = R.RA

        'placement
        Select Case R.Placement
            Case ReinforcementPlacementType.Always
                Me.SPLT_Placement.Text = "Placement: " & vbCrLf & Me.TOG_R_Always.Text
            Case ReinforcementPlacementType.OnlyAtMiddleSections
                Me.SPLT_Placement.Text = "Placement: " & vbCrLf & Me.TOG_PLACE_MIDDLE.Text
            Case ReinforcementPlacementType.OnlyAtEndSections
                Me.SPLT_Placement.Text = "Placement: " & vbCrLf & Me.TOG_PLACE_ENDS.Text
        End Select

        ' Circular layers hide the second-point group, show the radius and angle group, and need a
        ' taller form (300 versus 250).
        If R.IsCircular Then
            GRB_PT2.Visible = False
            GRB_CIRC.Visible = True

            Me.Height = 300
        Else
            GRB_CIRC.Visible = False
            Me.Height = 250
        End If

    End Sub

    Private Sub GetFrm(ByRef R As ReinforcementLayer)
        Try
            R.R = RebarFrom(Rebars(), CBX_Rtop.Text)
        Catch ex As Exception

        End Try

        ' Text converts implicitly to numbers, relying on OK's IsNumeric check.
        R.nBars = TXT_NRtop.Text

        R.X1 = TXT_X1.Text
        R.X2 = TXT_X2.Text
        R.Y1 = TXT_Y1.Text
        R.Y2 = TXT_Y2.Text
        R.ang1 = TXT_Ang1.Text
        R.ang2 = TXT_Ang2.Text
        R.RA = TXT_Rad.Text

        ' Placement was set on myRL by the toggle handlers while the dialog was open.
        R.Placement = myRL.Placement
    End Sub

    Private Sub GetFrmPrestress(ByRef R As ReinforcementLayer)
        R.nBars = TXT_NRtop.Text

        R.X1 = TXT_X1.Text
        R.X2 = TXT_X2.Text
        R.Y1 = TXT_Y1.Text
        R.Y2 = TXT_Y2.Text
        R.ang1 = TXT_Ang1.Text
        R.ang2 = TXT_Ang2.Text
        R.RA = TXT_Rad.Text

        R.Placement = myRL.Placement
    End Sub

    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTNOk.Click
        ' The first non-numeric box gets focus and the dialog stays open.
        For Each T As Control In {TXT_NRtop, TXT_X1, TXT_X2, TXT_Y1, TXT_Y2, TXT_Ang1, TXT_Ang2, TXT_Rad}
            If Not IsNumeric(T.Text) Then
                MsgBox("Please enter a numeric value.")
                T.Focus()
                Exit Sub
            End If
        Next
        GetVals = True
        Me.Hide()
    End Sub


    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' One handler serves all three toggles; On Error Resume Next ignores failures of the
    ''' late-bound text and tag reads.
    ''' </summary>
    Private Sub TOG_R_Always_Click(sender As Object, e As EventArgs) Handles TOG_R_Always.Click, TOG_PLACE_ENDS.Click, TOG_PLACE_MIDDLE.Click
        On Error Resume Next
        Me.SPLT_Placement.Text = "Placement: " & vbCrLf & sender.text
        myRL.Placement = sender.tag
    End Sub
End Class
