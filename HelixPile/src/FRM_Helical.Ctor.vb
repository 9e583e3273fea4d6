' Constructors of the helical section editor: the translation export and the modal editor of the
' project's helical sections (it shows itself and writes back on OK, like the other editors).
Partial Public Class FRM_Helical
    ''' <summary>Builds and localizes the controls and records the form in the translation XML only.</summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Opens modally on helical section iSel. Edits go to copies in Htemp; OK copies them to
    ''' Project3D.HelicalAnchors (GetTiebackValues) and resets the results of design section nSectionCur1.</summary>
    Public Sub New(ByVal iSel As Integer, ByVal nSectionCur1 As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        nSectionCur = nSectionCur1
        If Project3D.HelicalAnchors Is Nothing Then ReDim Project3D.HelicalAnchors(0) : Project3D.HelicalAnchors(0) = New MOD_Helical.Helical_Anchor
        MOD_Helical.Helical_Anchor.Copy(Project3D.HelicalAnchors, Htemp)
        UpdateCBXfins(CBX_FINS, Project3D.PileFinConfigs)
        For Each H As MOD_Helical.Helical_Anchor In Htemp
            LST_Tiebacks.Items.Add(H.Name)
        Next
        LST_Tiebacks.SelectedIndex = Math.Max(0, Math.Min(iSel, Htemp.GetUpperBound(0)))
        ShowDialog()
        If GetValues Then GetTiebackValues()
    End Sub

    ''' <summary>The selected section is shown in the boxes (first plate in the single-plate boxes).</summary>
    Private Sub LST_Tiebacks_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_Tiebacks.SelectedIndexChanged
        nLST = LST_Tiebacks.SelectedIndex
        If nLST >= 0 Then UpdateHelicalForm(Htemp(nLST), 0)
    End Sub
End Class
