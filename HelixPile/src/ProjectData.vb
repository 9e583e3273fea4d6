''' <summary>
''' Project information (title block data) and the unit system of a design section. Shows itself
''' from the constructor; on OK the edited copy goes back into the caller's ProjectInformation.
''' The caller compares UnitSystem afterwards and converts the model when it changed.
''' </summary>
Public Class ProjectData
    Public GetVals As Boolean
    Private MyInfoTemp As MODprojectInfo.ProjectInformation

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    Friend Sub New(ByRef MyI As MODprojectInfo.ProjectInformation, ByVal nDS As Integer)
        InitializeComponent()
        InitFormLocale()
        MyInfoTemp = MyI
        ResetProjectInfo(MyInfoTemp, -1) ' only replaces Nothing texts with ""
        Try
            Me.Text = Me.Text & ": " & Project3D.DesignSections(nDS).Name
        Catch ex As Exception
        End Try
        TXT_Name.Text = MyInfoTemp.Name
        TXT_Engineer.Text = MyInfoTemp.Engineer
        TXT_FileNumber.Text = MyInfoTemp.FileNumber
        TXT_Date.Text = MyInfoTemp.CalcDate
        TXT_Company.Text = MyInfoTemp.Company
        TXT_Description.Text = MyInfoTemp.Description
        TXT_Address.Text = MyInfoTemp.MyAddress
        TXT_City.Text = MyInfoTemp.MyCity
        TXT_State.Text = MyInfoTemp.MyState
        TXT_Country.Text = MyInfoTemp.MyCountry
        TXT_Year.Text = MyInfoTemp.MyYear
        ' Unit system 1 = US, 2 = Metric: list index = UnitSystem - 1.
        CBX_Units.SelectedIndex = Math.Max(0, Math.Min(CBX_Units.Items.Count - 1, MyInfoTemp.UnitSystem - 1))
        Me.ShowDialog()
        If GetVals Then MyI = MyInfoTemp
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        MyInfoTemp.Name = TXT_Name.Text
        MyInfoTemp.Engineer = TXT_Engineer.Text
        MyInfoTemp.FileNumber = TXT_FileNumber.Text
        MyInfoTemp.CalcDate = TXT_Date.Text
        MyInfoTemp.Company = TXT_Company.Text
        MyInfoTemp.Description = TXT_Description.Text
        MyInfoTemp.MyAddress = TXT_Address.Text
        MyInfoTemp.MyCity = TXT_City.Text
        MyInfoTemp.MyState = TXT_State.Text
        MyInfoTemp.MyCountry = TXT_Country.Text
        MyInfoTemp.MyYear = TXT_Year.Text
        If CBX_Units.SelectedIndex >= 0 Then MyInfoTemp.UnitSystem = CBX_Units.SelectedIndex + 1
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub
End Class
