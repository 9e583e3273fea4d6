' Modal dialog that lets the user pick a PI index (0 to 100) and an FRcv value, either by typing
' into two text boxes or by clicking on three quadratic correlation curves drawn in
' CorrelationValuePicker1. The value constructor builds the curves, fills the boxes, then blocks
' in ShowDialog until Accept or Exit hides the form. Clicks and the Validated handlers write
' straight into the public FRcv and PIindex fields, while Accept re-parses both boxes and sets the
' private flag that becomes Result. Callers should read the fields only when Result is True, since
' Exit leaves any clicked or typed values in place.
Imports HelixPile.ModMain
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Localization

Public Class ESTform_FRcv_from_PI

    Public FRcv As Double
    Public PIindex As Double
    ''' <summary>
    ''' Stays False unless Accept parsed both boxes before the dialog closed.
    ''' </summary>
    Public Result As Boolean

    'from InputBox
    Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        InitializeComponent()
        ' This constructor neither builds the curves nor shows the dialog; it only prepares the
        ' controls and passes the form to AddControlFormToXml.
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)

    End Sub

    ''' <summary>
    ''' Set only in BTN_Accept_Click and read once after ShowDialog returns.
    ''' </summary>
    Private GetValsB As Boolean
    Sub New(ByVal MyPIindex As Double, ByVal MyFRcv As Double)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        'update form
        Try
            UpdateSelector(GeneralInfo.UnitSystem)
        Catch ex As Exception
        End Try

        'check input
        MyFRcv = Math.Max(MyFRcv, 0)

        'init form
        Try
            FRcv = MyFRcv

            PIindex = MyPIindex
        Catch ex As Exception
            FRcv = 0
            PIindex = 0
        End Try

        'update form
        UpdateForm(PIindex, FRcv)

        'show dialog window and check result
        Me.ShowDialog()
        ' ShowDialog returns when either button hides the form, so this flag is the only thing
        ' that tells Accept from Exit.
        If GetValsB Then
            Result = True
        End If

    End Sub

    Private Sub UpdateForm(ByVal MyPIindex As Double, ByVal MyFRcv As Double)

        ' Rounded to three places and converted to text implicitly, e.g. 27.12345 shows as 27.123.
        TXT_PI.Text = Math.Round(MyPIindex, 3)
        TXT_FRcv.Text = Math.Round(MyFRcv, 3)

    End Sub

    Private Sub UpdateSelector(ByVal MyU As Integer)

        Try

            ' Arrays declared with upper bound ncrv hold 101 points, x = 0 to 100.
            Dim ncrv As Integer = 100

            'define data
            Dim x(ncrv) As Double
            Dim fr1(ncrv) As Double                     'friction angle 1
            Dim fr2(ncrv) As Double                     'friction angle 2
            Dim fra(ncrv) As Double                     'average friction angle
            For i = 0 To ncrv
                x(i) = i
                ' Worked values: at x = 0 the curves give 33.572028 and 38.565035, averaging
                ' 36.0685315; at x = 100 they give 18.483328 and 23.523935.
                fr1(i) = 0.001224 * x(i) ^ 2 - 0.273287 * x(i) + 33.572028
                fr2(i) = 0.001265 * x(i) ^ 2 - 0.276911 * x(i) + 38.565035
                fra(i) = (fr1(i) + fr2(i)) / 2
            Next
            'add curves to the dictionary
            Dim MyStr As String = "Min Percentile"
            CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyStr, Color.Red, x, fr1))

            MyStr = "Max Percentile"
            CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyStr, Color.Orange, x, fr2))

            MyStr = "Average"
            CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyStr, Color.Blue, x, fra))

            CorrelationValuePicker1.SymbolSize = 5

            ' Any exception in this block is swallowed, so the dialog still opens with whatever
            ' curves were added before it.
            CorrelationValuePicker1.Invalidate()

        Catch ex As Exception
        End Try

    End Sub

    Private Sub CorrelationValuePicker1_OnSelectPoint(ByVal sender As Object, ByVal e As System.EventArgs, ByVal p As ZedGraph.PointD)

        ' Rounded to two places here, so the three-place rounding in UpdateForm leaves the value
        ' unchanged.
        PIindex = Math.Round(CorrelationValuePicker1.SelectedXValue, 2)
        FRcv = Math.Round(CorrelationValuePicker1.SelectedYValue, 2)

        Try
            UpdateForm(PIindex, FRcv)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CorrelationValuePicker1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CorrelationValuePicker1.DoubleClick
        Try
            ' Double-click only reports the raw, unrounded selection and does not change the
            ' fields.
            Dim xx As Double = CorrelationValuePicker1.SelectedXValue
            Dim yy As Double = CorrelationValuePicker1.SelectedYValue
            MessageBox.Show(xx & " - " & yy, "Selected Point")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CorrelationValuePicker1_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles CorrelationValuePicker1.Click

        ' Same update as the OnSelectPoint handler, driven by a single click.
        PIindex = Math.Round(CorrelationValuePicker1.SelectedXValue, 2)
        FRcv = Math.Round(CorrelationValuePicker1.SelectedYValue, 2)

        Try
            UpdateForm(PIindex, FRcv)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BTN_Accept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Accept.Click
        Try
            ' Both boxes are parsed before either field is written, so a bad entry leaves FRcv and
            ' PIindex unchanged and the dialog open.
            Dim MyFR As Double = CDbl(TXT_FRcv.Text)
            Dim MyPI As Double = CDbl(TXT_PI.Text)
            FRcv = MyFR
            PIindex = MyPI
            GetValsB = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Invalid Value", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Hides without setting GetValsB, so Result stays False.
    ''' </summary>
    Private Sub BTN_EXIT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_EXIT.Click
        'exit from the form
        Me.Hide()
    End Sub

    Private Sub TXT_PIindex_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_PI.Validated
        Dim MyStr As String
        ErrorProvider1.SetError(CType(sender, Control), "")
        ' Validated runs only when Validating was not cancelled, so the text has already passed
        ' the range checks; a failed implicit conversion keeps the previous PIindex.
        MyStr = sender.text
        Try
            PIindex = MyStr
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TXT_qS_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_FRcv.Validated
        Dim MyStr As String
        ErrorProvider1.SetError(CType(sender, Control), "")
        ' Same pattern as the PI box, writing FRcv instead.
        MyStr = sender.text
        Try
            FRcv = MyStr
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TXT_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_FRcv.Validating
        Try
            ValidateNumber(sender)
            ' FRcv has only a lower bound, matching the clamp in the value constructor.
            If CDbl(sender.text) < 0 Then
                Throw New Exception("Value must be 0 or greater.")
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(CType(sender, Control), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This runs on TXT_PI, so PIindex must lie in 0 to 100. A failure
    ''' keeps focus in the box and shows the message beside it.
    ''' </summary>
    Private Sub TXT_PAR_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_PI.Validating
        Try
            ValidateNumber(sender)
            Dim myval As Double = sender.text
            If myval < 0 Then
                Throw New Exception("Value must be 0 or greater.")
            End If
            ' This upper limit matches the 0 to 100 span of x used for the curves.
            If myval > 100 Then
                Throw New Exception("Value must be 100 or smaller.")
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(CType(sender, Control), ex.Message)
        End Try
    End Sub

#Region "Closing functions..."

    Private Sub InitFormLocale()
        ' Qualified with the module name so the call reaches the module's localization routine
        ' instead of recursing into this wrapper.
        MOD_Localization.InitFormLocale(Me)
    End Sub

#End Region


End Class
