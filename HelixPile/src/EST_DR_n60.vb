''' <summary>
''' A modal dialog that lets the user choose an N60 value and a DR value, either by clicking a point
''' on the curves drawn in CorrelationValuePicker1 or by typing into two text boxes. The value
''' constructor seeds the fields and boxes, plots the curves and then blocks in ShowDialog. Clicks
''' on the chart overwrite N60 and DR with the rounded selected point and refresh the boxes. The
''' Validating handlers keep focus in a box holding a negative value, or a DR above 100. Accept
''' parses both boxes and sets GetValsB, which the constructor turns into Result = True once the
''' dialog is hidden. The XmlDocument constructor only builds and localizes the form and registers
''' its controls in the given node, without plotting or showing it.
''' </summary>
Public Class EST_DR_n60
    Public DR As Double
    Public N60 As Double
    Public Result As Boolean
    ''' <summary>
    ''' Set to True only by Accept, and only when both boxes parse, and read by the constructor
    ''' after ShowDialog returns.
    ''' </summary>
    Private GetValsB As Boolean

#Region "Form"
    ''' <summary>
    ''' Builds and translates the form and adds its controls to node in xDoc; it neither plots
    ''' curves nor shows the dialog, so Result stays False.
    ''' </summary>
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub
    Public Sub New(ByVal MyN60 As Double, ByVal MyDR As Double)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        'Traducir el formulario
        InitFormLocale()
        ' Any failure while plotting is swallowed, so the dialog still opens, just without curves.
        Try
            UpdateSelector(MOD_3D_Project.GeneralInfo().UnitSystem, MyN60)
        Catch ex As Exception

        End Try
        TXT_n60.Text = MyN60
        Try
            Me.DR = MyDR
            Me.N60 = MyN60
        Catch ex As Exception
            Me.DR = 0
            Me.N60 = 0
        End Try
        UpdateForm(MyN60, Me.DR)
        ' Blocks until Accept or Exit hides the form; hiding a modal form ends ShowDialog, so
        ' execution resumes on the next line.
        Me.ShowDialog()
        ' Exit, the window's close box or an Accept whose text fails to parse all leave Result
        ' False, though N60 and DR may already hold values from clicks or typing.
        If Me.GetValsB Then Result = True : Exit Sub

    End Sub
    ''' <summary>
    ''' Rounds to 3 decimals for display, e.g. 12.34567 shows as 12.346; the Double is turned into
    ''' text with the current culture.
    ''' </summary>
    Private Sub UpdateForm(ByVal MyN As Double, ByVal DR As Double)
        TXT_n60.Text = Math.Round(MyN, 3)
        TXT_DR.Text = Math.Round(DR, 3)

    End Sub
    Private Sub UpdateSelector(ByVal MyU As Integer, ByVal MyNSPT As Double)
        Try
            Dim MyString As String
            Dim Mycolor As System.Drawing.Color
            ' Each x array pairs index by index with the y array of the same number, so both must
            ' keep the same length (37, 34, 37, 20 and 25 points). The y values are given as
            ' fractions. Curves 2 to 4 level off at 1. The x4 spacing widens to 10 after 35.
            Dim x1() As Double = {0, 2.5, 5, 7.5, 10, 12.5, 15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 37.5, 40, 42.5, 45, 47.5, 50, 52.5, 55, 57.5, 60, 62.5, 65, 67.5, 70, 72.5, 75, 77.5, 80, 82.5, 85, 87.5, 90}
            Dim y1() As Double = {0, 0.16221752, 0.229410217, 0.280968986, 0.32443504, 0.362729401, 0.397350151, 0.429187216, 0.458820433, 0.486652559, 0.512976839, 0.538014648, 0.561937972, 0.584883585, 0.606962381, 0.628265753, 0.648870079, 0.668839968, 0.68823065, 0.707089776, 0.725458803, 0.743374063, 0.760867611, 0.777967895, 0.794700302, 0.811087599, 0.827150299, 0.842906958, 0.858374431, 0.873568079, 0.888501948, 0.903188926, 0.917640866, 0.931868705, 0.945882554, 0.959691789, 0.973305119}
            Dim x2() As Double = {0, 2.5, 5, 7.5, 10, 12.5, 15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 37.5, 40, 42.5, 45, 47.5, 50, 52.5, 55, 57.5, 60, 62.5, 65, 67.5, 70, 72.5, 75, 77.5, 80, 82.5}
            Dim y2() As Double = {0, 0.189409526, 0.26786552, 0.328066922, 0.378819051, 0.423532575, 0.46395669, 0.5011305, 0.53573104, 0.568228577, 0.598965511, 0.628200328, 0.656133843, 0.682925756, 0.70870555, 0.733579938, 0.757638102, 0.78095548, 0.803596559, 0.825616981, 0.847065149, 0.867983488, 0.888409424, 0.908376173, 0.92791338, 0.947047628, 0.965802867, 0.984200765, 1, 1, 1, 1, 1, 1}
            Dim x3() As Double = {0, 2.5, 5, 7.5, 10, 12.5, 15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 37.5, 40, 42.5, 45, 47.5, 50, 52.5, 55, 57.5, 60, 62.5, 65, 67.5, 70, 72.5, 75, 77.5, 80, 82.5, 85, 87.5, 90}
            Dim y3() As Double = {0, 0.231560675, 0.327476247, 0.401074854, 0.46312135, 0.51778541, 0.567205498, 0.612651959, 0.654952494, 0.694682025, 0.732259149, 0.767999875, 0.802149708, 0.834903887, 0.86642071, 0.896830638, 0.9262427, 0.954749121, 0.982428741, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1}
            Dim x4() As Double = {0, 2.5, 5, 7.5, 10, 12.5, 15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 40, 50, 60, 70, 80}
            Dim y4() As Double = {0, 0.292397229, 0.413512128, 0.506446857, 0.584794459, 0.653820082, 0.716224014, 0.773610353, 0.827024255, 0.877191688, 0.924641227, 0.9697719, 1, 1, 1, 1, 1, 1, 1, 1}
            Dim x5() As Double = {0, 2.5, 5, 7.5, 10, 12.5, 15, 17.5, 20, 22.5, 25, 27.5, 30, 32.5, 35, 37.5, 40, 42.5, 45, 47.5, 50, 52.5, 55, 57.5, 60}
            Dim y5() As Double = {0.2, 0.25, 0.3, 0.35, 0.4, 0.45, 0.5, 0.55, 0.6, 0.625, 0.65, 0.675, 0.7, 0.725, 0.75, 0.775, 0.8, 0.825, 0.85, 0.875, 0.9, 0.925, 0.95, 0.975, 1}
            ' Scales every y to a percentage so the plot matches the 0 to 100 range enforced on
            ' TXT_DR, e.g. 0.32443504 at x = 10 becomes 32.443504.
            For i = 0 To y1.GetUpperBound(0)
                y1(i) *= 100
            Next
            For i = 0 To y2.GetUpperBound(0)
                y2(i) *= 100
            Next
            For i = 0 To y3.GetUpperBound(0)
                y3(i) *= 100
            Next
            For i = 0 To y4.GetUpperBound(0)
                y4(i) *= 100
            Next
            For i = 0 To y5.GetUpperBound(0)
                y5(i) *= 100
            Next
            MyString = "Gravel" + "\n" + "(emax-emin=0.25)"
            Mycolor = Drawing.Color.DarkGray
            ' Curves are added in this order, and each carries its own label, colour and point
            ' set.
            CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyString, Mycolor, x1, y1))
            MyString = "Gravelly sand" + "\n" + "(emax-emin=0.3)"
            Mycolor = Drawing.Color.OrangeRed
            CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyString, Mycolor, x2, y2))
            MyString = "Clean sand" + "\n" + "(emax-emin=0.38)"
            Mycolor = Drawing.Color.Orange
            CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyString, Mycolor, x3, y3))
            MyString = "Silty sand" + "\n" + "(emax-emin=0.5)"
            Mycolor = Drawing.Color.Blue
            CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyString, Mycolor, x4, y4))
            MyString = "Linear approx." + "\n" + "(sands)"
            Mycolor = Drawing.Color.Black
            CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyString, Mycolor, x5, y5))
            CorrelationValuePicker1.SymbolSize = 5
            CorrelationValuePicker1.Invalidate()

        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Does the same as the Click handler: the X of the selected point becomes N60 and the Y
    ''' becomes DR, both rounded to 3 decimals, then the boxes are refreshed.
    ''' </summary>
    Private Sub CorrelationValuePicker1_OnSelectPoint(ByVal sender As Object, ByVal e As System.EventArgs, ByVal p As ZedGraph.PointD)
        N60 = Math.Round(CorrelationValuePicker1.SelectedXValue, 3)
        DR = Math.Round(CorrelationValuePicker1.SelectedYValue, 3)
        Try
            Call UpdateForm(N60, DR)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only reports the selected coordinates and changes no field. The Click raised before a
    ''' double-click has already stored the point.
    ''' </summary>
    Private Sub CorrelationValuePicker1_Click(sender As Object, e As EventArgs) Handles CorrelationValuePicker1.DoubleClick
        Try
            Dim xx As Double = CorrelationValuePicker1.SelectedXValue
            Dim yy As Double = CorrelationValuePicker1.SelectedYValue
            MessageBox.Show(xx & " - " & yy, "Selected Point")
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' A selected point of (10.12345, 32.44351) is stored as N60 = 10.123 and DR = 32.444 and shown
    ''' in both boxes.
    ''' </summary>
    Private Sub CorrelationValuePicker1_Click_1(sender As Object, e As EventArgs) Handles CorrelationValuePicker1.Click
        Me.N60 = Math.Round(Me.CorrelationValuePicker1.SelectedXValue, 3)
        Me.DR = Math.Round(Me.CorrelationValuePicker1.SelectedYValue, 3)
        Try
            Call Me.UpdateForm(Me.N60, Me.DR)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' DR is parsed before N60, so if only TXT_n60 fails, DR is already updated while GetValsB
    ''' stays False. The form is hidden either way, so unparsable text ends the dialog as a cancel.
    ''' </summary>
    Private Sub BTN_Accept_Click(sender As Object, e As EventArgs) Handles BTN_Accept.Click
        Try
            Me.DR = CDbl(Me.TXT_DR.Text)
            Me.N60 = CDbl(Me.TXT_n60.Text)
            Me.GetValsB = True
        Catch ex As Exception

        End Try
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Hides without setting GetValsB, so the caller sees Result = False.
    ''' </summary>
    Private Sub BTN_EXIT_Click(sender As Object, e As EventArgs) Handles BTN_EXIT.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Runs only after TXT_n60Validating has not cancelled. It copies the parsed box value into the
    ''' field; the local N60 shadows the field, hence the Me qualifier.
    ''' </summary>
    Private Sub TXT_N60_Validated(sender As Object, e As EventArgs) Handles TXT_n60.Validated
        ' Clear the error, if any, in the error provider.
        ErrorProvider1.SetError(CType(sender, Control), "")
        Dim whatstxt As String = sender.text
        Dim N60 As Double
        Try
            N60 = CDbl(Me.TXT_n60.Text)
            Me.N60 = N60

        Catch ex As Exception

        End Try
    End Sub

    Private Sub TXT_DR_Validated(sender As Object, e As EventArgs) Handles TXT_DR.Validated


        ' Clear the error, if any, in the error provider.
        ErrorProvider1.SetError(CType(sender, Control), "")
        Dim whatstxt As String = sender.text
        Try
            Me.DR = CDbl(whatstxt)
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Any exception, whether from ValidateNumber or from CDbl, cancels the focus change and shows
    ''' its message on the box. N60 has a lower bound of 0 but no upper bound.
    ''' </summary>
    Private Sub TXT_n60Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_n60.Validating
        Try
            ValidateNumber(sender)
            If CDbl(sender.text) < 0 Then
                Throw New Exception("Value must be 0 or greater.")
            End If
        Catch ex As Exception
            ' Cancel the event and select the text to be corrected by the user.
            e.Cancel = True
            ErrorProvider1.SetError(CType(sender, Control), ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' This handles TXT_DR.Validating, so DR is held to 0 through 100; a failure cancels the
    ''' focus change.
    ''' </summary>
    Private Sub TXT_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_DR.Validating
        Try
            ValidateNumber(sender)
            Dim YY As Double = CDbl(sender.text)
            If YY < 0 Then
                Throw New Exception("Value must be 0 or greater.")
            End If
            If YY > 100 Then
                Throw New Exception("Value must be 100 or smaller.")
            End If
        Catch ex As Exception
            ' Cancel the event and select the text to be corrected by the user.
            e.Cancel = True
            ErrorProvider1.SetError(CType(sender, Control), ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Both constructors call this right after InitializeComponent, so every control exists before
    ''' MOD_Localization translates the form.
    ''' </summary>
    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub
End Class
