' Constructors of the concrete section editor. ElType follows ConcreteSection.New(ChildClass_Type):
' 0 = beam sections (Sections_Beams), any other = column/pile sections (Sections_Columns). The form
' shows itself modally, edits copies in MyC1 and writes them back only on OK (GetVals), as FRM_SlabSections.
Partial Public Class FRM_ConcreteSectionsNew
    ''' <summary>Edits the project's section list of ElType, opening on section iSel.</summary>
    Public Sub New(ByVal ElType As Integer, ByVal iSel As Integer)
        InitEditor(ElType)
        Dim src() As ConcreteSection = If(El_Type = 0, Sections_Beams, Sections_Columns)
        Dim j As Integer = If(src Is Nothing, -1, src.GetUpperBound(0))
        If j < 0 Then src = {New ConcreteSection(El_Type)} : j = 0
        ReDim MyC1(j)
        For i As Integer = 0 To j
            MyC1(i) = New ConcreteSection(El_Type)
            CopySections(src(i), MyC1(i))
        Next
        If Not ShowEditor(iSel) Then Return
        ReDim src(MyC1.GetUpperBound(0))
        For i As Integer = 0 To src.GetUpperBound(0)
            src(i) = New ConcreteSection(El_Type)
            CopySections(MyC1(i), src(i))
        Next
        If El_Type = 0 Then Sections_Beams = src Else Sections_Columns = src
    End Sub

    ''' <summary>Edits the single section C (e.g. a helical pile's concrete casing) in place on OK;
    ''' ShowListB keeps the section list with its New/Delete buttons visible.</summary>
    Friend Sub New(ByVal ElType As Integer, ByRef C As ConcreteSection, ByVal ShowListB As Boolean)
        InitEditor(ElType)
        GroupBox1.Visible = ShowListB
        MyC1 = {New ConcreteSection(El_Type)}
        CopySections(C, MyC1(0))
        If ShowEditor(0) Then CopySections(MyC1(0), C)
    End Sub

    Private Sub InitEditor(ByVal ElType As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        El_Type = ElType : isBeam = (ElType = 0)
        LocalInfo = Project3D.GeneralInfo
        Try : MOD_Materials.UpdateMaterialList(CBX_ConcMat, Project3D.Concrete) : Catch ex As Exception : End Try
        Try : MOD_Materials.UpdateMaterialList(CBX_RebarMat, Project3D.RebarSteel) : Catch ex As Exception : End Try
        ' The bar lists the reinforcement boxes validate against, as FRM_ReinforcementLayerEdit fills them.
        Try : UploadARebarCBX(CBX_Rtop, Rebars(), DesignSections(0).SizeStandard, 0) : UploadARebarCBX(CBX_Rv, Rebars(), DesignSections(0).SizeStandard, 0) : Catch ex As Exception : End Try
        AddHandler LST_ConcreteSections.SelectedIndexChanged, AddressOf LST_ConcreteSections_SelectedIndexChanged
    End Sub

    ''' <summary>Lists MyC1, builds their drawn sections, selects iSel and shows the dialog; True on OK.</summary>
    Private Function ShowEditor(ByVal iSel As Integer) As Boolean
        ReDim DetailSec(MyC1.GetUpperBound(0))
        For i As Integer = 0 To MyC1.GetUpperBound(0)
            LST_ConcreteSections.Items.Add(MyC1(i).Name)
            ResetDetailedSection(i)
        Next
        LST_ConcreteSections.SelectedIndex = Math.Max(0, Math.Min(iSel, MyC1.GetUpperBound(0)))
        ShowDialog()
        Return GetVals
    End Function

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True : ValuesChanged = True
        Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        GetVals = False
        Hide()
    End Sub
End Class
