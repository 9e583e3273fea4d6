' Event handlers of a support-editing dialog keep its controls in step with the chosen support
' type, the linear or non-linear spring option and the material-based elastic-plastic option, and
' rebuild the section list CBX_Index from the project's collections after a section is edited. The
' selected position is clamped to the list range, stored in MySPIndex, and the behaviour label is
' then refreshed through UpdateStatusParatie. UpdateMomentEnv plots a slab's moment–axial
' envelope, scaled by the horizontal spacing and optionally by a safety factor, together with the
' slab reactions on CorrelationValuePicker1, and fills DGV_SLabs with combined ultimate checks at
' each slice location. The handlers share form state such as nSectionCur, MyStage1, MySP and
' tempMatIndex, and most wrap their work in empty Catch blocks, so an error silently ends that
' handler part-way.
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.XtraPrinting.Native.LayoutAdjusting
Imports g3
Imports ZedGraph
Imports Eurocode_Beton
Imports correlationControl

Partial Public Class FRM_ModSupport
    Inherits Form


    ''' <summary>
    ''' Non-linear mode enables the FSP limits and disables the rotational stiffness, while linear
    ''' mode does the reverse and hides the material option; UseMat stays False in linear mode, so
    ''' the material controls set at the end are hidden whenever non-linear is off.
    ''' </summary>
    Private Sub CHK_NonLinear_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_NonLinear.CheckedChanged
        Dim UseMat As Boolean = False
        If Me.CHK_NonLinear.Checked Then
            Me.TXT_FSP_MAX.Enabled = True
            Me.TXT_FSP_MIN.Enabled = True
            Me.TXT_Krot.Enabled = False
            Me.CHK_ELPL_UseMaterial.Visible = True
            If Me.CHK_ELPL_UseMaterial.Checked Then
                UseMat = True
            Else
                UseMat = False
            End If
            ' Support type 5 is the only type whose prestress options follow the non-linear
            ' checkbox.
            If Me.CBX_SupportType.SelectedIndex = 5 Then
                Me.GRB_PrestressOptions.Enabled = True
            End If

        Else
            Me.CHK_ELPL_UseMaterial.Visible = False
            Me.TXT_Krot.Enabled = True
            ' Going back to linear restores the translational stiffness box and spring panel,
            ' which CHK_ELPL_UseMaterial_CheckedChanged may have disabled or hidden.
            Me.TXT_K.Enabled = True
            Me.PAN_SPRING_REGULAR.Visible = True
            Me.TXT_FSP_MAX.Enabled = False
            Me.TXT_FSP_MIN.Enabled = False
            If Me.CBX_SupportType.SelectedIndex = 5 Then
                Me.GRB_PrestressOptions.Enabled = False
            End If
        End If

        ' Unlike CHK_ELPL_UseMaterial_CheckedChanged, this only sets visibility and leaves
        ' TXT_ELPL_Stiff.Enabled as it was.
        Me.LAB_ELPL1.Visible = UseMat
        Me.LAB_ELPL2.Visible = UseMat
        Me.LAB_ELPL3.Visible = UseMat
        Me.LAB_ELPL4.Visible = UseMat
        Me.CBX_ELPL_MatIndex.Visible = UseMat
        Me.CBX_MatType.Visible = UseMat
        Me.TXT_ELPL_Stiff.Visible = UseMat
    End Sub


    ''' <summary>
    ''' Rebuilds CBX_Index for the current support type, and for struts the section family, then
    ''' reselects the earlier entry: the index is raised to at least 0 and lowered to the last
    ''' element of the target collection, so position 4 with three struts becomes 2, and that value
    ''' is selected and kept in MySPIndex.
    ''' </summary>
    Private Sub RBTN_EditSection_Click(sender As Object, e As EventArgs) Handles RBTN_EditSection.Click
        Try
            Dim nsp As Integer
            nsp = Me.CBX_Index.SelectedIndex
            ' SelectedIndex is -1 when nothing is chosen; this turns it into 0.
            nsp = Math.Max(nsp, 0)
            Select Case Me.CBX_SupportType.SelectedIndex
                Case 0 ' Tieback
                    ' Helical anchors are listed only when both the EnableHelicalAnchors flag and
                    ' the per-support checkbox are set; either one off falls back to tiebacks.
                    If EnableHelicalAnchors = False Or Me.CHK_IsHelical.Checked = False Then
                        ' Tiebacks and helical anchors are arrays, so GetUpperBound(0) gives the
                        ' last index, while the struts and section lists below use Count - 1.
                        nsp = Math.Min(nsp, Project3D.Tiebacks.GetUpperBound(0))
                        Dim FRM As New FRM_Tiebacks(Me.MyStage1, nSectionCur, nsp)
                        Me.CBX_Index.Items.Clear()
                        Dim a As Integer
                        a = Project3D.Tiebacks.GetUpperBound(0)
                        For i = 0 To a
                            Me.CBX_Index.Items.Add(Project3D.Tiebacks(i).Name)
                        Next
                        ' With an empty collection a is -1 and the clamp above also gives -1, so
                        ' this branch runs and SelectedIndex -1 clears the selection rather than
                        ' taking the Else branch.
                        If nsp <= a Then
                            Me.MySPIndex = nsp
                            Me.CBX_Index.SelectedIndex = MySPIndex
                        Else
                            Me.MySPIndex = 0
                            Me.CBX_Index.SelectedIndex = 0
                        End If
                    Else
                        nsp = Math.Min(nsp, Project3D.HelicalAnchors.GetUpperBound(0))
                        Dim FRM As New FRM_Helical(nsp, nSectionCur)
                        Me.CBX_Index.Items.Clear()
                        Dim a As Integer
                        a = Project3D.HelicalAnchors.GetUpperBound(0)
                        For i = 0 To a
                            Me.CBX_Index.Items.Add(Project3D.HelicalAnchors(i).Name)
                        Next
                        If nsp <= a Then
                            Me.MySPIndex = nsp
                            Me.CBX_Index.SelectedIndex = MySPIndex
                        Else
                            Me.MySPIndex = 0
                            Me.CBX_Index.SelectedIndex = 0
                        End If
                    End If
                    ' Exit Try jumps past the End Try into the second Try, so the status label is
                    ' still refreshed.
                    Exit Try
                Case 1, 2 ' Strut
                    ' Strut types 1 and 2 share the lists picked by CBX_SectionType: 0 plain
                    ' struts, 1 hydraulic struts, 2 timber strut sections; here only the list is
                    ' refreshed.
                    Select Case Me.CBX_SectionType.SelectedIndex
                        Case 0
                            nsp = Math.Min(nsp, Project3D.Struts.Count - 1)
                            Me.CBX_Index.Items.Clear()
                            Dim a As Integer
                            a = Project3D.Struts.Count - 1
                            For i = 0 To a
                                Me.CBX_Index.Items.Add(Project3D.Struts(i).name)
                            Next
                            If nsp <= a Then
                                Me.MySPIndex = nsp
                                Me.CBX_Index.SelectedIndex = MySPIndex
                            Else
                                Me.MySPIndex = 0
                                Me.CBX_Index.SelectedIndex = 0
                            End If
                        Case 1
                            nsp = Math.Min(nsp, Project3D.HydraulicStruts.Count - 1)
                            Me.CBX_Index.Items.Clear()
                            Dim a As Integer
                            a = Project3D.HydraulicStruts.Count - 1
                            For i = 0 To a
                                Me.CBX_Index.Items.Add(Project3D.HydraulicStruts(i).Name)
                            Next
                            If nsp <= a Then
                                Me.MySPIndex = nsp
                                Me.CBX_Index.SelectedIndex = MySPIndex
                            Else
                                Me.MySPIndex = 0
                                Me.CBX_Index.SelectedIndex = 0
                            End If
                        Case 2
                            nsp = Math.Min(nsp, Project3D.TimberStrutSections.Count - 1)
                            Me.CBX_Index.Items.Clear()
                            Dim a As Integer
                            a = Project3D.TimberStrutSections.Count - 1
                            For i = 0 To a
                                Me.CBX_Index.Items.Add(Project3D.TimberStrutSections(i).Name)
                            Next
                            If nsp <= a Then
                                Me.MySPIndex = nsp
                                Me.CBX_Index.SelectedIndex = MySPIndex
                            Else
                                Me.MySPIndex = 0
                                Me.CBX_Index.SelectedIndex = 0
                            End If

                    End Select
                Case 3 ' Slab
                    nsp = Math.Min(nsp, Project3D.Slabs.GetUpperBound(0))
                    Me.CBX_Index.Items.Clear()
                    Dim a As Integer
                    a = Project3D.Slabs.GetUpperBound(0)
                    For i = 0 To a
                        Me.CBX_Index.Items.Add(Project3D.Slabs(i).Name)
                    Next
                    If nsp <= a Then
                        Me.MySPIndex = nsp
                        Me.CBX_Index.SelectedIndex = MySPIndex
                    Else
                        Me.MySPIndex = 0
                        Me.CBX_Index.SelectedIndex = 0
                    End If
                    Exit Try
                ' For wale supports the list is rebuilt only when GetVals reports True.
                Case 6 ' wales
                    nsp = Math.Min(nsp, WaleSupports.Count - 1)
                    Dim FRM As Object
                    If FRM.GetVals() = True Then
                        Me.CBX_Index.Items.Clear()
                        Dim a As Integer
                        a = WaleSupports.Count - 1
                        For i = 0 To a
                            Me.CBX_Index.Items.Add(WaleSupports.Item(i).Name)
                        Next
                        If nsp <= a Then
                            ' The clamp above yields -1 when there are no wale supports, so the
                            ' index is floored at 0 again before being stored.
                            Me.MySPIndex = Math.Max(nsp, 0)
                            Me.CBX_Index.SelectedIndex = MySPIndex
                        Else
                            Me.MySPIndex = 0
                            Me.CBX_Index.SelectedIndex = 0
                        End If
                        Exit Try
                    End If
                Case 7 ' wall section
                    ' Wall sections are listed from NonHelicalSections, which is also where the
                    ' clamp takes its upper bound.
                    nsp = Math.Min(nsp, Project3D.NonHelicalSections.Count - 1)
                    Dim FRM As New FRM_ConcreteSectionsNew(1, nsp)
                    Me.CBX_Index.Items.Clear()
                    Dim a As Integer
                    a = Project3D.NonHelicalSections.Count - 1
                    For i = 0 To a
                        Me.CBX_Index.Items.Add(Project3D.NonHelicalSections(i).Name)
                    Next

                    If nsp <= a Then
                        Me.MySPIndex = nsp
                        Me.CBX_Index.SelectedIndex = MySPIndex
                    Else
                        Me.MySPIndex = 0
                        Me.CBX_Index.SelectedIndex = 0
                    End If
                    Exit Try
                ' The steel strip list is rebuilt only when GetValues returns True.
                Case 8 'bellota
                    nsp = Math.Min(nsp, Project3D.SteelStrips.Count - 1)
                    Dim FRM As Object
                    If FRM.GetValues Then
                        Me.CBX_Index.Items.Clear()
                        Dim a As Integer
                        a = Project3D.SteelStrips.Count - 1
                        For i = 0 To a
                            Me.CBX_Index.Items.Add(Project3D.SteelStrips(i).Name)
                        Next
                        If nsp <= a Then
                            Me.MySPIndex = nsp
                            Me.CBX_Index.SelectedIndex = MySPIndex
                        Else
                            Me.MySPIndex = 0
                            Me.CBX_Index.SelectedIndex = 0
                        End If
                    End If
                ' The geogrid list follows the same pattern: refilled only on a True result from
                ' GetValues.
                Case 9 'geogrid
                    nsp = Math.Min(nsp, Project3D.GeoGrids.Count - 1)
                    Dim FRM As Object
                    If FRM.GetValues Then
                        Me.CBX_Index.Items.Clear()
                        Dim a As Integer
                        a = Project3D.GeoGrids.Count - 1
                        For i = 0 To a
                            Me.CBX_Index.Items.Add(Project3D.GeoGrids(i).Name)
                        Next
                        If nsp <= a Then
                            Me.MySPIndex = nsp
                            Me.CBX_Index.SelectedIndex = MySPIndex
                        Else
                            Me.MySPIndex = 0
                            Me.CBX_Index.SelectedIndex = 0
                        End If
                    End If
                Case 10 'Geotextile
                    nsp = Math.Min(nsp, Project3D.GeoTextiles.Count - 1)
                    Dim i1 As Integer = 0
                    Dim FRM As FRM_Geotextiles
                    ' The geotextile dialog is given nDesignSection, while the tieback and helical
                    ' dialogs above receive nSectionCur.
                    FRM = New FRM_Geotextiles(i1, nDesignSection, nsp)
                    If FRM.GetValues Then
                        Me.CBX_Index.Items.Clear()
                        Dim a As Integer
                        a = Project3D.GeoTextiles.Count - 1
                        For i = 0 To a
                            Me.CBX_Index.Items.Add(Project3D.GeoTextiles(i).Name)
                        Next
                        If nsp <= a Then
                            Me.MySPIndex = nsp
                            Me.CBX_Index.SelectedIndex = MySPIndex
                        Else
                            Me.MySPIndex = 0
                            Me.CBX_Index.SelectedIndex = 0
                        End If
                    End If
            End Select
        Catch ex As Exception

        End Try
        ' A separate Try makes the label refresh run even when the list rebuild above threw.
        Try
            Me.UpdateStatusParatie()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Refills the material list for the family chosen in CBX_MatType from the four collections
    ''' passed in, then selects the first entry, which raises CBX_ELPL_MatIndex_SelectedIndexChanged
    ''' and so resets tempMatIndex to 0.
    ''' </summary>
    Private Sub CBX_MatType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_MatType.SelectedValueChanged
        UpdateMaterialListFrom4Types(Me.CBX_ELPL_MatIndex, Me.CBX_MatType.SelectedIndex, Project3D.Steel, Project3D.Concrete, Project3D.RebarSteel, Project3D.UserMat)
        Me.CBX_ELPL_MatIndex.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' Material controls show only when non-linear and use-material are both checked, and the
    ''' manual stiffness inputs and spring panel are shown exactly when those are hidden, so one
    ''' stiffness source is editable at a time.
    ''' </summary>
    Private Sub CHK_ELPL_UseMaterial_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ELPL_UseMaterial.CheckedChanged
        Dim MatVisible As Boolean
        If CHK_NonLinear.Checked Then
            MatVisible = Me.CHK_ELPL_UseMaterial.Checked
        Else
            MatVisible = False
        End If
        Dim TextEnable As Boolean
        If MatVisible Then
            TextEnable = False
        Else
            TextEnable = True
        End If

        Me.TXT_K.Enabled = TextEnable
        Me.TXT_Krot.Enabled = TextEnable
        Me.PAN_SPRING_REGULAR.Visible = TextEnable

        Me.LAB_ELPL1.Visible = MatVisible
        Me.LAB_ELPL2.Visible = MatVisible
        Me.LAB_ELPL3.Visible = MatVisible
        Me.LAB_ELPL4.Visible = MatVisible
        Me.CBX_ELPL_MatIndex.Visible = MatVisible
        Me.CBX_MatType.Visible = MatVisible
        Me.TXT_ELPL_Stiff.Visible = MatVisible
        Me.TXT_ELPL_Stiff.Enabled = MatVisible
    End Sub


    Private Sub CBX_ELPL_MatIndex_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_ELPL_MatIndex.SelectedIndexChanged
        ' SelectedIndex is -1 while the list is cleared or empty, so the stored index is floored
        ' at 0.
        tempMatIndex = Math.Max(0, Me.CBX_ELPL_MatIndex.SelectedIndex)
    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' Applies only to design sections that use springs; the behaviour text is built from the
    ''' support type, the selected index, MySP's start and end wall indices and the non-linear flag.
    ''' If GetSupportBehaviorString throws, the label keeps its old text and the N/A default is
    ''' never shown.
    ''' </summary>
    Private Sub UpdateStatusParatie()
        If Project3D.DesignSections(nSectionCur).UseSprings Then
            Dim SupportType As Integer
            SupportType = CBX_SupportType.SelectedIndex
            Dim Index As Integer
            Index = CBX_Index.SelectedIndex
            Dim pile As String
            pile = "N/A"
            Try
                If Project3D.DesignSections(nSectionCur).UseSprings Then
                    pile = GetSupportBehaviorString(SupportType, Index, MySP.WallIndex, MySP.WallIndexEnd, Me.CHK_NonLinear.Checked, Project3D.Tiebacks, Project3D.Struts)
                    ' The label's Tag holds the fixed caption, so repeated refreshes replace the
                    ' suffix instead of adding to it.
                    Me.LAB_ParatieBehave.Text = Me.LAB_ParatieBehave.Tag & pile
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub
    Private Sub CBX_Index_SelectionCommitted(sender As Object, e As EventArgs) Handles CBX_Index.SelectedValueChanged
        Try
            UpdateStatusParatie()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Plots the slab envelope with each Menv and Nenv value multiplied by 1/Shor; with Shor 2.5 a
    ''' moment of 100 is drawn at 40. When FS is above 1 a second curve divides again by FS, so FS
    ''' 1.5 turns 40 into about 26.67. Scaling happens only when the envelope has more than one
    ''' point; otherwise factor stays 1. None of the ByRef arguments are reassigned.
    ''' </summary>
    Private Sub UpdateMomentEnv( _
        ByRef SLB As  _
        ConcreteSection, _
                                iSLB As Integer, _
                                ByRef FX() As Double, _
                                ByRef MX() As Double, _
                                ByRef Shor As Double, _
                                ByRef FS As Double)
        Try
            ' Existing curves are removed first so repeated calls do not stack plots.
            CorrelationValuePicker1.clearCurves()
        Catch ex As Exception

        End Try
        Dim i As Integer, UB As Integer
        Dim txt As String

        Dim factor As Double

        Dim MomEnv() As Double, NEnv() As Double
        Dim MomEnvFS() As Double, NEnvFS() As Double
        Dim MomEnvXXX() As Double, NEnvXXX() As Double, Mpl() As Double, Npl() As Double, Spl() As Double
        Dim SliceLocation() As Double, NZ2() As Double, FZ2() As Double, MY2() As Double, SRES2() As Double, FRES2() As Double

        Dim row(3) As String


        Try
            UB = SLB.Menv.GetUpperBound(0)
            ReDim MomEnv(UB)
            ReDim NEnv(UB)
            ReDim MomEnvFS(UB)
            ReDim NEnvFS(UB)
            factor = 1

            If UB > 0 Then

                factor = 1 / Shor
                For i = 0 To UB
                    MomEnv(i) = SLB.Menv(i) * factor
                    NEnv(i) = SLB.Nenv(i) * factor
                Next
                ' After the loop i equals UB + 1, so the label carries the point count; with UB 20
                ' it reads "Slab Ultimate: 21: " followed by the slab name.
                txt = "Slab Ultimate: " & i & ": " & SLB.Name

                CorrelationValuePicker1.addCurve(New GraphCurve(txt, Color.DarkOrange, MomEnv, NEnv))

                If FS > 1 Then
                    For i = 0 To UB
                        MomEnvFS(i) = MomEnv(i) / FS
                        NEnvFS(i) = NEnv(i) / FS
                    Next
                    txt = "Slab with FS: " & Math.Round(FS, 3)
                    CorrelationValuePicker1.addCurve(New GraphCurve(txt, Color.Red, MomEnvFS, NEnvFS))
                End If
            End If


            ' Several reactions are scaled by the same factor as the envelope and passed moment
            ' first (from MX), then force (from FX), matching the envelope curve's order.
            If FX.GetUpperBound(0) > 0 Then '  if more than 1 values are available, plot based on location
                ReDim MomEnvXXX(FX.GetUpperBound(0))
                ReDim NEnvXXX(FX.GetUpperBound(0))
                For i = 0 To MomEnvXXX.GetUpperBound(0)
                    MomEnvXXX(i) = FX(i) * factor
                    NEnvXXX(i) = MX(i) * factor
                Next

                CorrelationValuePicker1.addCurve(New GraphCurve("Slab Reactions Center", Color.Black, NEnvXXX, MomEnvXXX), True)

                ' The slice arrays start unallocated and are read right after, so this call
                ' supplies the locations, axial forces, moments and related results for MySP at
                ' MyStage1.
                DetermineSlabSupportCombinations(MySP, MyStage1, SliceLocation, NZ2, FZ2, MY2, SRES2, FRES2, 1, 1, Project3D.DesignSections(ModMain.nDesignSection).UseFE)
                ' Unit labels from GeneralInfo are appended to the current header text of the
                ' first three columns.
                DGV_SLabs.Columns(0).HeaderText = DGV_SLabs.Columns(0).HeaderText & " (" & Project3D.GeneralInfo.UnitF & ")"
                DGV_SLabs.Columns(1).HeaderText = DGV_SLabs.Columns(1).HeaderText & " (" & Project3D.GeneralInfo.UnitM & ")"
                DGV_SLabs.Columns(2).HeaderText = DGV_SLabs.Columns(2).HeaderText & " (" & Project3D.GeneralInfo.UnitF & ")"

                Dim e4c As New CaverConcrete

                UB = SliceLocation.GetUpperBound(0)
                ReDim Mpl(UB)
                ReDim Npl(UB)
                ReDim Spl(UB)

                ' Mpl, Npl and Spl are sized to the slice count before the call, which writes
                ' ultimate results for the slab at MySP.Index at each location using the moments
                ' in MY2.
                Call e4c.UltimateMoments_STRChecksStageMultiplePoints(Project3D.Slabs(MySP.Index), True, SliceLocation, MY2, Mpl, Npl, Spl)
                For i = 0 To SliceLocation.GetUpperBound(0)
                    ' Each row holds location, moment and axial force rounded to the project's
                    ' digits and the Spl result to three decimals; the row header numbers slices
                    ' from 0.
                    row(0) = Math.Round(SliceLocation(i), Project3D.GeneralInfo.RoundF)
                    row(1) = Math.Round(MY2(i), Project3D.GeneralInfo.RoundM)
                    row(2) = Math.Round(NZ2(i), Project3D.GeneralInfo.RoundF)
                    row(3) = Math.Round(Spl(i), 3)
                    Me.DGV_SLabs.Rows.Add(row)
                    Me.DGV_SLabs.Rows(Me.DGV_SLabs.Rows.Count - 1).HeaderCell.Value = i.ToString
                Next


                Me.DGV_SLabs.Visible = True

                Me.DGV_SLabs.ReadOnly = False
                ' Added straight to the ZedGraph pane rather than through addCurve, this plots MY2
                ' against SliceLocation with diamond markers.
                CorrelationValuePicker1.GraphControl.GraphPane.AddCurve("Combined Ultimate Checks (Stage " & MyStage1 & ")", MY2, SliceLocation, Color.Blue, SymbolType.Diamond)


            Else
                ' With one reaction the two-point arrays keep element 0 at 0.0, so the unscaled
                ' curve runs from the origin to (MX(0), FX(0)).
                ReDim MomEnvXXX(1)
                ReDim NEnvXXX(1)
                MomEnvXXX(1) = MX(0)
                NEnvXXX(1) = FX(0)
                CorrelationValuePicker1.addCurve(New GraphCurve("Slab Reactions", Color.Black, MomEnvXXX, NEnvXXX), True)
            End If
            CorrelationValuePicker1.showCheckShowMarkers(True)
        Catch ex As Exception

        End Try
        ' These run outside the Try, so the marker size is set and the graph repainted even after
        ' an error.
        CorrelationValuePicker1.SymbolSize = 5
        CorrelationValuePicker1.Invalidate()
    End Sub
    ''' <summary>
    ''' The pin button sets the slab end-fixity control to 0 and the fix button sets it to 100.
    ''' </summary>
    Private Sub BTN_SlabPin_Click(sender As Object, e As EventArgs) Handles BTN_SlabPin.Click
        Me.SLAB_EffectI.Value = 0
    End Sub

    Private Sub BTN_SlabFix_Click(sender As Object, e As EventArgs) Handles BTN_SlabFix.Click
        Me.SLAB_EffectI.Value = 100
    End Sub


    ''' <summary>
    ''' Bound to Click rather than CheckedChanged; it rebuilds the list only for support type 0. The
    ''' helical list selects its first entry, while the tieback list is left with no selection.
    ''' </summary>
    Private Sub CHK_IsHelical_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_IsHelical.Click
        Try
            If Me.CBX_SupportType.SelectedIndex = 0 Then
                Me.CBX_Index.Items.Clear()
                If Me.CHK_IsHelical.Checked And EnableHelicalAnchors Then
                    For i = 0 To Project3D.HelicalAnchors.GetUpperBound(0)
                        Me.CBX_Index.Items.Add(Project3D.HelicalAnchors(i).Name)
                    Next
                    Me.CBX_Index.SelectedIndex = 0
                Else
                    For i = 0 To Project3D.Tiebacks.GetUpperBound(0)
                        Me.CBX_Index.Items.Add(Project3D.Tiebacks(i).Name)
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Applies only to strut types 1 and 2; hydraulic and timber lists select their first entry,
    ''' while plain struts, including index 0 and -1 through Case Else, are left unselected.
    ''' </summary>
    Private Sub CBX_SectionType_SelectedIndex(sender As Object, e As EventArgs) Handles CBX_SectionType.SelectedIndexChanged
        Try
            If Me.CBX_SupportType.SelectedIndex = 1 Or Me.CBX_SupportType.SelectedIndex = 2 Then
                Me.CBX_Index.Items.Clear()
                Select Case Me.CBX_SectionType.SelectedIndex
                    Case 1
                        For i = 0 To Project3D.HydraulicStruts.Count - 1
                            Me.CBX_Index.Items.Add(Project3D.HydraulicStruts(i).Name)
                        Next
                        Me.CBX_Index.SelectedIndex = 0
                    Case 2
                        For i = 0 To Project3D.TimberStrutSections.Count - 1
                            Me.CBX_Index.Items.Add(Project3D.TimberStrutSections(i).Name)
                        Next
                        Me.CBX_Index.SelectedIndex = 0
                    Case Else
                        For i = 0 To Project3D.Struts.Count - 1
                            Me.CBX_Index.Items.Add(Project3D.Struts(i).name)
                        Next

                End Select

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Both buttons share this handler and each one's Tag is converted to Boolean at run time, so
    ''' it must hold a value such as "True" or "False".
    ''' </summary>
    Private Sub BTN_SlaveNo_Click(sender As Object, e As EventArgs) Handles BTN_SlaveNo.Click, BTN_SlaveYes.Click
        Dim IsSlave As Boolean = sender.tag
        Me.CHK_IsSlave.Checked = IsSlave
    End Sub

    ''' <summary>
    ''' The type selector and Panel2 and Panel4 appear only while the checkbox is ticked, and the
    ''' type-specific options follow the current type: 3 slab fixity and moment connection, 5
    ''' non-linear, 1 and 2 allow tension, 0 helical.
    ''' </summary>
    Private Sub CHK_ChangeType_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ChangeType.CheckedChanged
        Me.CBX_SupportType.Visible = Me.CHK_ChangeType.Checked
        Me.CBX_SupportType.Enabled = Me.CHK_ChangeType.Checked
        If Me.CBX_SupportType.SelectedIndex = 3 Then
            Me.SLAB_EffectI.Visible = True
            Me.DRP_MomentConnect.Visible = True
        Else
            Me.SLAB_EffectI.Visible = False
            Me.DRP_MomentConnect.Visible = False
        End If
        If Me.CBX_SupportType.SelectedIndex = 5 Then
            Me.CHK_NonLinear.Visible = True
        Else
            Me.CHK_NonLinear.Visible = False
        End If
        If Me.CBX_SupportType.SelectedIndex = 1 Or Me.CBX_SupportType.SelectedIndex = 2 Then
            Me.CHK_AllowTension.Visible = True
        Else
            Me.CHK_AllowTension.Visible = False
        End If
        If Me.CBX_SupportType.SelectedIndex = 0 Then
            Me.CHK_IsHelical.Visible = True
        Else
            Me.CHK_IsHelical.Visible = False
        End If
        Me.Panel2.Visible = Me.CHK_ChangeType.Checked
        Me.Panel4.Visible = Me.CHK_ChangeType.Checked
    End Sub

    ''' <summary>
    ''' Start and end prestress fields are editable only while the from/to option is selected.
    ''' </summary>
    Private Sub RB_PrestFromTo_CheckedChanged(sender As Object, e As EventArgs) Handles RB_PrestFromTo.CheckedChanged
        Me.TXT_Pr1.Enabled = Me.RB_PrestFromTo.Checked
        Me.TXT_Pr2.Enabled = Me.RB_PrestFromTo.Checked
    End Sub

    Private Sub FRM_ModSupport_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub BTN_wl_ApplyToAll_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Called with a flag rather than as an event handler. Wale mode lists the wale supports and
    ''' clamps MySP.Index to the last one, so with no wales the selection clears at -1. It also
    ''' removes TabPage4 and TabPage5 and hides several groups, while the Else branch shows only
    ''' GRB_4 and the prestress options again.
    ''' </summary>
    Private Sub RB_WaleSupport_CheckedChanged(IsChecked As Boolean)
        Me.PAN_WaleSupport.Visible = IsChecked

        Dim CurInd As Integer
        CurInd = MySP.Index

        If IsChecked Then
            Me.CBX_Index.Items.Clear()
            For ii As Integer = 0 To WaleSupports.Count - 1
                Me.CBX_Index.Items.Add(WaleSupports(ii).Name)
            Next

            CurInd = Math.Min(CurInd, WaleSupports.Count - 1)
            Me.CBX_Index.SelectedIndex = CurInd

            Me.GRB_4.Visible = False
            Me.GRB_PrestressOptions.Visible = False
            Me.CHK_ChangeType.Visible = False

            Me.TabControl1.TabPages.Remove(Me.TabPage4)
            Me.TabControl1.TabPages.Remove(Me.TabPage5)
            ' Stiffness options appear only when the current design section uses springs.
            Me.PAN_StiffnessOptions.Visible = Project3D.DesignSections(nSectionCur).UseSprings
            Me.EfgGroupBox10.Visible = False
            Me.GroupBox1.Visible = False
            Me.GRB_Temperature.Visible = False
            Me.GRB_SecondaryPY.Visible = False
            Me.GRB_Paccidental.Visible = False
            Me.CBX_SectionType.Visible = False

        Else
            Me.GRB_4.Visible = True
            Me.GRB_PrestressOptions.Visible = True
        End If
        Me.CBX_Position2.Visible = IsChecked
        Me.GRB_WalerPosition.Visible = IsChecked
    End Sub

    Private Sub CHK_ConnectToHeelBlock_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ConnectToHeelBlock.CheckedChanged
        Me.CBX_HeelBlocks.Visible = Me.CHK_ConnectToHeelBlock.Checked
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1N.Click
        Dim x As Integer
        Dim y As Integer
        ' The button's location is relative to GRB_5 inside Panel8 inside EfgGroupBox1 inside
        ' TabControl1, so the parent offsets are added to get form coordinates. Adding the button
        ' width opens the menu to the right of the button.
        x = TabControl1.Location.X + EfgGroupBox1.Left + Panel8.Left + GRB_5.Left + sender.location.x + 2 + sender.width
        y = TabControl1.Location.Y + EfgGroupBox1.Top + Panel8.Top + GRB_5.Top + sender.location.y + 23
        ' The position is taken relative to the form, which is why the parent offsets above are
        ' summed.
        Me.CNTM_Alpha.Show(Me, x, y)
    End Sub
    ''' <summary>
    ''' Both menu items share this handler; each item's Tag holds the angle text written into
    ''' TXT_Angle.
    ''' </summary>
    Private Sub Right0DegToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Right0DegToolStripMenuItem.Click, Left180DegToolStripMenuItem.Click
        Me.TXT_Angle.Text = sender.tag
    End Sub

    ''' <summary>
    ''' Runs only for calculated design sections; the review form is built from support
    ''' MySPindexNew's critical XML results at MyStage1, the XML calc directory and the file name
    ''' calc.html, and any error is shown in a message box titled with the program name.
    ''' </summary>
    Private Sub BTN_ShowCalcs_Click(sender As Object, e As EventArgs) Handles BTN_ShowCalcs.Click
        If Project3D.DesignSections(nDesignSection).IsCalculated Then
            'show xml report.
            Try
                Dim path As String
                Dim calcFile As String
                path = XMLcalcDirectory
                calcFile = "calc.html"

                Dim CalcForm As FRM_XMLcalcReview

                CalcForm = New FRM_XMLcalcReview(nDesignSection, Project3D.DesignSections(nDesignSection).Supports(MySPindexNew).GetXMLcriticalResults(MyStage1), path, calcFile)


            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName & ":  Error generating report")
            End Try
        End If
    End Sub


End Class
