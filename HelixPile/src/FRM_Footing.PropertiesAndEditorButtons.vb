' Validates and fills the fields of the footing editor, and handles its editor buttons. Each text
' box has a Validating handler that checks and normalizes its text; on failure it cancels the
' focus change and shows the message through ErrorProvider1, and the matching Validated handler
' clears that message. UpdateMyForm copies one Footing, at stage MyN, into the controls: it clamps
' material indices, sets the shape toggle and dimension panels, enables fields by the footing's
' flags, fills the grids and, for a calculated pushover section, draws the lateral curve. The
' editor buttons change tempFT, usually calling GetPileGrid or GetSlabStripGrid first and
' redrawing the grid afterward. OK sets GetVals and resets every design section before hiding the
' form, while Cancel only hides it.
#Region "Imports"

Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_3D_Project.MOD_Footings
Imports HelixPile.MOD_PileCapResults
Imports correlationControl

#End Region

Partial Friend Class FRM_Footing
    Inherits System.Windows.Forms.Form

#Region "Validating Props"

    ''' <summary>
    ''' Rejects empty text, text that is not numeric and values below zero, each with its own
    ''' message; zero passes. Text is read late bound, so any control with a Text property works,
    ''' and the caller's Catch shows the message.
    ''' </summary>
    Private Sub ValidatePositiveNumber(sender As Object)
        If sender.Text.Length = 0 Then Throw New Exception("This is a required field")
        Dim Res1 As Boolean = IsNumeric(CStr(sender.Text))
        If Not Res1 Then Throw New Exception("Enter a numeric value")
        If Res1 Then
            If CDbl(sender.Text) < 0 Then Throw New Exception("Enter a positive value")
        End If
    End Sub
    ''' <summary>
    ''' Unlike ValidatePositiveNumber, empty text is replaced by "0" rather than rejected, and
    ''' negative values pass.
    ''' </summary>
    Private Sub ValidateNumber(sender As Object)
        If sender.Text.Length = 0 Then
            sender.Text = "0"
        ElseIf Not IsNumeric(CStr(sender.Text)) Then
            Throw New Exception("Enter a numeric value")
        End If
    End Sub
    ''' <summary>
    ''' Validated runs only when Validating was not cancelled; setting an empty message removes the
    ''' error icon.
    ''' </summary>
    Private Sub TXT_X_Validated(sender As Object, e As System.EventArgs) Handles TXT_X.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' After ValidateNumber the text is numeric or "0", so the Double conversion succeeds.
    ''' </summary>
    Private Sub TXT_X_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_X.Validating
        Try
            ValidateNumber(sender)
            Dim x As Double = sender.Text
            If TXT_X.Enabled Then
                If (x < MyXmin Or x > MyXmax) Then
                End If
            End If
        Catch ex As Exception
            ' Cancelling keeps focus in the box until it holds a valid value.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Y_Validated(sender As Object, e As System.EventArgs) Handles TXT_Y.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Y_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_Y.Validating
        Try
            ValidateNumber(sender)
            Dim x As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Z_Validated(sender As Object, e As System.EventArgs) Handles TXT_Z.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Z_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_Z.Validating
        Try
            ValidateNumber(sender)
            Dim x As Double = sender.Text
            Dim OK As Boolean = TXT_Z.Enabled
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Pr1_Validated(sender As Object, e As System.EventArgs) Handles TXT_Pr1.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' First stage of the range: an integer from 0 up to the smaller of TXT_Pr2 and nStages.
    ''' </summary>
    Private Sub TXT_Pr1_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_Pr1.Validating
        Try
            ValidatePositiveNumber(sender)
            ' Converting the text to Integer rounds it, with halves going to the even number, and
            ' the rounded stage is written back. For example, "2.5" becomes 2 and "2.6" becomes 3.
            Dim n As Integer = sender.Text
            sender.Text = n
            ' The upper bound is TXT_Pr2 capped at nStages. With TXT_Pr2 = 5 and nStages = 3 the
            ' range is 0 to 3. If TXT_Pr2 does not convert to Integer, the conversion error
            ' becomes the message.
            Dim n2 As Integer = TXT_Pr2.Text
            n2 = Math.Min(n2, nStages)
            Dim n1 As Integer = 0
            If n < n1 Or n > n2 Then Throw New Exception("Enter a stage between " & n1 & " and " & n2)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Pr2_Validated(sender As Object, e As System.EventArgs) Handles TXT_Pr2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Last stage of the range: from TXT_Pr1 (at least 0) up to nStages, rounded to an integer as
    ''' in TXT_Pr1_Validating.
    ''' </summary>
    Private Sub TXT_Pr2_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_Pr2.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim n As Integer = sender.Text
            sender.Text = n
            Dim n2 As Integer = nStages
            Dim n1 As Integer = TXT_Pr1.Text
            ' With TXT_Pr1 = 2 and nStages = 4, valid values are 2, 3 and 4; a negative TXT_Pr1 is
            ' raised to 0.
            n1 = Math.Max(0, n1)
            If n < n1 Or n > n2 Then Throw New Exception("Enter a stage between " & n1 & " and " & n2)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_P_Validated(sender As Object, e As System.EventArgs) Handles TXT_P.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_P_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_P.Validating
        Try
            ValidateNumber(sender)
            Dim x As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' One Validated and one Validating handler serve the four size boxes Bx, By, T and L.
    ''' </summary>
    Private Sub TXT_Bx_Validated(sender As Object, e As System.EventArgs) Handles TXT_By.Validated, TXT_T.Validated, TXT_L.Validated, TXT_Bx.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Sizes must be numeric and not negative; zero is accepted.
    ''' </summary>
    Private Sub TXT_Bx_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_Bx.Validating, TXT_By.Validating, TXT_T.Validating, TXT_L.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim x As Double = sender.Text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Dx_Validated(sender As Object, e As System.EventArgs) Handles TXT_DX.Validated, TXT_Dyw.Validated, TXT_DY.Validated
        ErrorProvider1.SetError(sender, "")
        Dim uni As String = sender.text
    End Sub
    ''' <summary>
    ''' Division increments DX, DY and Dyw are limited by unit system: English 0.1 to 1 ft, SI 0.05
    ''' to 0.25 m. Below the minimum, Yes replaces the text with the minimum and No rejects the
    ''' entry. Above the maximum it is only a recommendation: Yes replaces the text and No keeps the
    ''' value with no error.
    ''' </summary>
    Private Sub TXT_Dx_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_DX.Validating, TXT_Dyw.Validating, TXT_DY.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim D As Double = sender.Text
            Dim uni As String

            ' The unit system comes from section nSectionCur; any value other than English is
            ' treated as SI.
            Dim XXX As UnitSystemType = MOD_3D_Project.DesignSections(nSectionCur).ProjectInfo.UnitSystem
            Dim minD As Double
            Dim maxD As Double

            If XXX = UnitSystemType.English Then 'English
                minD = 0.1
                maxD = 1
                uni = "ft"
            Else 'SI
                minD = 0.05
                uni = "m"
                maxD = 0.25
            End If

            Dim mymsg As String

            ' For example, in SI an entry of 0.02 is below 0.05, so the user is asked whether to
            ' use 0.05.
            If D < minD Then
                mymsg = "The minimum division increment must be greater than " & minD & " " & uni
                mymsg = mymsg & "Do you want to use " & minD & " " & uni & "?"
                'Ask the user if wants to use min 
                If MsgBox(mymsg, vbYesNo, "DEEP Warning:") = MsgBoxResult.Yes Then
                    ' Once the box holds the minimum nothing is thrown, so validation passes. D
                    ' still holds the old value, but it is below minD and therefore also below
                    ' maxD, so the next check does not fire.
                    sender.text = minD
                Else
                    Throw New Exception(mymsg)
                End If
            End If

            ' For example, in English units 1.5 exceeds 1, so the user is offered 1 ft.
            If D > maxD Then
                mymsg = "The recommended maximum division increment is " & maxD & " " & uni
                mymsg = mymsg & "Do you want to use " & maxD & " " & uni & "?"
                'Ask the user if wants to use max 
                If MsgBox(mymsg, vbYesNo, "DEEP: Warning") = MsgBoxResult.Yes Then sender.Text = maxD

            End If


        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_nMin_Validated(sender As Object, e As System.EventArgs) Handles TXT_Nmin.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' The number of intervals is rounded to an integer and must be at least 2; "1.4" becomes 1 and
    ''' is rejected.
    ''' </summary>
    Private Sub TXT_nMin_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_Nmin.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim n As Integer = sender.Text
            sender.Text = n
            Dim n2 As Integer = 2
            If n < n2 Then Throw New Exception("Please use min. number of intervals " & n2)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_THETA_Validated(sender As Object, e As System.EventArgs) Handles TXT_Theta.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' The angle defaults to 0 when empty, is rounded to whole degrees and must lie from -90 to 90;
    ''' "45.6" becomes 46.
    ''' </summary>
    Private Sub TXT_THETA_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles TXT_Theta.Validating
        Try
            ValidateNumber(sender)
            Dim n As Integer = sender.Text
            sender.Text = n
            Dim n1 As Integer = -90
            Dim n2 As Integer = 90
            If (n < n1 Or n > n2) Then Throw New Exception("Please use angle between " & n1 & " and " & n2 & " degrees")
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region

#Region "Update Properties"
    ''' <summary>
    ''' Writes the length, force and moment units from GeneralInfo into the unit labels beside the
    ''' fields.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal n As Integer)

        Dim Lunit As String = MOD_3D_Project.GeneralInfo.UnitL
        Dim Funit As String = MOD_3D_Project.GeneralInfo.UnitF
        LAB_L1.Text = Lunit
        LAB_L2.Text = Lunit
        LAB_L3.Text = Lunit
        LAB_L4.Text = Lunit
        LAB_L5.Text = Lunit
        LAB_L6.Text = Lunit
        LAB_L7.Text = Lunit
        LAB_L8.Text = Lunit
        LAB_L9.Text = Lunit
        LAB_L10.Text = Lunit
        LAB_L12.Text = Lunit
        LAB_L13.Text = Lunit
        LAB_L19.Text = Lunit
        LAB_L21.Text = Lunit
        LAB_L22.Text = Lunit
        LAB_F1.Text = Funit
        LAB_F2.Text = Funit
        LAB_F3.Text = Funit
        LAB_M1.Text = GeneralInfo.UnitM
        LAB_M2.Text = GeneralInfo.UnitM
        LAB_M4.Text = GeneralInfo.UnitM

        ' Appends the diameter unit in parentheses to the embedment column header.
        COL_Embed.HeaderText = COL_Embed.HeaderText & "(" & MOD_3D_Project.GeneralInfo.UnitD & ")"
    End Sub
    ''' <summary>
    ''' Values that depend on the stage (P, Vx, Vy, IsActive, Mx, Myy, Torsion, AverageLoad,
    ''' TreatAsPointLoad) are read at index MyN; the others belong to the whole footing.
    ''' </summary>
    Private Sub UpdateMyForm(ByVal F As MOD_Footings.Footing, ByVal MyN As Integer)
        ' Clamping writes back into F, so an index beyond the current material lists points to the
        ' last entry, and the later SelectedIndex assignments stay in range.
        F.RebarMatIndex = Math.Min(F.RebarMatIndex, Project3D.RebarSteel.GetUpperBound(0))
        F.ConcMatIndex = Math.Min(F.ConcMatIndex, Project3D.Concrete.GetUpperBound(0))

        ' If reading the name throws, the box shows a single space instead.
        Try : TXT_Name.Text = F.Name
        Catch ex As Exception : TXT_Name.Text = " "
        End Try

        TXT_X.Text = F.x
        TXT_Y.Text = F.y
        TXT_Z.Text = F.z
        TXT_P.Text = F.P(MyN)
        TXT_Fx.Text = F.Vx(MyN)
        TXT_Fy.Text = F.Vy(MyN)
        TXT_T.Text = F.T
        TXT_L.Text = F.L
        TXT_Bx.Text = F.Bx
        TXT_By.Text = F.By
        TXT_Radius.Text = F.r
        TXT_Chamfer.Text = F.chamfer
        TXT_DX.Text = F.Dx
        TXT_DY.Text = F.Dy
        TXT_Dyw.Text = F.Dyw
        TXT_Nmin.Text = F.nMin
        CHK_Active.Checked = F.IsActive(MyN)
        ' The equation index is clamped to the last combo item.
        CBX_ElasticityEQ.SelectedIndex = Math.Min(F.ElasticityEquation, CBX_ElasticityEQ.Items.Count - 1)
        TXT_PercentLatPileCap.Text = F.PileCapLatLoadSharePercent
        TXT_Mxx.Text = F.Mx(MyN)
        TXT_Myy.Text = F.Myy(MyN)
        TXT_Torsion.Text = F.Torsion(MyN)
        CHK_TreatAsPileRaft.Checked = F.TreatAsPileRaft
        CHK_IgnorePileCapWeight.Checked = F.IgnorePileCapWeight
        CHK_rigidPerimeter.Checked = F.RigidPerimeterConnection

        CBX_MaterialType.SelectedIndex = F.MaterialType

        ' Clamped like the rebar and concrete indices before it is used as SelectedIndex.
        F.SteelMatIndex = Math.Min(F.SteelMatIndex, Project3D.Steel.GetUpperBound(0))
        CBX_STEEL_MATERIAL.SelectedIndex = F.SteelMatIndex

        ' A surface footing has no editable Z, the same rule CHK_Surface_CheckedChanged applies.
        If F.IsSurface Then
            TXT_Z.Enabled = False
            CHK_Surface.Checked = True
        Else

            TXT_Z.Enabled = True
            CHK_Surface.Checked = False

        End If

        ' Dyw can be edited only when the load is averaged at this stage.
        If F.AverageLoad(MyN) Then
            TXT_Dyw.Enabled = True
            CHK_Average_Load.Checked = True
        Else
            TXT_Dyw.Enabled = False
            CHK_Average_Load.Checked = False
        End If

        ' As a point load, the division increments and the minimum number of intervals are
        ' disabled.
        If F.TreatAsPointLoad(MyN) Then
            TXT_DX.Enabled = False
            TXT_DY.Enabled = False
            TXT_Nmin.Enabled = False
            CHK_Treat_As_PointLoad.Checked = True
        Else
            TXT_DX.Enabled = True
            TXT_DY.Enabled = True
            TXT_Nmin.Enabled = True
            CHK_Treat_As_PointLoad.Checked = False
        End If

        ' TXT_Pr2 starts at the section's stage count, which is also the upper bound its
        ' validation allows.
        TXT_Pr2.Text = MOD_3D_Project.DesignSections(nSectionCur).GetNumberOfStages
        TXT_Theta.Text = F.THETA
        CHK_PilesAreFixed.Checked = F.PilesAreFixed

        ' The pressed toggle and the split button text follow the shape; a value outside these six
        ' cases leaves them unchanged.
        Select Case F.Shape

            Case MOD_Footings.FootingShape.Rectangular

                TOG_SHAPE_RECT.Pressed = True
                SPLT_SHAPE.Text = TOG_SHAPE_RECT.Text

            Case MOD_Footings.FootingShape.Circular

                TOG_SHAPE_CIRC.Pressed = True
                SPLT_SHAPE.Text = TOG_SHAPE_CIRC.Text

            Case MOD_Footings.FootingShape.Triangular

                TOG_SHAPE_TRIG.Pressed = True
                SPLT_SHAPE.Text = TOG_SHAPE_TRIG.Text

            Case MOD_Footings.FootingShape.Hexagonal

                TOG_SHAPE_HEX.Pressed = True
                SPLT_SHAPE.Text = TOG_SHAPE_HEX.Text

            Case MOD_Footings.FootingShape.Octagonal

                TOG_SHAPE_OCT.Pressed = True
                SPLT_SHAPE.Text = TOG_SHAPE_OCT.Text

            Case MOD_Footings.FootingShape.User

                TOG_SHAPE_USER.Pressed = True
                SPLT_SHAPE.Text = TOG_SHAPE_USER.Text

        End Select

        ' Dimension panels, grids and picture are then refreshed from F and its shape.
        UpdateMyDims(F.Shape)

        'Groups
        UpdatePileGrid(F, DGV_PILES)
        UpdateLoadGroupGrid(F, DGV_LoadGroups)
        UpdateAreaLoadGroupGrid(F, DGV_AreaLoads)

        UpdateShapeImg(F.Shape)

        ' Group modes are stored one below the combo index, so mode -1 shows as item 0 and mode 0
        ' as item 1.
        CBX_AxialPfactors.SelectedIndex = F.VerticalGroupMode + 1 'verticalMode
        CBX_LateralPY.SelectedIndex = F.LateralGroupMode + 1

        CBX_ConcreteMat.SelectedIndex = F.ConcMatIndex

        CBX_LoadingType.SelectedIndex = F.LoadingMode
        CBX_PileRaftPileMethods.SelectedIndex = F.PileRaftPileMethod
        CBX_PileRaftSoilSpringMethod.SelectedIndex = F.PileRaftSoilSpringMethod
        CBX_lateralResMethod.SelectedIndex = F.PileRaftLateralResMethod

        Call UpdateLinearLoadGroupGrid(F, DGV_LinearLoads)
        Call UpdateSpringsGrid(F, DGV_slabsprings)

        CBX_RebarMat.SelectedIndex = F.RebarMatIndex
        CHK_TreatAsSlab.Checked = F.TreatAsSlab


        ' The results part reads section nDesignSection, while the rest of the form uses
        ' nSectionCur.
        With MOD_3D_Project.DesignSections(nDesignSection)

            If .IsCalculated Then
                If .ModelType = ModelType.Pushover Then

                    ' The lateral curve is drawn only for a calculated pushover section whose cap
                    ' has mesh results; entry MyN is passed.
                    If IsNothing(F.CapMeshResults) = False AndAlso F.CapMeshResults.Count > 0 Then
                        UpdateCorrelationControlPYlateral(F.CapMeshResults(MyN), CVP_LATERAL, MyN, DGV_LAT)
                    End If

                ElseIf .ModelType = ModelType.FEM Then

                    If IsNothing(.systematicFEMmodel) = False Then

                    End If


                End If

            End If


        End With

        'deactive pile cap design
        If EnablePileCapDesign = False Then TabPage4.Enabled = False

        'Side Walls
        TXT_SideWall_H.Text = F.Hwalls
        ' Side wall height, thickness and use flag.
        TXT_SideWall_T.Text = F.Twalls
        CHK_SideWalls.Checked = F.UseSideWalls
    End Sub
    ''' <summary>
    ''' Clears dgvLAT, adds one row (Upush, Spush) for each point and passes the same values as
    ''' arrays to a new curve in CVP_PY, titled with the stage. Upush must have at least as many
    ''' items as Spush. Any exception ends the fill quietly and leaves the rows added so far. An
    ''' empty Spush gives zero-length arrays and a curve with no points.
    ''' </summary>
    Sub UpdateCorrelationControlPYlateral(ByRef LatR As MOD_PileCapResults.PileCapMeshResults, ByRef CVP_PY As correlationControl.CorrelationValuePicker, ByRef MyN As Integer, ByRef dgvLAT As DataGridView)
        Try
            If LatR IsNot Nothing Then

                dgvLAT.Rows.Clear()

                Dim nC As Integer = LatR.Spush.Count - 1
                Dim LA(nC) As Double
                Dim LU(nC) As Double

                For i As Integer = 0 To nC

                    LA(i) = LatR.Spush.Item(i)
                    LU(i) = LatR.Upush.Item(i)
                    dgvLAT.Rows.Add(LatR.Upush(i), LatR.Spush(i))

                Next

                Dim GC As New correlationControl.GraphCurve("P-Dx (stage " & MyN & ")", System.Drawing.Color.Black, LU, LA)
                CVP_PY.addCurve(GC, True)
                CVP_PY.showPanel(False)

            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Shows the dimension panels for a shape: the radius panel for circular, hexagonal and
    ''' octagonal, the rectangle panel for rectangular, the rectangle and chamfer panels for
    ''' triangular, and the user panel for User; any other value hides them all.
    ''' </summary>
    Private Sub UpdateMyDims(ByRef MyShape As Integer)

        Dim showRect, showRad, showChamfer, showUser As Boolean

        Select Case MyShape

            Case MOD_Footings.FootingShape.Circular : showRad = True
            Case MOD_Footings.FootingShape.Hexagonal : showRad = True
            Case MOD_Footings.FootingShape.Octagonal : showRad = True
            Case MOD_Footings.FootingShape.Rectangular : showRect = True
            Case MOD_Footings.FootingShape.Triangular : showRect = True : showChamfer = True
            Case MOD_Footings.FootingShape.User : showUser = True

        End Select

        PAN_DIM_RECT.Visible = showRect
        PAN_DIM_RAD.Visible = showRad
        PAN_DIM_USER.Visible = showUser
        PAN_DIM_CHAMFER.Visible = showChamfer

    End Sub

#End Region

#Region "Editor buttons"
    ' The buttons change the footing copy tempFT; GetMyForm keeps its piles, loads, springs,
    ' perimeter and slab strips when the editor is closed with OK.

    Private Sub BTN_ADD_PILE_Click(sender As Object, e As System.EventArgs) Handles BTN_ADD_PILE.Click
        ' A copy of the last pile (of the section's pile when the cap has none).
        GetPileGrid(tempFT)
        ' The pile grid is read into tempFT first, then the pile positions are reset for the
        ' project before the grid is redrawn.
        tempFT.AddPile(DesignSections(nSectionCur), Project3D)
        tempFT.ResetPileXYZ(Project3D)
        UpdatePileGrid(tempFT, DGV_PILES)
    End Sub

    Private Sub BTN_importPiles_Click(sender As Object, e As System.EventArgs) Handles BTN_importPiles.Click
        ' The Using block disposes of the dialog; if it is cancelled, nothing in tempFT or the
        ' grid changes.
        Using OFD As New OpenFileDialog With {.Filter = "Tab delimited text (*.txt)|*.txt|All files (*.*)|*.*"}
            If OFD.ShowDialog() <> DialogResult.OK Then Exit Sub
            GetPileGrid(tempFT)
            ImportPilesFromTabFile(OFD.FileName)
        End Using
        UpdatePileGrid(tempFT, DGV_PILES)
    End Sub

    ''' <summary>
    ''' Adds a pile for each line of the file: name, x, y (cap coordinates, as in the pile grid),
    ''' tab separated. A line whose x or y is no number (a header) is skipped. Each pile is a copy
    ''' of the last one, as Add pile makes it.
    ''' </summary>
    Private Sub ImportPilesFromTabFile(ByVal fName As String)
        For Each ln As String In IO.File.ReadAllLines(fName)
            Dim w() As String = ln.Split(ControlChars.Tab)
            ' A line such as "P1<tab>3.0<tab>4.5" adds pile P1 at 3.0, 4.5, while
            ' "Name<tab>X<tab>Y" is skipped; columns after the third are ignored.
            If w.Length < 3 OrElse Not IsNumeric(w(1)) OrElse Not IsNumeric(w(2)) Then Continue For
            tempFT.AddPile(DesignSections(nSectionCur), Project3D)
            ' AddPile appends, so the new pile is the last in the list.
            With tempFT.Piles(tempFT.Piles.Count - 1)
                .MyPile.MyPile.Name = w(0).Trim
                .localX = CDbl(w(1))
                .localY = CDbl(w(2))
            End With
        Next
        ' Positions are reset once, after every line has been read.
        tempFT.ResetPileXYZ(Project3D)
    End Sub

    Private Sub BTN_addLoad_Click(sender As Object, e As System.EventArgs) Handles BTN_addLoad.Click
        tempFT.AddLoadGroup()
        UpdateLoadGroupGrid(tempFT, DGV_LoadGroups)
    End Sub

    Private Sub BTN_importPointLoads_Click(sender As Object, e As System.EventArgs) Handles BTN_importPointLoads.Click
        Using OFD As New OpenFileDialog With {.Filter = "Tab delimited text (*.txt)|*.txt|All files (*.*)|*.*"}
            If OFD.ShowDialog() <> DialogResult.OK Then Exit Sub
            ImportPointLoadsFromTabFile(OFD.FileName)
        End Using
        UpdateLoadGroupGrid(tempFT, DGV_LoadGroups)
    End Sub

    ''' <summary>
    ''' Adds a load group for each line of the file: name, x, y (as in the load group grid) and its
    ''' vertical load P of every stage, tab separated. A line whose x, y or P is no number (a
    ''' header) is skipped.
    ''' </summary>
    Private Sub ImportPointLoadsFromTabFile(ByVal fName As String)
        For Each ln As String In IO.File.ReadAllLines(fName)
            Dim w() As String = ln.Split(ControlChars.Tab)
            ' A line needs four columns, with numbers in the second, third and fourth; later
            ' columns are ignored.
            If w.Length < 4 OrElse Not IsNumeric(w(1)) OrElse Not IsNumeric(w(2)) OrElse Not IsNumeric(w(3)) Then Continue For
            tempFT.AddLoadGroup()
            With tempFT.MyLoads(tempFT.MyLoads.Count - 1)
                .Name = w(0).Trim
                .X = CDbl(w(1))
                .Y = CDbl(w(2))
                ' The fourth column is written to the group's first load, MyLoads(0), through
                ' SetLoadsStages with 0 as its first argument.
                .AddLoad(nStages)
                .MyLoads(0).SetLoadsStages(0, CDbl(w(3)))
            End With
        Next
    End Sub

    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        ' Area and linear loads are created sized for nStages; the grid is only redrawn, not read
        ' first.
        tempFT.MyAreaLoads.Add(New AreaLoad(nStages))
        UpdateAreaLoadGroupGrid(tempFT, DGV_AreaLoads)
    End Sub

    Private Sub BTN_AddLinearLoad_Click(sender As Object, e As System.EventArgs) Handles BTN_AddLinearLoad.Click
        tempFT.MyLinearLoads.Add(New LinearLoad(nStages))
        UpdateLinearLoadGroupGrid(tempFT, DGV_LinearLoads)
    End Sub

    Private Sub BTN_addspring_Click(sender As Object, e As System.EventArgs) Handles BTN_addspring.Click
        ' Adds a slab spring to tempFT and redraws the springs grid.
        tempFT.AddSlabSpring()
        UpdateSpringsGrid(tempFT, DGV_slabsprings)
    End Sub

    Private Sub BTN_MATCH_EMBED_Click(sender As Object, e As System.EventArgs) Handles BTN_MATCH_EMBED.Click
        GetPileGrid(tempFT)
        ' Every pile, including the first, takes the embedment of pile 0; an empty pile list makes
        ' Piles(0) throw.
        For Each FP In tempFT.Piles
            FP.EmbedmentIntoCap = tempFT.Piles(0).EmbedmentIntoCap
        Next
        UpdatePileGrid(tempFT, DGV_PILES)
    End Sub

    Private Sub BTN_MATCH_PILE_LENGTHS_Click(sender As Object, e As System.EventArgs) Handles BTN_MATCH_PILE_LENGTHS.Click
        ' The lengths of the first pile: its fixed and free lengths and its length segments.
        GetPileGrid(tempFT)
        Dim P0 = tempFT.Piles(0).MyPile.MyPile
        For Each FP In tempFT.Piles
            Dim P = FP.MyPile.MyPile
            ' The first pile is skipped by reference. Each segment is cloned, so piles do not
            ' share segment objects and a later edit to one pile leaves the others unchanged.
            If P Is P0 Then Continue For
            P.Lfix = P0.Lfix : P.Lfree = P0.Lfree
            P.Li.Clear()
            For Each LS In P0.Li
                P.Li.Add(LS.clone())
            Next
        Next
        ' Detailed sections are rebuilt because the lengths changed.
        tempFT.ResetPileDetailedSection(Project3D)
        UpdatePileGrid(tempFT, DGV_PILES)
    End Sub

    Private Sub BTN_MatchUnbraced_Click(sender As Object, e As System.EventArgs) Handles BTN_MatchUnbraced.Click
        GetPileGrid(tempFT)
        ' Pile 0's unbraced settings (custom flag, LuV, kUnbraced and the main-shaft flag) are
        ' copied to every pile; like the other match buttons, this needs at least one pile.
        Dim P0 = tempFT.Piles(0).MyPile.MyPile
        For Each FP In tempFT.Piles
            With FP.MyPile.MyPile
                .UseCustomUnbraced = P0.UseCustomUnbraced
                .LuV = P0.LuV
                .kUnbraced = P0.kUnbraced
                .UnbracedMainShaftDoNotUse = P0.UnbracedMainShaftDoNotUse
            End With
        Next
        UpdatePileGrid(tempFT, DGV_PILES)
    End Sub

    Private Sub BTN_ROUND_COORD_Click(sender As Object, e As System.EventArgs) Handles BTN_ROUND_COORD.Click
        GetPileGrid(tempFT)
        ' Positions are reset after rounding, and the load group grid is redrawn too because it
        ' also shows coordinates.
        tempFT.RoundCoordinates()
        tempFT.ResetPileXYZ(Project3D)
        UpdatePileGrid(tempFT, DGV_PILES)
        UpdateLoadGroupGrid(tempFT, DGV_LoadGroups)
    End Sub

    Private Sub BTN_EDIT_USER_PTS_Click(sender As Object, e As System.EventArgs) Handles BTN_EDIT_USER_PTS.Click
        ' The points of the user defined perimeter (shape User), in cap coordinates.
        Dim FE As New FRM_EditSurfaceLine(tempFT.UserPerimeter)
    End Sub

    Private Sub TOG_SHAPE_Click(sender As Object, e As System.EventArgs) Handles TOG_SHAPE_RECT.Click, TOG_SHAPE_CIRC.Click, TOG_SHAPE_TRIG.Click, TOG_SHAPE_HEX.Click, TOG_SHAPE_OCT.Click, TOG_SHAPE_USER.Click
        ' The Tag is the shape (FootingShape); GetMyForm reads it from the pressed toggle.
        SPLT_SHAPE.Text = sender.Text
        ' Only the display changes here: the split button text, the dimension panels and the
        ' picture follow the Tag.
        UpdateMyDims(CInt(sender.Tag))
        UpdateShapeImg(CInt(sender.Tag))
    End Sub

    Private Sub BTN_RegenDefaultR_Click(sender As Object, e As System.EventArgs) Handles BTN_RegenDefaultR.Click
        ' Step 1: the default preferred bars, spacings and covers of the unit system.
        tempFT.PreferredReinforcements.SetDefaultPreferredReinforcements(DesignSections(nSectionCur).ProjectInfo)
        ' Both the general reinforcement controls and the strip data are redrawn from tempFT.
        UpdateSlabReinfGeneral()
        UpdateSlabStripFormData(tempFT)
    End Sub

    Private Sub BTN_REGEN_REINF_Click(sender As Object, e As System.EventArgs) Handles BTN_REGEN_REINF.Click
        ' Step 2: new slab strips over the cap and its piles.
        GetPileGrid(tempFT)
        ' The preferred bars are read from the form before generation. A rectangular cap uses its
        ' own generator and every other shape uses the general one, and global coordinates are
        ' then built for the new strips.
        GetPreferredBars()
        If tempFT.Shape = FootingShape.Rectangular Then
            tempFT.SlabStrips = SlabStripGenerator.GenerateSlabStripsRect(tempFT)
        Else
            tempFT.SlabStrips = SlabStripGenerator.GenerateSlabAnyShape(tempFT)
        End If
        tempFT.GenerateSlabStripGlobalCoordinates()
        UpdateDVG_SlabStrips(DGV_R, tempFT)
    End Sub

    Private Sub BTN_RegenStripReinforcements_Click(sender As Object, e As System.EventArgs) Handles BTN_RegenStripReinforcements.Click
        ' Step 4: every strip gets the preferred bars of Step 3.
        GetPreferredBars()
        ' Strip edits are read from the grid first, so they are kept when the standard bars are
        ' passed to every strip.
        GetSlabStripGrid()
        SlabStripGenerator.PassStandardReinforcements(tempFT)
        UpdateDVG_SlabStrips(DGV_R, tempFT)
    End Sub

    Private Sub BTN_REGEN_PLACED_R_Click(sender As Object, e As System.EventArgs) Handles BTN_REGEN_PLACED_R.Click
        ' Step 6: the bars placed along every strip from its reinforcement.
        GetSlabStripGrid()
        ' Global coordinates are rebuilt from the grid values before the bars are placed.
        tempFT.GenerateSlabStripGlobalCoordinates()
        SlabStripGenerator.GenerateFootingCapBars(tempFT, DesignSections(nSectionCur).ProjectInfo)
        UpdateDVG_SlabStrips(DGV_R, tempFT)
    End Sub
#End Region

    ''' <summary>
    ''' Z can be edited only for a footing that is not at the surface.
    ''' </summary>
    Private Sub CHK_Surface_CheckedChanged(sender As Object, e As System.EventArgs) Handles CHK_Surface.CheckedChanged
        If CHK_Surface.Checked Then
            TXT_Z.Enabled = False
        Else
            TXT_Z.Enabled = True
        End If
    End Sub
    Private Sub BTNOk_Click(sender As System.Object, e As System.EventArgs) Handles BTNOk.Click
        ' GetVals tells the caller to keep the values. Every design section is reset, and Hide
        ' leaves the form object available to the caller.
        GetVals = True
        ResetALLDesignSections(MOD_3D_Project.DesignSections)
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As System.Object, e As System.EventArgs) Handles BTNCancel.Click
        ' Cancel hides the form without setting GetVals or resetting sections.
        Me.Hide()
    End Sub
End Class
