''' <summary>
''' Dialog that rewrites the SurfaceL point list of one or more stages of a design section. The
''' profile can be a plain slope, a slope ending in a flat strip, or a bench. The second constructor
''' does the whole job: it fills the controls from the chosen stage and the section bounds, shows
''' the form modally, then, if OK set getvals, writes the profiles through GetBenchVals and disposes
''' the form. Fields hold the section index, profile type and X/Z limits read by the Validating
''' handlers; each Validating handler has a Validated partner that clears its error.
''' </summary>
Public Class FRM_Bench
    ''' <summary>
    ''' Set to True only by BTNOk_Click, and only once any needed reset confirmation is accepted;
    ''' the constructor reads it after ShowDialog returns to decide whether to write the profiles.
    ''' </summary>
    Private getvals As Boolean = False
    Private MySideL As Boolean
    ''' <summary>
    ''' Profile type: 0 slope without bench, 1 slope with flat strip, 2 bench; kept in step by the
    ''' radio-button handlers.
    ''' </summary>
    Private MyTyp As Integer
    ''' <summary>
    ''' Limits copied from the section's ProjectInfo in the constructor: myXmax caps the offset, and
    ''' the Y pairs bound the bench and wall elevations.
    ''' </summary>
    Private myXmax, myYmax, MyYmin, MyYmaxW, MyYminW As Double
    Private nWA As Integer
    Private nSectionCur As Integer
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        ' Add any initialization after the InitializeComponent() call.
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    Public Sub New(ByVal IsLeft As Boolean, ByVal MyType As Integer, ByVal MyN As Integer, ByVal nW1 As Integer, ByVal nSectionCur1 As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        ' Add any initialization after the InitializeComponent() call.
        nSectionCur = nSectionCur1
        ' From here on nSectionCur holds the GetMyDSparent result, and all later DesignSections
        ' reads use it; the alpha lookup below still indexes with the original nSectionCur1.
        nSectionCur = GetMyDSparent(DesignSections, nSectionCur)

        nWA = nW1
        ' Set before Update_BenchForm so the radio-button handlers it triggers pick images for the
        ' correct side.
        MySideL = IsLeft
        Update_BenchForm(MyN, 100, IsLeft, MyType, nW1)
        ' check current alpha
        Dim alpha As Double
        ' Any exception in the stage lookup or the alpha call is swallowed, and TXT_Angle keeps
        ' its designer text.
        Try
            Dim Stg As Stage
            Stg = DesignSections(nSectionCur1).Stages(MyN)
            If SingleStageSurfaceAlpha(alpha, Stg, IsLeft) = True Then
                ' The code converts alpha from radians and shows it in degrees with three
                ' decimals, e.g. 0.1745 rad shows as 9.998.
                TXT_Angle.Text = Math.Round(alpha * 180 / Math.PI, 3)
            End If
        Catch ex As Exception
        End Try
        MySideL = IsLeft
        MyTyp = MyType
        myXmax = DesignSections(nSectionCur).ProjectInfo.Right
        ' From/To default to the full stage range, 0 to the last index; for 5 stages that is 0 and
        ' 4.
        TXT_Pr1.Text = 0
        TXT_Pr2.Text = DesignSections(nSectionCur).Stages.Count - 1
        myYmax = DesignSections(nSectionCur).ProjectInfo.Top
        MyYmin = DesignSections(nSectionCur).ProjectInfo.Bottom
        MyYmaxW = myYmax
        MyYminW = MyYmin
        ' Blocks until BTNOk or BTNCancel hides the form; control then resumes at the getvals
        ' check.
        ShowDialog()

        If getvals = True Then
            GetBenchVals(MyN, IsLeft, nW1)
            ExamineAllLinks(nSectionCur, DesignSections)
        End If
        ' The form is disposed inside its own constructor, so the caller sees results only through
        ' DesignSections, not through this object.
        MyBase.Dispose()
    End Sub


    Private Sub Update_BenchForm(ByVal MyN As Integer, ByVal MyEL As Double, ByVal IsLeft As Boolean, ByVal MyType As Integer, ByVal nW As Integer)
        ' Setting a radio button's Checked fires its CheckedChanged handler, which calls
        ' Update_MyPic again. The Select below runs last, so it decides the final Enabled state of
        ' the bench and offset boxes.
        Update_MyPic(IsLeft, MyType)
        ' Only the left side can be chosen here, since the right option is disabled; IsLeft
        ' affects only the picture.
        Me.RB_LeftSide.Checked = True
        Dim Elwall As Double
        Dim Nsl As Integer
        ' Defaults come from the last point of the stage's left surface; if its Y is 95, the wall
        ' box shows 95 and the bench box 105.
        Nsl = DesignSections(nSectionCur).Stages(MyN).SurfaceL.GetUpperBound(0)
        Elwall = DesignSections(nSectionCur).Stages(MyN).SurfaceL(Nsl).Y
        Me.RB_RightSide.Enabled = False
        Me.TXT_Elwall.Text = Elwall
        Me.TXT_Elbench.Text = Elwall + 10
        Select Case MyType
            Case 0
                RB_Slope_NoBench.Checked = True
                TXT_Elbench.Enabled = False
                TXT_Offset.Enabled = False
            Case 1
                RB_Slope_Bench.Checked = True
                TXT_Elbench.Enabled = True
                TXT_Offset.Enabled = True
            Case 2
                RB_Bench.Checked = True
                TXT_Elbench.Enabled = True
                TXT_Offset.Enabled = True
        End Select

    End Sub


    ''' <summary>
    ''' Left-side pictures sit at ImageList indices 0 to 2 and right-side ones at 3 to 5, so index =
    ''' type, plus 3 on the right; a type outside 0 to 2 leaves the picture and controls unchanged.
    ''' </summary>
    Private Sub Update_MyPic(ByVal IsLeft As Boolean, ByVal MyType1 As Integer)
        If IsLeft = True Then
            Select Case MyType1
                Case 0 : PIC_1.Image = Me.ImageList1.Images(0)
                Case 1 : PIC_1.Image = Me.ImageList1.Images(1)
                Case 2 : PIC_1.Image = Me.ImageList1.Images(2)
            End Select
        Else
            Select Case MyType1
                Case 0 : PIC_1.Image = Me.ImageList1.Images(3)
                Case 1 : PIC_1.Image = Me.ImageList1.Images(4)
                Case 2 : PIC_1.Image = Me.ImageList1.Images(5)
            End Select
        End If
        Select Case MyType1
            Case 0
                RB_Slope_NoBench.Checked = True
                TXT_Elbench.Enabled = False
                TXT_Offset.Enabled = False
            Case 1
                RB_Slope_Bench.Checked = True
                TXT_Elbench.Enabled = False
                TXT_Offset.Enabled = True
            Case 2
                RB_Bench.Checked = True
                TXT_Elbench.Enabled = True
                TXT_Offset.Enabled = True
        End Select
    End Sub

    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        ' An empty box fails, text that is not numeric fails, and a negative value fails; zero
        ' passes.
        If (sender.Text.Length = 0) Then
            Throw New Exception("This is a required field")
        End If
        Dim isNum As Boolean = IsNumeric(CStr(sender.Text))
        If (Not isNum) Then
            Throw New Exception("Enter a numeric value")
        End If
        If (isNum AndAlso CDbl(sender.Text) < 0) Then
            Throw New Exception("Enter a positive value")
        End If
    End Sub
    Private Sub ValidateNumber(ByVal sender As Object)
        ' An empty box is accepted and filled with "0" before any range check.
        If (sender.Text.Length = 0) Then
            sender.Text = "0"
            Exit Sub
        End If
        If (Not IsNumeric(CStr(sender.Text))) Then
            Throw New Exception("Enter a numeric value")
        End If
    End Sub

    Private Sub TXT_Offset_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Offset.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Setting e.Cancel keeps focus in the box and the ErrorProvider shows the message until the
    ''' Validated handler clears it. The offset may equal myXmax; for Right = 12.345 the message
    ''' reads 12.35.
    ''' </summary>
    Private Sub TXT_Offset_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Offset.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim MyVal As Double = CDbl(sender.Text)
            If TXT_Offset.Enabled = True Then
                If MyVal > myXmax Then
                    Throw New Exception("Offset must be smaller than " & Math.Round(myXmax, 2))
                End If
            End If
        Catch exp As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, exp.Message)
        End Try
    End Sub

    Private Sub TXT_Z_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Elwall.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Wall elevation is checked against the copied bounds MyYminW to MyYmaxW, inclusive, only
    ''' while the box is enabled.
    ''' </summary>
    Private Sub TXT_Z_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Elwall.Validating
        Try
            ValidateNumber(sender)
            Dim MyVal As Double = CDbl(sender.Text)
            If Me.TXT_Elwall.Enabled = True Then
                If MyVal < MyYminW Or MyVal > MyYmaxW Then
                    Throw New Exception("Zmust be between " & Math.Round(MyYminW, 2) & " & " & Math.Round(MyYmaxW, 2))
                End If
            End If
        Catch exp As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, exp.Message)
        End Try
    End Sub

    Private Sub TXT_Zb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Elbench.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    ''' <summary>
    ''' Bench elevation uses the section Bottom/Top bounds directly, inclusive, and only while the
    ''' box is enabled.
    ''' </summary>
    Private Sub TXT_Zb_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Elbench.Validating
        Try
            ValidateNumber(sender)
            Dim MyVal As Double = CDbl(sender.Text)
            If TXT_Elbench.Enabled = True Then
                If MyVal < MyYmin Or MyVal > myYmax Then
                    Throw New Exception("Zmust be between " & Math.Round(MyYmin, 2) & " & " & Math.Round(myYmax, 2))
                End If
            End If
        Catch exp As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, exp.Message)
        End Try
    End Sub

    Private Sub TXT_A_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Angle.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_A_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Angle.Validating
        Try
            ValidateNumber(sender)
            Dim MyVal As Double = CDbl(sender.Text)
            If TXT_Angle.Enabled = True Then
                ' Accepted angles are -60 to 60 degrees inclusive, and the check runs only while
                ' the box is enabled.
                If MyVal < -60 Or MyVal > 60 Then
                    Throw New Exception(" Angle must be between " & Math.Round(MyYmin, 2) & " & " & Math.Round(myYmax, 2) & " deg")
                End If
            End If
        Catch exp As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, exp.Message)
        End Try
    End Sub

    Private Sub TXT_Pr1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Pr1.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Pr1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr1.Validating
        Try
            ValidatePositiveNumber(sender)
            ' CInt rounds the text and the rounded value is written back, so "2.6" becomes 3
            ' before the range check.
            Dim MyVal As Integer = CInt(sender.Text)
            sender.Text = MyVal
            Dim My2 As Integer = CInt(Me.TXT_Pr2.Text)
            ' The upper limit is the smaller of the To box and the last stage index. Example: To =
            ' 2 with 5 stages allows up to 2.
            My2 = Math.Min(My2, DesignSections(nSectionCur).Stages.Count - 1)
            Dim My1 As Integer = 0
            If MyVal < My1 Or MyVal > My2 Then
                Throw New Exception("Enter a stage between " & My1 & " and " & My2)
            End If
        Catch exp As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, exp.Message)
        End Try
    End Sub
    Private Sub TXT_Pr2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Pr2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_Pr2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Pr2.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim MyVal As Integer = CInt(sender.Text)
            sender.Text = MyVal
            ' The upper limit here is Nstages, and the lower limit is the From box clamped to at
            ' least 0. If the From box is not numeric, its CInt throws and the error appears on
            ' this box.
            Dim My2 As Integer = DesignSections(nSectionCur).Nstages
            Dim My1 As Integer = CInt(Me.TXT_Pr1.Text)
            My1 = Math.Max(0, My1)
            If MyVal < My1 Or MyVal > My2 Then
                Throw New Exception("Enter a stage between " & My1 & " and " & My2)
            End If
        Catch exp As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, exp.Message)
        End Try
    End Sub
    Private Sub TXT_XkeepBack_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        ErrorProvider1.SetError(sender, "")
    End Sub
    Private Sub TXT_XkeepBack_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ValidatePositiveNumber(sender)
            Dim MyVal As Double = CDbl(sender.Text)
            If TXT_Offset.Enabled = True Then

            End If
        Catch exp As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' After H changes, the slope V/H is checked; past ±70 degrees, V becomes sign × tan 70° ≈
    ''' 2.747, while H keeps its value.
    ''' </summary>
    Private Sub TXT_H_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_H.Validated
        ErrorProvider1.SetError(sender, "")
        Dim myV, myH As Double
        Dim alpha As Double
        myV = CDbl(TXT_V.Text)
        myH = CDbl(TXT_H.Text)
        ' Angle in degrees, e.g. V = 10, H = 1 gives atan(10) ≈ 84.3°, which exceeds 70.
        alpha = Math.Atan(myV / myH) * 180 / Math.PI
        If alpha > 70 Or alpha < -70 Then
            myV = alpha / Math.Abs(alpha) * Math.Tan(70 * Math.PI / 180)
            TXT_V.Text = myV
        End If
    End Sub
    ''' <summary>
    ''' H must be between 1 and 10 inclusive while enabled, so zero is rejected before any V/H
    ''' division in the Validated handlers.
    ''' </summary>
    Private Sub TXT_H_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_H.Validating
        Dim MyVal As Double
        Dim Angmin As Double = 1
        Dim Angmax As Double = 10

        Try
            ValidatePositiveNumber(sender)
            MyVal = sender.Text
            If TXT_H.Enabled = True Then

                If MyVal < Angmin Or MyVal > Angmax Then
                    Throw New Exception("H must be between " & Math.Round(Angmin, 2) & " & " & Math.Round(Angmax, 2))
                End If
            End If
        Catch exp As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, exp.Message)
        End Try
    End Sub

    Private Sub TXT_V_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_V.Validated
        ErrorProvider1.SetError(sender, "")
        Dim myV, myH As Double
        Dim alpha As Double
        myV = CDbl(TXT_V.Text)
        myH = CDbl(TXT_H.Text)
        ' Example: V = -10, H = 1 gives about -84.3°, so V becomes -2.747 and H becomes 1, which
        ' is exactly -70°.
        alpha = Math.Atan(myV / myH) * 180 / Math.PI
        If alpha > 70 Or alpha < -70 Then
            myV = alpha / Math.Abs(alpha) * Math.Tan(70 * Math.PI / 180)
            ' H is reset to 1 and V is set to the clamped value.
            TXT_H.Text = 1
            TXT_V.Text = myV
        End If
    End Sub
    ''' <summary>
    ''' V may be negative, from -10 to 10; an empty box becomes 0.
    ''' </summary>
    Private Sub TXT_V_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_V.Validating
        Dim MyVal As Double
        Dim Angmin As Double = -10
        Dim Angmax As Double = 10

        Try
            ValidateNumber(sender)
            MyVal = sender.Text
            If TXT_V.Enabled = True Then

                If MyVal < Angmin Or MyVal > Angmax Then
                    Throw New Exception("V must be between " & Math.Round(Angmin, 2) & " & " & Math.Round(Angmax, 2))
                End If
            End If
        Catch exp As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, exp.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The stage range comes from whichever range button is checked; if none is, jp1 and jp2 stay 0
    ''' and only stage 0 is rewritten.
    ''' </summary>
    Public Sub GetBenchVals(ByVal MyN As Integer, ByVal IsLeft As Boolean, ByRef nW As Integer)
        Dim jp1, jp2 As Integer
        If RB_PrestALL.Checked = True Then
            jp1 = 0
            jp2 = DesignSections(nSectionCur).Stages.Count - 1
        End If
        If RB_PrestFromTo.Checked = True Then
            jp1 = CInt(TXT_Pr1.Text)
            jp2 = CInt(TXT_Pr2.Text)
        End If
        If RB_PrestThisStage.Checked = True Then
            jp1 = MyN
            jp2 = MyN
        End If
        Dim Elwall, Elbench, MyOffset As Double
        Dim L As Double
        Dim SideX As Double
        Dim MyAlpha As Double
        Dim jp As Integer
        Elwall = CDbl(TXT_Elwall.Text)
        Elbench = CDbl(TXT_Elbench.Text)
        MyOffset = CDbl(TXT_Offset.Text)
        ' MyAlpha is in radians, from the angle box or from atan(V/H); with neither option checked
        ' it stays 0 and every profile is flat at Elwall.
        If RB_UseAngle.Checked = True Then
            MyAlpha = CDbl(TXT_Angle.Text) * Math.PI / 180
        End If
        If RB_UseVH.Checked = True Then
            Dim myh As Double
            myh = CDbl(TXT_H.Text)
            MyAlpha = Math.Atan(CDbl(TXT_V.Text) / myh)
        End If

        For jp = jp1 To jp2
            ' ReDim without Preserve discards the old points, so the first X is saved before the
            ' array is resized.
            SideX = DesignSections(nSectionCur).Stages(jp).SurfaceL(0).X

            ' Two points, each raised by tan(alpha) times its distance from the first pile
            ' support. With SideX -20, support 0, Right 30, 10° and Elwall 100: Y0 = 96.47, Y1 =
            ' 105.29.
            If RB_Slope_NoBench.Checked = True Then
                ReDim DesignSections(nSectionCur).Stages(jp).SurfaceL(1)
                DesignSections(nSectionCur).Stages(jp).SurfaceL(0).X = SideX
                DesignSections(nSectionCur).Stages(jp).SurfaceL(1).X = DesignSections(nSectionCur).ProjectInfo.Right
                ' This distance is signed, so a point left of the support drops below Elwall; the
                ' right point uses the absolute distance.
                L = DesignSections(nSectionCur).Stages(jp).SurfaceL(0).X - DesignSections(nSectionCur).PileSupports(0).X
                DesignSections(nSectionCur).Stages(jp).SurfaceL(0).Y = Elwall + Math.Tan(MyAlpha) * L
                L = Math.Abs(DesignSections(nSectionCur).Stages(jp).SurfaceL(1).X - DesignSections(nSectionCur).PileSupports(0).X)
                DesignSections(nSectionCur).Stages(jp).SurfaceL(1).Y = Elwall + Math.Tan(MyAlpha) * L
            End If
            ' Three points: a sloped start at SideX, then a flat strip at Elwall from Right−Offset
            ' to Right. With Right 30, offset 5, SideX -20 and 10°: L = 45 and Y0 = 107.93.
            If RB_Slope_Bench.Checked = True Then
                ReDim DesignSections(nSectionCur).Stages(jp).SurfaceL(2)

                DesignSections(nSectionCur).Stages(jp).SurfaceL(0).X = SideX
                DesignSections(nSectionCur).Stages(jp).SurfaceL(2).Y = Elwall
                DesignSections(nSectionCur).Stages(jp).SurfaceL(2).X = DesignSections(nSectionCur).ProjectInfo.Right
                DesignSections(nSectionCur).Stages(jp).SurfaceL(1).Y = Elwall
                DesignSections(nSectionCur).Stages(jp).SurfaceL(1).X = DesignSections(nSectionCur).ProjectInfo.Right - MyOffset
                L = Math.Abs(DesignSections(nSectionCur).Stages(jp).SurfaceL(1).X - DesignSections(nSectionCur).Stages(jp).SurfaceL(0).X)
                DesignSections(nSectionCur).Stages(jp).SurfaceL(0).Y = Elwall + Math.Tan(MyAlpha) * L
            End If
            ' Four points: flat at Elwall from Right−Offset to Right, a face rising over
            ' horizontal run L to the bench level, then flat at Elbench back to MyInfo.Left.
            If RB_Bench.Checked = True Then
                ReDim DesignSections(nSectionCur).Stages(jp).SurfaceL(3)
                DesignSections(nSectionCur).Stages(jp).SurfaceL(3).Y = Elwall
                DesignSections(nSectionCur).Stages(jp).SurfaceL(3).X = DesignSections(nSectionCur).ProjectInfo.Right
                DesignSections(nSectionCur).Stages(jp).SurfaceL(2).Y = Elwall
                ' Run of the face: |Elwall−Elbench| / |tan alpha|. Elwall 100, Elbench 102 and 10°
                ' give 11.34, so with Right 30 and offset 5, p1.X = 13.66.
                L = Math.Abs(Math.Abs(Elwall - Elbench) / Math.Abs(Math.Tan(MyAlpha)))
                DesignSections(nSectionCur).Stages(jp).SurfaceL(2).X = DesignSections(nSectionCur).ProjectInfo.Right - MyOffset
                DesignSections(nSectionCur).Stages(jp).SurfaceL(1).X = DesignSections(nSectionCur).Stages(jp).SurfaceL(2).X - L
                DesignSections(nSectionCur).Stages(jp).SurfaceL(1).Y = Elbench
                DesignSections(nSectionCur).Stages(jp).SurfaceL(0).X = SideX
                ' If the face would start at or left of MyInfo.Left, the bench cannot fit, and a
                ' three-point slope from MyInfo.Left is written instead. A zero angle makes L
                ' infinite or NaN, and that also takes this branch.
                If DesignSections(nSectionCur).Stages(jp).SurfaceL(1).X > DesignSections(nSectionCur).MyInfo.Left Then
                    DesignSections(nSectionCur).Stages(jp).SurfaceL(0).Y = Elbench
                    DesignSections(nSectionCur).Stages(jp).SurfaceL(0).X = DesignSections(nSectionCur).MyInfo.Left
                Else
                    ReDim DesignSections(nSectionCur).Stages(jp).SurfaceL(2)
                    DesignSections(nSectionCur).Stages(jp).SurfaceL(0).X = DesignSections(nSectionCur).MyInfo.Left
                    DesignSections(nSectionCur).Stages(jp).SurfaceL(2).Y = Elwall
                    DesignSections(nSectionCur).Stages(jp).SurfaceL(2).X = DesignSections(nSectionCur).ProjectInfo.Right
                    DesignSections(nSectionCur).Stages(jp).SurfaceL(1).Y = Elwall
                    DesignSections(nSectionCur).Stages(jp).SurfaceL(1).X = DesignSections(nSectionCur).ProjectInfo.Right - MyOffset
                    L = Math.Abs(DesignSections(nSectionCur).Stages(jp).SurfaceL(1).X - DesignSections(nSectionCur).Stages(jp).SurfaceL(0).X)
                    DesignSections(nSectionCur).Stages(jp).SurfaceL(0).Y = Elwall + Math.Tan(MyAlpha) * L
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Handles both CheckedChanged and Click; the Checked test ignores the event raised on the
    ''' button being unchecked.
    ''' </summary>
    Private Sub RB_Slope_NoBench_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Slope_NoBench.CheckedChanged, RB_Slope_NoBench.Click
        If sender.Checked = True Then
            MyTyp = 0
            Update_MyPic(MySideL, MyTyp)
        End If
    End Sub
    Private Sub RB_Slope_Bench_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Slope_Bench.CheckedChanged, RB_Slope_Bench.Click
        If sender.Checked = True Then
            MyTyp = 1
            Update_MyPic(MySideL, MyTyp)
        End If
    End Sub
    Private Sub RB_Bench_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Bench.CheckedChanged, RB_Bench.Click
        If sender.Checked = True Then
            MyTyp = 2
            Update_MyPic(MySideL, MyTyp)
        End If
    End Sub
    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        ' If the global flag or the current stage's flag shows results exist, the user must
        ' confirm; choosing Cancel still closes the form, but getvals stays False and nothing is
        ' written.
        If IsCalculated Or DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).IsCalculated Then
            Dim PP2 As Integer = 0
            PP2 = MsgBox("THIS ACTION WILL RESET THE CALCULATION RESULTS" & vbCrLf & _
                   "Do you want to proceed?", _
                   MsgBoxStyle.OkCancel, _
                   "DEEP WARNING: CALCULATIONS WILL BE RESET")
            If PP2 = MsgBoxResult.Ok Then
                getvals = True
            End If
        Else
            getvals = True
        End If

        ' Hiding ends the modal ShowDialog in the constructor; the form is not closed here.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        getvals = False
        Me.Hide()
    End Sub

    Private Sub InitFormLocale()

        ' The module name is written out so the call reaches the shared routine rather than this
        ' same-named method.
        MOD_Localization.InitFormLocale(Me)

    End Sub

End Class
