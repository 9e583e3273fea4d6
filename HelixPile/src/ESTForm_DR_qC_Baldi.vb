' A modal dialog for choosing relative density (DR) and cone resistance (qC), either by typing
' them or by clicking on a chart of correlation curves. The display constructor fills the chart
' with nine DR curves built by SetBaldiDRgraphs, shows the starting values, then blocks in
' ShowDialog until a handler hides the form. Clicking a curve takes qC from the picked X value and
' DR from the selected curve's index, while Accept copies the text boxes back. Callers read the
' public DR, Qc and Result fields once the constructor returns.
Imports ZedGraph
Imports System.ComponentModel 'CancelEventArgs
Public Class ESTForm_DR_qC_Baldi

    'returned values
    Public DR As Double
    Public Qc As Double
    ''' <summary>
    ''' Stays False unless GetValsB was set before the dialog closed, because it is assigned only
    ''' after ShowDialog returns.
    ''' </summary>
    Public Result As Boolean
    ''' <summary>
    ''' Set True by Accept or a double-click on the chart; Exit leaves it False.
    ''' </summary>
    Dim GetValsB As Boolean

    ''' <summary>
    ''' Only runs localization export of the form's controls into the XML node; the form is never
    ''' shown by this constructor.
    ''' </summary>
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        InitFormLocale()

        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Constructing with this overload shows the form modally, so the call does not return until a
    ''' handler hides the form.
    ''' </summary>
    Public Sub New(MyQC As Double, MyDR As Double, MySVE As Double)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call.
        Me.LAB_S2.Text = MOD_3D_Project.GeneralInfo().UnitS
        LAB_S1.Text = MOD_3D_Project.GeneralInfo().UnitS
        Me.CorrelationValuePicker1.XAxisTitle = Me.CorrelationValuePicker1.XAxisTitle + "(" + MOD_3D_Project.GeneralInfo().UnitS + ")"
        Me.CorrelationValuePicker1.YAxisTitle = Me.CorrelationValuePicker1.YAxisTitle + "(" + MOD_3D_Project.GeneralInfo().UnitS + ")"

        ' A chart failure is swallowed so the dialog still opens, just without curves.
        Try
            UpdateSelector(MOD_3D_Project.GeneralInfo().UnitSystem, MySVE)

        Catch ex As Exception
        End Try

        Me.TXT_SVE.Text = MySVE
        Try
            Me.DR = MyDR
            Me.Qc = MyQC
        Catch ex As Exception
            DR = 0
            Qc = 0
        End Try
        ' Only the displayed text is rounded to three decimals; the DR and Qc fields keep the
        ' values as passed.
        UpdateForm(Me.Qc, Me.DR)
        Me.ShowDialog()
        ' Result is only ever set to True here, so cancelling or closing leaves it at its default
        ' False.
        If Me.GetValsB = True Then
            Me.Result = True
        End If
    End Sub


    Private Sub UpdateForm(N As Double, E As Double)
        Me.TXT_qC.Text = Math.Round(N, 3)
        Me.TXT_DR.Text = Math.Round(E, 3)
    End Sub
    Private Sub UpdateSelector(MyU As Integer, MySVE As Double)
        Try
            Dim Dens As Double
            Dim XArray20(), YArray20(), XArray30(), YArray30(), XArray40(), YArray40(), XArray50(), YArray50(), XArray60(), YArray60(), XArray70(), YArray70(), XArray80(), YArray80(), XArray90(), YArray90(), XArray100(), YArray100() As Double

            ' Fractions 0.2 to 1.0 in steps of 0.1 are added below in the same order as titles DR
            ' 20% to DR 100%, so curve index i means DR = 20 + 10 * i; the click handlers depend
            ' on this order.
            Dens = 0.2
            SetBaldiDRgraphs(Dens, XArray20, YArray20, Project3D.GeneralInfo.UnitSystem)

            Dens = 0.3
            SetBaldiDRgraphs(Dens, XArray30, YArray30, Project3D.GeneralInfo.UnitSystem)

            Dens = 0.4
            SetBaldiDRgraphs(Dens, XArray40, YArray40, Project3D.GeneralInfo.UnitSystem)

            Dens = 0.5
            SetBaldiDRgraphs(Dens, XArray50, YArray50, Project3D.GeneralInfo.UnitSystem)

            Dens = 0.6
            SetBaldiDRgraphs(Dens, XArray60, YArray60, Project3D.GeneralInfo.UnitSystem)

            Dens = 0.7
            SetBaldiDRgraphs(Dens, XArray70, YArray70, Project3D.GeneralInfo.UnitSystem)

            Dens = 0.8
            SetBaldiDRgraphs(Dens, XArray80, YArray80, Project3D.GeneralInfo.UnitSystem)

            Dens = 0.9
            SetBaldiDRgraphs(Dens, XArray90, YArray90, Project3D.GeneralInfo.UnitSystem)

            Dens = 1.0
            SetBaldiDRgraphs(Dens, XArray100, YArray100, Project3D.GeneralInfo.UnitSystem)

            Dim MyTitle As String
            MyTitle = "DR 20%"
            Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyTitle, System.Drawing.Color.Black, XArray20, YArray20))
            MyTitle = "DR 30%"
            Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyTitle, System.Drawing.Color.Black, XArray30, YArray30))
            MyTitle = "DR 40%"
            Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyTitle, System.Drawing.Color.Black, XArray40, YArray40))
            MyTitle = "DR 50%"
            Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyTitle, System.Drawing.Color.Black, XArray50, YArray50))
            MyTitle = "DR 60%"
            Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyTitle, System.Drawing.Color.Black, XArray60, YArray60))
            MyTitle = "DR 70%"
            Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyTitle, System.Drawing.Color.Black, XArray70, YArray70))
            MyTitle = "DR 80%"
            Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyTitle, System.Drawing.Color.Black, XArray80, YArray80))
            MyTitle = "DR 90%"
            Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyTitle, System.Drawing.Color.Black, XArray90, YArray90))
            MyTitle = "DR 100%"
            Me.CorrelationValuePicker1.addCurve(New correlationControl.GraphCurve(MyTitle, System.Drawing.Color.Black, XArray100, YArray100))

            ' Invalidate forces a repaint so the newly added curves appear.
            Me.CorrelationValuePicker1.SymbolSize = 5
            Me.CorrelationValuePicker1.Invalidate()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CorrelationValuePicker1_Click(sender As Object, e As EventArgs) Handles CorrelationValuePicker1.DoubleClick
        ' The chart's X axis carries qC, rounded to three decimals.
        Qc = Math.Round(Me.CorrelationValuePicker1.SelectedXValue, 3)
        Dim ii As Integer
        Try
            ii = Me.CorrelationValuePicker1.cmbCurves.SelectedIndex
        Catch ex As Exception
        End Try
        ' Example: the fourth curve (index 3) gives 20 + 30 = 50. If reading SelectedIndex throws,
        ' ii stays 0 and DR becomes 20.
        DR = 20 + 10 * ii
        Try
            UpdateForm(Qc, DR)
        Catch ex As Exception

        End Try
        ' Marks the picked values as accepted; Hide ends ShowDialog in the constructor.
        GetValsB = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' A single click only previews the picked values in the text boxes and leaves the dialog open.
    ''' </summary>
    Private Sub CorrelationValuePicker1_Click_1(sender As Object, e As EventArgs) Handles CorrelationValuePicker1.Click
        Qc = Math.Round(Me.CorrelationValuePicker1.SelectedXValue, 3)
        Dim ii As Integer
        Try
            ii = Me.CorrelationValuePicker1.cmbCurves.SelectedIndex
        Catch ex As Exception
        End Try
        DR = 20 + 10 * ii

        Try
            UpdateForm(Qc, DR)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The text converts implicitly to Double; if DR converts but qC fails, DR is already
    ''' overwritten while GetValsB stays False.
    ''' </summary>
    Private Sub BTN_Accept_Click(sender As Object, e As EventArgs) Handles BTN_Accept.Click
        Try
            Me.DR = Me.TXT_DR.Text
            Me.Qc = Me.TXT_qC.Text
            GetValsB = True
        Catch ex As Exception
        End Try
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Closes without setting GetValsB, so Result stays False even though DR and Qc may hold values
    ''' from clicks or edits.
    ''' </summary>
    Private Sub BTN_EXIT_Click(sender As Object, e As EventArgs) Handles BTN_EXIT.Click
        Me.Hide()
    End Sub
    ''' <summary>
    ''' After a valid qC entry, DR is recomputed by Soil_EST_DR_Sand_Qc_Jamiolkowski1988 from qC and
    ''' the stress in TXT_SVE, then rounded to one decimal, overwriting whatever DR was typed.
    ''' </summary>
    Private Sub TXT_Qc_Validated(sender As Object, e As EventArgs) Handles TXT_qC.Validated, TXT_qC.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim MyText As String = sender.text()
        Try
            Dim sve As Double
            sve = Me.TXT_SVE.Text
            Me.Qc = MyText
            Me.DR = Soil_EST_DR_Sand_Qc_Jamiolkowski1988(Me.Qc, sve, Project3D.GeneralInfo.UnitSystem)

            Me.DR = Math.Round(Me.DR, 1)
            Me.TXT_DR.Text = Me.DR
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' A typed DR only updates the field; qC is not recomputed from it.
    ''' </summary>
    Private Sub TXT_qS_Validated(sender As Object, e As EventArgs) Handles TXT_DR.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim MyText As String = sender.text()
        Try
            Me.DR = MyText
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Validating runs before Validated, and cancelling here keeps focus in the box, so the
    ''' Validated handlers only see numbers of 0 or more; zero passes.
    ''' </summary>
    Private Sub TXT_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_qC.Validating, TXT_DR.Validating
        Try
            ValidateNumber(sender)
            If CDbl(sender.text()) < 0 Then
                Throw New System.Exception("Value must be 0 or greater.")
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub CorrelCurveChanged(sender As Object, e As EventArgs, p As PointD)
    End Sub
    ''' <summary>
    ''' Applies the current locale's texts to this form's controls.
    ''' </summary>
    Private Sub InitFormLocale()

        MOD_Localization.InitFormLocale(Me)

    End Sub


End Class
