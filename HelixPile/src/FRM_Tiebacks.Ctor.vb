' Constructor of the tieback section editor: shows itself modally and writes back on OK.
Partial Public Class FRM_Tiebacks
    ''' <summary>Opens modally on tieback iSel of the project. Edits go to member-wise copies in MyTB1,
    ''' so Cancel leaves Project3D.Tiebacks as it was; OK reads the boxes into the selected tieback
    ''' (GetTBform) and copies the list to the project (GetTiebackValues), resetting the results of
    ''' design section nSectionCur1. MyStage is the stage the caller shows (the editor is stage-free).</summary>
    Public Sub New(ByVal MyStage As Integer, ByVal nSectionCur1 As Integer, ByVal iSel As Integer)
        InitializeComponent()
        InitFormLocale()
        nSectionCur = nSectionCur1
        UpdateMaterials1()
        If Project3D.Tiebacks Is Nothing Then ReDim Project3D.Tiebacks(0) : Project3D.Tiebacks(0) = New Tieback
        Dim cl = GetType(Object).GetMethod("MemberwiseClone", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ReDim MyTB1(Project3D.Tiebacks.GetUpperBound(0))
        For i As Integer = 0 To MyTB1.GetUpperBound(0)
            MyTB1(i) = DirectCast(cl.Invoke(Project3D.Tiebacks(i), Nothing), Tieback)
            LST_Tiebacks.Items.Add(MyTB1(i).Name)
        Next
        LST_Tiebacks.SelectedIndex = Math.Max(0, Math.Min(iSel, MyTB1.GetUpperBound(0)))
        ShowDialog()
        If GetValues Then
            GetTBform(MyTB1(Math.Max(LST_Tiebacks.SelectedIndex, 0)))
            GetTiebackValues()
        End If
    End Sub
End Class
