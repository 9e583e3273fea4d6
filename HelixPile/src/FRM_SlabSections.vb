''' <summary>
''' Lets the user edit slab sections on a private working copy (MyC1) of the global Sections_Slabs
''' array, one section at a time, chosen in LST_ConcreteSections. The section constructor copies the
''' globals in, fills the material and rebar combos, and shows the form modally. While the dialog is
''' open, validation and selection handlers write each edit straight into MyC1 at the list's
''' selected index, so that index is the shared state every handler relies on. After OK, the
''' selected section is read from the controls and the whole working copy is written back. The
''' concrete analysis then runs whether the dialog was confirmed or cancelled.
''' </summary>
Public Class FRM_SlabSections
    Dim MyC1() As Slab_Section
    Public GetVals As Boolean = False
    Dim Wtemp As Slab_Section
    Dim El_Type As Integer
    Public ValuesChanged As Boolean

    ''' <summary>
    ''' Used for localization export: it registers the form's controls under the given XML node and
    ''' loads no section data.
    ''' </summary>
    Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        MOD_Localization.AddControlFormToXml(Me, xDoc, node)

    End Sub

    Private Sub InitFormLocale()

        MOD_Localization.InitFormLocale(Me)

    End Sub

    ''' <summary>
    ''' selected_Section_index must be a valid index into Sections_Slabs, or the MyC1 lookups below
    ''' throw. Code after ShowDialog runs only once OK or Cancel hides the form.
    ''' </summary>
    Sub New(ByRef selected_Section_index As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        Dim j As Integer
        Dim i As Integer
        Dim rs As MOD_XmlResults.MyXML_Result

        ' The combos are filled before UpdateMyForm sets their SelectedIndex, so the stored
        ' material indexes have items to point at.
        UpdateMaterials1()
        UpdateYieldStrengths(GeneralInfo)
        UpdateShapeLists()

        ' Initialize variables.
        j = Sections_Slabs.GetUpperBound(0)
        ' ReDim takes the upper bound, so MyC1 gets j+1 slots, the same count as Sections_Slabs.
        ReDim MyC1(j)

        For i = 0 To j
            ' Each entry is a new object filled by Copy_Slab_Sections, so edits in the dialog
            ' leave the globals untouched until OK is pressed.
            MyC1(i) = New Slab_Section
            Copy_Slab_Sections(Sections_Slabs(i), MyC1(i))
        Next i

        For i = 0 To j
            LST_ConcreteSections.Items.Add(Sections_Slabs(i).Name)
        Next i

        UpdateMyForm(MyC1(selected_Section_index))
        UpdateMyUnits(GeneralInfo)
        ' Setting SelectedIndex raises SelectedIndexChanged, which loads the same section into the
        ' controls again.
        LST_ConcreteSections.SelectedIndex = selected_Section_index
        ShowDialog()
        If GetVals Then
            ' Math.Max turns a -1 (no selection) into 0. Only this one section is re-read from the
            ' controls; the others keep what the handlers stored.
            GetForm(MyC1(Math.Max(LST_ConcreteSections.SelectedIndex, 0)))
            j = MyC1.GetUpperBound(0)
            ReDim Preserve Sections_Slabs(j)
            For i = 0 To j
                If Sections_Slabs(i) Is Nothing Then Sections_Slabs(i) = New Slab_Section
                Copy_Slab_Sections(MyC1(i), Sections_Slabs(i))
            Next
        End If

        rs = New MOD_XmlResults.MyXML_Result

        ' This call sits outside the GetVals check, so the analysis also runs after Cancel.
        MyRCsolver.AnalyzeConcreteElementsForAllItems(False, False, rs, ConcreteCodes(DesignSections(0).ConcCodeIndex), Project3D.Concrete, Project3D.RebarSteel,
                                                      Project3D.GeneralInfo, Project3D)

    End Sub

    ''' <summary>
    ''' Fixed strength lists are loaded only for SI; other unit systems keep whatever the designer
    ''' put in the combos.
    ''' </summary>
    Private Sub UpdateYieldStrengths(ByRef MyI As ProjectInformation)
        If (MyI.UnitSystem = UnitSystemType.SI) Then
            CBX_Fc.Items.Clear()
            CBX_Fc.Items.Add(20)
            CBX_Fc.Items.Add(25)
            CBX_Fc.Items.Add(30)
            CBX_Fc.Items.Add(35)
            CBX_Fc.Items.Add(40)
            CBX_Fc.Items.Add(45)
            CBX_Fc.Items.Add(50)

            CBX_fyRebar.Items.Clear()
            CBX_fyRebar.Items.Add(220)
            CBX_fyRebar.Items.Add(400)
            CBX_fyRebar.Items.Add(500)

        End If
    End Sub

    ''' <summary>
    ''' Load failures are swallowed, so a combo can stay empty and later SelectedIndex assignments
    ''' may fail.
    ''' </summary>
    Private Sub UpdateMaterials1()

        Try
            MOD_Materials.UpdateMaterialList(CBX_ConcMat, Project3D.Concrete)
        Catch ex As Exception

        End Try

        Try
            MOD_Materials.UpdateMaterialList(CBX_RebarMat, Project3D.RebarSteel)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub UpdateShapeLists()
        UploadARebarCBX(CBX_Rx, Rebars, MyRCsolver.RebarStandard)
        UploadARebarCBX(CBX_Ry, Rebars, MyRCsolver.RebarStandard)
    End Sub

    ''' <summary>
    ''' A missing Rx(0) or Ry(0) throws inside the Try and is ignored, leaving the previous combo
    ''' text. An empty rebar name is shown as a single space.
    ''' </summary>
    Private Sub UpdateMyForm(ByRef W1 As Slab_Section)

        TXT_Name.Text = W1.Name
        TXT_Hf.Text = W1.h

        TXT_C.Text = W1.C
        CBX_Fc.SelectedIndex = W1.ConcMatIndex
        CBX_fyRebar.SelectedIndex = W1.RebarMatIndex

        CBX_ConcMat.SelectedIndex = W1.ConcMatIndex
        CBX_RebarMat.SelectedIndex = W1.RebarMatIndex
        Try
            If W1.Rx(0).Name <> "" Then
                CBX_Rx.Text = W1.Rx(0).Name
            Else
                CBX_Rx.Text = " "
            End If
        Catch ex As Exception

        End Try
        Try
            If W1.Ry(0).Name <> "" Then
                CBX_Ry.Text = W1.Ry(0).Name
            Else
                CBX_Ry.Text = " "
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' UL and UF are both overwritten from GeneralInfo.UnitD, so only US depends on the branch; for
    ''' any other unit system US stays Nothing and the stress labels come out empty.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As ProjectInformation)
        Dim UL, UF, US As String
        If MyI.UnitSystem = UnitSystemType.English Then
            UL = "ft"
            US = "ksi"
        End If
        If MyI.UnitSystem = UnitSystemType.SI Then
            UL = "m"
            US = "MPa"
            UF = "cm"
        End If

        UL = GeneralInfo.UnitD
        UF = GeneralInfo.UnitD

        LAB_H.Text = UL
        LAB_C.Text = UF
        LAB_Fc1.Text = US
        LAB_Fc2.Text = US
    End Sub

    ''' <summary>
    ''' Hide, not Close, lets the constructor resume after ShowDialog with the control values still
    ''' readable.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()

    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' The new section clones the last entry, not the selected one. With 3 sections, j=2, so the
    ''' new entry goes to index 3 and is named "New-Section3"; selecting it refreshes the form.
    ''' </summary>
    Private Sub BTNNew_Click(sender As Object, e As EventArgs) Handles RBTN_New1.Click
        Dim j = MyC1.GetUpperBound(0)
        ReDim Preserve MyC1(j + 1)
        'copy last section
        MyC1(j + 1) = MyC1(j)
        MyC1(j + 1) = New Slab_Section
        Copy_Slab_Sections(MyC1(j), MyC1(j + 1))

        MyC1(j + 1).Name = "New-Section" & j + 1
        LST_ConcreteSections.Items.Add(MyC1(j + 1).Name)
        LST_ConcreteSections.SelectedIndex = j + 1
        UpdateMyForm(MyC1(j + 1))
    End Sub

    ''' <summary>
    ''' j &gt; 0 keeps at least one section. For a selection at ifrom, Copy is called between each
    ''' pair of neighbours from ifrom to j, and then the last slot is dropped. With 4 sections and
    ''' index 1 selected, that is i = 1 and 2, and the array shrinks to 3.
    ''' </summary>
    Private Sub BTNdelete_Click(sender As Object, e As EventArgs) Handles RBTN_Delete1.Click
        Dim j As Integer = MyC1.GetUpperBound(0)
        Dim i, ifrom As Integer
        ifrom = LST_ConcreteSections.SelectedIndex
        If j > 0 Then
            If ifrom < j Then
                For i = ifrom To j - 1
                    MyC1(i + 1).Copy(MyC1(i))
                Next i
            End If

            ReDim Preserve MyC1(j - 1)
            LST_ConcreteSections.Items.RemoveAt(ifrom)
        End If
    End Sub

    ''' <summary>
    ''' Text goes into numeric fields by implicit conversion, so non-numeric text throws back to the
    ''' caller. C is not read here; it comes from TXT_C validation. With h = 0.2 and C = 0.03, d =
    ''' 0.17.
    ''' </summary>
    Private Sub GetForm(ByRef W1 As Slab_Section)

        W1.Fc = CBX_Fc.Text
        W1.Fy = CBX_fyRebar.Text

        W1.Name = TXT_Name.Text

        W1.Beff = 1
        W1.h = TXT_Hf.Text

        W1.RebarMatIndex = CBX_RebarMat.SelectedIndex
        W1.ConcMatIndex = CBX_ConcMat.SelectedIndex

        W1.d = W1.h - W1.C

        ' Ry is updated only when Rx has a name. Any lookup failure resets both names to a single
        ' space.
        Try
            If CBX_Rx.Text = "" Then
                W1.Rx(0).Name = " "
            Else
                W1.Rx(0).Name = CBX_Rx.Text
                W1.Ry(0).Name = CBX_Ry.Text

                W1.Rx(0) = RebarFrom(Rebars, W1.Rx(0).Name)
                W1.Ry(0) = RebarFrom(Rebars, W1.Ry(0).Name)
            End If
        Catch ex As Exception
            W1.Rx(0).Name = " "
            W1.Ry(0).Name = " "
        End Try


    End Sub


    ''' <summary>
    ''' i &gt;= 0 skips typed text that matches no list item; that case is handled in the Validated
    ''' handler.
    ''' </summary>
    Private Sub CBX_Rx_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Rx.SelectedIndexChanged
        Dim ii As Integer
        Dim i As Integer
        Dim aName As String

        ii = LST_ConcreteSections.SelectedIndex
        i = CBX_Rx.SelectedIndex
        aName = CBX_Rx.SelectedItem
        If i >= 0 Then
            MyC1(ii).Rx(0) = RebarFrom(Rebars, aName)
        End If
    End Sub

    Private Sub CBX_Ry_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Ry.SelectedIndexChanged
        Dim ii As Integer
        Dim i As Integer
        Dim aName As String
        ii = LST_ConcreteSections.SelectedIndex
        i = CBX_Ry.SelectedIndex
        aName = CBX_Ry.SelectedItem
        If i >= 0 Then
            MyC1(ii).Ry(0) = RebarFrom(Rebars, aName)
        End If
    End Sub

    ''' <summary>
    ''' Empty, non-numeric and negative text each throw a message for the ErrorProvider; zero
    ''' passes.
    ''' </summary>
    Private Sub ValidatePositiveNumber(sender As Object)

        If sender.Text.Length = 0 Then
            Throw New System.Exception("This is a required field")
        End If

        Dim bNumeric As Boolean = IsNumeric(CStr(sender.Text))
        If Not bNumeric Then
            Throw New System.Exception("Enter a numeric value")
        End If

        If bNumeric Then
            If CDbl(sender.Text) < 0 Then
                Throw New System.Exception("Enter a positive value")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empty text is turned into "0" and accepted. Negative numbers pass; only non-numeric text
    ''' throws.
    ''' </summary>
    Private Sub ValidateNumber(sender As Object)
        If sender.Text.Length = 0 Then
            sender.Text = "0"
            Exit Sub
        End If
        If Not IsNumeric(CStr(sender.Text)) Then
            Throw New System.Exception("Enter a numeric value")
        End If
    End Sub


    Private Sub TXT_Hf_Validated(sender As Object, e As EventArgs) Handles TXT_Hf.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Setting e.Cancel keeps focus in the box until the value parses; the Validated handler then
    ''' clears the error icon.
    ''' </summary>
    Private Sub TXT_Hf_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Hf.Validating
        Dim ans As Double
        Try
            ValidateNumber(sender)
            ans = CDbl(sender.Text)
            MyC1(LST_ConcreteSections.SelectedIndex).h = CDbl(TXT_Hf.Text)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_C_Validated(sender As Object, e As EventArgs) Handles TXT_C.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub TXT_C_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_C.Validating
        Dim ans As Double
        Try
            ValidateNumber(sender)
            ans = CDbl(sender.Text)
            MyC1(LST_ConcreteSections.SelectedIndex).C = CDbl(TXT_C.Text)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' The list item text is renamed to match. Failures such as having no selection (index -1) are
    ''' ignored.
    ''' </summary>
    Private Sub TXT_Name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        Try
            MyC1(LST_ConcreteSections.SelectedIndex).Name = sender.text
            LST_ConcreteSections.Items(LST_ConcreteSections.SelectedIndex) = MyC1(LST_ConcreteSections.SelectedIndex).Name
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' An index of -1, raised while items are removed, skips the form refresh.
    ''' </summary>
    Private Sub LST_ConcreteSections_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_ConcreteSections.SelectedIndexChanged
        Try

            Dim ii As Integer = LST_ConcreteSections.SelectedIndex
            If ii >= 0 Then
                UpdateMyForm(MyC1(ii))
            End If
            Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' On Error Resume Next hides the out-of-range error when SelectedIndex is -1. The combo shows
    ''' the material's Fc without changing the section.
    ''' </summary>
    Private Sub CBX_ConcMat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_ConcMat.SelectedIndexChanged
        On Error Resume Next
        CBX_Fc.Text = Project3D.Concrete(CBX_ConcMat.SelectedIndex).Fc
    End Sub

    ''' <summary>
    ''' The matching SelectedIndexChanged handler only updates the display; this one stores the
    ''' index and Fc in the working copy.
    ''' </summary>
    Private Sub CBX_ConcMat_SelectedValueChanged(sender As Object, e As EventArgs) Handles CBX_ConcMat.SelectedValueChanged
        On Error Resume Next
        MyC1(LST_ConcreteSections.SelectedIndex).ConcMatIndex = CBX_ConcMat.SelectedIndex
        MyC1(LST_ConcreteSections.SelectedIndex).Fc = Project3D.Concrete(CBX_ConcMat.SelectedIndex).Fc
    End Sub

    Private Sub CBX_RebarMat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_RebarMat.SelectedIndexChanged
        On Error Resume Next
        ' The rebar material's Fc property is what is shown as the yield strength.
        CBX_fyRebar.Text = Project3D.RebarSteel(CBX_RebarMat.SelectedIndex).Fc
    End Sub

    Private Sub CBX_RebarMat_SelectedValueChanged(sender As Object, e As EventArgs) Handles CBX_RebarMat.SelectedValueChanged
        On Error Resume Next
        MyC1(LST_ConcreteSections.SelectedIndex).RebarMatIndex = CBX_RebarMat.SelectedIndex
        MyC1(LST_ConcreteSections.SelectedIndex).Fy = Project3D.RebarSteel(CBX_RebarMat.SelectedIndex).Fc
    End Sub

    ''' <summary>
    ''' Ast is rounded to three decimals, for example 0.78539 becomes 0.785. Lookup failures are
    ''' ignored.
    ''' </summary>
    Private Sub CBX_Rx_Validated(sender As Object, e As EventArgs) Handles CBX_Rx.Validated
        Dim NewName As String
        Dim SN As Integer

        Dim ans As Double

        ErrorProvider1.SetError(sender, "")

        NewName = sender.text

        SN = LST_ConcreteSections.SelectedIndex
        Try
            MyC1(SN).Rx(0) = RebarFrom(Rebars, NewName)
            ans = Math.Round(MyC1(SN).Rx(0).Ast, 3)
            MyC1(SN).Rx(0).Ast = ans
        Catch ex As Exception

        End Try
        Invalidate()
    End Sub

    ''' <summary>
    ''' Names are compared with StrComp in text mode, so case does not matter, and only full matches
    ''' with a list item pass; anything else cancels focus change and shows an error.
    ''' </summary>
    Private Sub CBX_Rx_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CBX_Rx.Validating

        Try
            Dim NewName As String
            Dim i As Integer

            NewName = sender.Text
            For i = 0 To CBX_Rx.Items.Count - 1
                If StrComp(NewName, CBX_Rx.Items(i), CompareMethod.Text) = 0 Then
                    Exit Sub
                End If
            Next

            NewName = "Rebar Designation is not available." & vbCrLf
            NewName = "Enter Appropriate Rebar Designation."
            Throw New System.Exception(NewName)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors CBX_Rx_Validated for the Ry bar.
    ''' </summary>
    Private Sub CBX_Ry_Validated(sender As Object, e As EventArgs) Handles CBX_Ry.Validated
        Dim NewName As String

        Dim SN As Integer
        Dim ans As Double

        ErrorProvider1.SetError(sender, "")

        NewName = sender.text

        SN = LST_ConcreteSections.SelectedIndex
        Try
            MyC1(SN).Ry(0) = RebarFrom(Rebars, NewName)
            ans = Math.Round(MyC1(SN).Ry(0).Ast, 3)
            MyC1(SN).Ry(0).Ast = ans
        Catch ex As Exception

        End Try
        Invalidate()

    End Sub

    ''' <summary>
    ''' Same case-insensitive list check as CBX_Rx_Validating, applied to the Ry combo.
    ''' </summary>
    Private Sub CBX_Ry_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CBX_Ry.Validating

        Try
            Dim NewName As String
            Dim i As Integer

            NewName = sender.Text

            For i = 0 To CBX_Ry.Items.Count - 1
                If StrComp(NewName, CBX_Ry.Items(i), CompareMethod.Text) = 0 Then
                    Exit Sub
                End If
            Next

            NewName = "Rebar Designation is not available." & vbCrLf
            NewName = "Enter Appropriate Rebar Designation."
            Throw New System.Exception(NewName)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

End Class
