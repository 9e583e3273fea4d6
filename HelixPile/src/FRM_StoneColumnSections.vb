' Lets the user edit a list of stone column sections in a modal dialog, working on clones so the
' caller's list changes only when OK is pressed. The list box LST and the working list L are kept
' parallel, so every handler uses LST.SelectedIndex as the index into L. Selecting a row calls
' UpdateFRM to load the controls. Edits are written back to L only by SelectionChangeCommitted and
' Validated handlers, which do not fire when UpdateFRM sets the controls in code. On OK the
' constructor copies L back into the caller's list after ShowDialog returns.
Imports Microsoft.VisualBasic.ApplicationServices

Public Class FRM_StoneColumnSections
    Public GetVALS As Boolean

    Dim L As New List(Of StoneColumn)


    ''' <summary>
    ''' Builds the form, blocks in ShowDialog until OK or Cancel hides it, and then, only when OK
    ''' set GetVALS, replaces the contents of o with fresh clones of L. MyN is clamped to the last
    ''' index; with an empty list it becomes -1 and nothing is selected.
    ''' </summary>
    Friend Sub New(ByRef o As List(Of StoneColumn), ByRef MyN As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        For Each TERR In o

            L.Add(TERR.clone)
            LST.Items.Add(TERR.Name)
            LST.Enabled = True


        Next

        ' Soil 0 is not offered, so combo item k stands for soil k + 1; the soil handlers and
        ' UpdateFRM use this offset.
        For I = 1 To MOD_3D_Project.Project3D.Soils.Count - 1
            Me.CBX_SOIL.Items.Add(MOD_3D_Project.Project3D.Soils(I).Name)
        Next

        UpdateGTlist(MOD_3D_Project.Project3D.GeoTextiles, CBX_GEOSYNTHETIC)

        LAB_L1.Text = Project3D.GeneralInfo.UnitL
        LAB_FL1.Text = Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL

        If MyN > o.Count - 1 Then MyN = o.Count - 1

        ' Setting the selection raises LST_SelectedIndexChanged, which enables the group box and
        ' loads this section into the controls.
        If MyN >= 0 Then LST.SelectedIndex = MyN

        Me.ShowDialog()


        If GetVALS Then

            o.Clear()

            For Each TERR In L
                o.Add(TERR.clone)
            Next


        End If

    End Sub

    ''' <summary>
    ''' Also runs when UpdateFRM sets the mode in code, so the panel visibility always follows the
    ''' section being shown.
    ''' </summary>
    Private Sub CBX_JMODE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_JMODE.SelectedIndexChanged
        Select Case CBX_JMODE.SelectedIndex
            Case 0
                PAN_J.Visible = True
            Case 1
                PAN_J.Visible = False
        End Select
    End Sub

    Private Sub CBX_JMODE_SelectionCommitted(sender As Object, e As EventArgs) Handles CBX_JMODE.SelectionChangeCommitted

        Dim i = LST.SelectedIndex
        If i < 0 Then Exit Sub

        L(i).J_MODE = CBX_JMODE.SelectedIndex

    End Sub

    ''' <summary>
    ''' Item 0 is "Not defined", so geotextile k is shown at combo index k + 1.
    ''' </summary>
    Private Sub UpdateGTlist(ByRef o As List(Of Geotextile), ByRef C As ComboBox)
        C.Items.Clear()
        C.Items.Add("Not defined")
        For Each TERR In o
            C.Items.Add(TERR.Name)
        Next

    End Sub
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVALS = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub BTN_EDIT_Click(sender As Object, e As EventArgs) Handles BTN_EDIT.Click
        Dim i = LST.SelectedIndex
        If i < 0 Then Exit Sub

        'recupero geotessile selezionato
        Dim s = CBX_GEOSYNTHETIC.SelectedIndex

        'chiudo form geotessili
        Dim newform As FRM_Geotextiles
        ' The geotextile library may be edited here, so after OK the combo is rebuilt and the
        ' current section's tag is looked up again. If the tag is still found, its J is copied
        ' into the section and its text box.
        newform = New FRM_Geotextiles(s, nDesignSection, nDesignSection)
        'aggiorno nome geogriglie
        If newform.GetValues Then
            UpdateGTlist(MOD_3D_Project.Project3D.GeoTextiles, CBX_GEOSYNTHETIC)

            Dim T = Geotextile.ReturnIndexFromTag(L(i).GeosyntheticTag, MOD_3D_Project.Project3D.GeoTextiles)
            If T < 0 Then
                L(i).GeosyntheticTag = ""
            Else
                L(i).J = Project3D.GeoTextiles(T).J

                TXT_J.Text = L(i).J
            End If
            ' A lookup result of -1 gives item 0, "Not defined".
            CBX_GEOSYNTHETIC.SelectedIndex = T + 1
        End If
    End Sub


    Private Sub CBX_SOIL_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SOIL.SelectionChangeCommitted
        Dim i = LST.SelectedIndex
        If i < 0 Then Exit Sub

        ' A section keeps a single soil. Choosing combo item 2 stores soil 3, both in SoilIndex
        ' and in the first stage entry, which is created with OCR 1 and stage 0 if none exists.
        L(i).MyZone.SoilIndex = New List(Of Integer)

        Dim soilindex = CBX_SOIL.SelectedIndex + 1
        L(i).MyZone.SoilIndex.Add(soilindex)

        If L(i).MyZone.StageProperties.Count = 0 Then
            L(i).MyZone.StageProperties.Add(New SoilZoneStageProperties() With {.OCR = 1, .MyStage = 0, .SoilIndex = soilindex})
        Else
            L(i).MyZone.StageProperties(0).SoilIndex = soilindex
        End If

    End Sub


    Private Sub UpdateFRM(ByRef g As StoneColumn)

        TXT_Name.Text = g.Name
        TXT_D.Text = g.D
        TXT_J.Text = g.J
        ' Missing soil data gets soil 1 as a default. This changes the clone in L, so the default
        ' is saved if the user presses OK.
        If g.MyZone.SoilIndex.Count = 0 Then g.MyZone.SoilIndex.Add(1)
        If g.MyZone.StageProperties.Count = 0 Then
            g.MyZone.StageProperties.Add(New SoilZoneStageProperties() With {.OCR = 1, .MyStage = 0, .SoilIndex = 1})
        End If
        Me.CBX_SOIL.SelectedIndex = g.MyZone.SoilIndex(0) - 1

        'cerca in Geotesspits 
        Dim t = Geotextile.ReturnIndexFromTag(g.GeosyntheticTag, MOD_3D_Project.Project3D.GeoTextiles)
        t += 1
        CBX_GEOSYNTHETIC.SelectedIndex = t

        Me.CBX_JMODE.SelectedIndex = g.J_MODE

        Me.CBX_StrengthMode.SelectedIndex = g.GeosyntheticStrengthMode
    End Sub

    Private Sub CBX_GEOSYNTHETIC_SelectionCommitted(sender As Object, e As EventArgs) Handles CBX_GEOSYNTHETIC.SelectionChangeCommitted

        Dim i = LST.SelectedIndex
        If i < 0 Then Exit Sub

        Dim G = CBX_GEOSYNTHETIC.SelectedIndex


        G -= 1
        If G < 0 Then
            L(i).GeosyntheticTag = ""
            Exit Sub
        End If

        'cerca in geosintetici 

        L(i).GeosyntheticTag = Project3D.GeoTextiles(G).TAG


    End Sub

    Private Sub LST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST.SelectedIndexChanged

        Dim i = LST.SelectedIndex
        If i < 0 Then
            GRB.Enabled = False
            Exit Sub

        End If
        GRB.Enabled = True
        UpdateFRM(L(i))


    End Sub

    Private Sub TXT_j_Validated(sender As Object, e As EventArgs) Handles TXT_J.Validated

        ' The error mark is cleared first and set again only if the assignment to the section
        ' throws, for example on text that cannot be converted.
        ErrorProvider1.SetError(sender, "")

        Dim Stext As String = sender.text

        Dim I = LST.SelectedIndex

        Try

            L(I).J = sender.Text

        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)

        End Try

    End Sub

    Private Sub TXT_D_Validated(sender As Object, e As EventArgs) Handles TXT_D.Validated

        ErrorProvider1.SetError(sender, "")

        Dim Stext As String = sender.text

        Dim I = LST.SelectedIndex

        Try

            L(I).D = sender.Text

        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)

        End Try

    End Sub

    Private Sub TXT_name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated

        ErrorProvider1.SetError(sender, "")

        Dim Stext As String = sender.text

        Dim I = LST.SelectedIndex

        Dim J As Integer

        Dim Sname As String

        Try

            ' Names are compared ignoring case against every other row, so "sc1" clashes with
            ' "SC1". A clash is thrown into the Catch, which shows it on the field and leaves both
            ' the list and L unchanged.
            For J = 0 To Me.LST.Items.Count - 1
                If J <> I Then
                    Sname = CStr(Me.LST.Items.Item(J))
                    If StrComp(Stext, Sname, vbTextCompare) = 0 Then Throw New Exception("This section name already exists. Enter another name.")
                End If
            Next

            Me.LST.Items.Item(I) = Stext
            Me.LST.SelectedIndex = I
            Me.TXT_Name.Text = Stext

            L(I).Name = Stext

        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)

        End Try

    End Sub

    Private Sub RBTN_New1_Click(sender As Object, e As EventArgs) Handles RBTN_New1.Click

        Dim jk = New StoneColumn

        ' For example, with two sections the new one is named SC3, or the next free number.
        Dim n = L.Count + 1
        ' FindStringExact returns -1 when no row matches, so the loop stops at the first free "SC"
        ' number.
        Do While LST.FindStringExact("SC" & n) >= 0
            n += 1
        Loop
        jk.Name = "SC" & n

        L.Add(jk)

        LST.Items.Add(jk.Name)
        LST.Enabled = True
        ' Selecting the new row loads it into the controls through LST_SelectedIndexChanged.
        LST.SelectedIndex = LST.Items.Count - 1

    End Sub

    Private Sub RBTN_Delete1_Click(sender As Object, e As EventArgs) Handles RBTN_Delete1.Click
        Dim i = LST.SelectedIndex
        If i >= 0 Then
            ' The same index is removed from L and from LST so the two lists stay parallel.
            L.RemoveAt(i)
            LST.Items.RemoveAt(i)
            If LST.Items.Count = 0 Then
                LST.Enabled = False
            End If
        End If
    End Sub

    Private Sub CBX_StrengthMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_StrengthMode.SelectionChangeCommitted
        Dim i = LST.SelectedIndex
        If i < 0 Then Exit Sub
        Dim j = Me.CBX_StrengthMode.SelectedIndex
        ' The combo position is stored as the strength mode, and UpdateFRM uses the same value as
        ' the combo position when it loads the section.
        L(i).GeosyntheticStrengthMode = j
    End Sub
End Class
