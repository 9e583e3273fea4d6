' A modal dialog for choosing a DR value from 0 to 100 and a non-negative DFR value. The user can
' type them or click one of two piecewise-linear correlation curves plotted against DR. The value
' constructor builds the curves, fills both text boxes and then blocks in ShowDialog. Once Accept
' or Exit hides the form, the caller reads DR, DFR and Result. The other constructor never shows
' the dialog; it only initializes the form and passes it with the XML node to AddControlFormToXml.
Imports correlationControl
Imports ZedGraph

Public Class ESTform_FpeakFromDR_Bolton

    ' This is a public method, used for recording form fields in XmlDocument (XmlElement) for future user-changes
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()

        Call AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' Current pair. Curve clicks, the Validated handlers and Accept all overwrite these, so they
    ''' can change even when the dialog is cancelled.
    ''' </summary>
    Public DFR, DR As Double
    ''' <summary>
    ''' Set only after the dialog closes, and only if Accept parsed both text boxes. It stays False
    ''' on Exit or a parse failure.
    ''' </summary>
    Public Result As Boolean
    Private GetValsB As Boolean

    Public Sub New(ByVal MyDR As Double, ByVal MyDFR As Double)

        ' This call is required by the designer.
        InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call.
        Try
            Call UpdateSelector(GeneralInfo.UnitSystem)
        Catch ex As Exception
        End Try

        ' A negative DFR is clamped to 0 (for example, -2 becomes 0), matching the rule in
        ' TXT_Validating. DR is not clamped here.
        MyDFR = Math.Max(MyDFR, 0)
        Try
            DFR = MyDFR
            DR = MyDR
        Catch ex As Exception
            DFR = 0
            DR = 0
        End Try
        Call UpdateForm(DR, DFR)
        ' Blocks until a handler hides the form, so the Result check below runs only after the
        ' user is done.
        Me.ShowDialog()

        If GetValsB Then
            Result = True
        End If

    End Sub
    Private Sub UpdateForm(ByVal MyDR As Double, ByVal MyDFR As Double)
        ' Rounded to 3 decimals; for example, 1.98816 is shown as 1.988.
        Me.TXT_DR.Text = Math.Round(MyDR, 3)
        Me.TXT_DFR.Text = Math.Round(MyDFR, 3)
    End Sub
    Private Sub UpdateSelector(ByVal MyU As Integer)
        Try
            ' Arrays sized NofP hold 101 points, x = 0 to 100 in steps of 1.
            Dim NofP As Integer = 100
            Dim DrValues(NofP) As Double
            Dim FR(NofP) As Double
            Dim Fcv(NofP) As Double
            Dim i As Integer
            For i = 0 To NofP
                DrValues(i) = i
                ' The x = 6 sample is moved to 6.2 so both curve pieces meet exactly at the
                ' plane-strain breakpoint, where FR is 0.
                If DrValues(i) = 6 Then
                    DrValues(i) = 6.2
                End If
                If DrValues(i) <= 6.2 Then
                    FR(i) = 0
                ElseIf DrValues(i) > 6.2 And DrValues(i) <= 40 Then
                    ' FR rises linearly from 0 at DR 6.2 to 4 at DR 40, then to 16 at DR 100. For
                    ' example, DR 23 gives 4*16.8/33.8 ≈ 1.988, and DR 70 gives 4+12*30/60 = 10.
                    FR(i) = 4 * (DrValues(i) - 6.2) / 33.8
                Else
                    FR(i) = 4 + 12 * (DrValues(i) - 40) / 60
                End If
                If i <= 20 Then
                    Fcv(i) = 0
                Else
                    ' Zero up to index 20, then linear to 10 at 100; for example, DR 60 gives
                    ' 10*40/80 = 5.
                    Fcv(i) = 10 * (DrValues(i) - 20) / 80
                End If

            Next
            Dim LEGNAME As String

            LEGNAME = "Plane-strain"
            CorrelationValuePicker1.addCurve(New GraphCurve(LEGNAME, Color.Red, DrValues, FR))

            LEGNAME = "Triaxial"
            CorrelationValuePicker1.addCurve(New GraphCurve(LEGNAME, Color.OrangeRed, DrValues, Fcv))

            CorrelationValuePicker1.SymbolSize = 5

            CorrelationValuePicker1.Invalidate()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected point, rounded to 3 decimals, into DR and DFR and refreshes the boxes.
    ''' It does not set GetValsB; only Accept does.
    ''' </summary>
    Private Sub CorrelationValuePicker1_OnSelectPoint(sender As Object, e As EventArgs, p As PointD)
        Me.DR = (Math.Round(Me.CorrelationValuePicker1.SelectedXValue, 3))
        Me.DFR = (Math.Round(Me.CorrelationValuePicker1.SelectedYValue, 3))
        Try
            UpdateForm(DR, DFR)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CorrelationValuePicker1_Click(sender As Object, e As EventArgs) Handles CorrelationValuePicker1.DoubleClick
        Try
            Dim x = CorrelationValuePicker1.SelectedXValue
            Dim y = CorrelationValuePicker1.SelectedYValue
            ' Shows the raw, unrounded coordinates.
            MessageBox.Show(x & " - " & y, "Selected Point")
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CorrelationValuePicker1_Click_1(sender As Object, e As EventArgs) Handles CorrelationValuePicker1.Click
        Me.DR = (Math.Round(Me.CorrelationValuePicker1.SelectedXValue, 3))
        Me.DFR = (Math.Round(Me.CorrelationValuePicker1.SelectedYValue, 3))
        Try
            UpdateForm(DR, DFR)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BTN_Accept_Click(sender As Object, e As EventArgs) Handles BTN_Accept.Click
        Try
            ' Re-parses both boxes so typed edits count. If the DR parse fails, DFR is already
            ' updated but GetValsB stays False.
            DFR = CDbl(Me.TXT_DFR.Text)
            DR = CDbl(Me.TXT_DR.Text)
            GetValsB = True
        Catch ex As Exception
        End Try
        Me.Hide()
    End Sub

    Private Sub BTN_EXIT_Click(sender As Object, e As EventArgs) Handles BTN_EXIT.Click
        ' Hides without setting GetValsB, so Result stays False.
        Me.Hide()
    End Sub

    Private Sub TXT_DR_Validated(sender As Object, e As EventArgs) Handles TXT_DR.Validated
        ' Validated runs only if Validating did not cancel, so the earlier error can be cleared
        ' and the value stored.
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Try
            DR = CDbl(s)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_qS_Validated(sender As Object, e As EventArgs) Handles TXT_DFR.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Try
            DFR = CDbl(s)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_DFR.Validating
        Try
            ValidateNumber(sender)
            If CDbl(sender.text) < 0 Then
                Throw New Exception("Value must be 0 or greater.")
            End If
        Catch ex As Exception
            ' Cancelling keeps focus in the box until a number of 0 or greater is entered.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_PAR_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_DR.Validating
        Try
            ValidateNumber(sender)
            ' Implicit string-to-Double conversion; non-numeric text throws and is reported
            ' through ErrorProvider1.
            Dim A As Double = sender.text
            If A < 0 Then
                Throw New Exception("Value must be 0 or greater.")
            End If
            ' The upper limit of 100 matches the x-range of the plotted curves.
            If A > 100 Then
                Throw New Exception("Value must be 100 or smaller.")
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub
End Class
