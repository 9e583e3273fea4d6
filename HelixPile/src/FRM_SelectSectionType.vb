''' <summary>
''' Form for choosing a pile section type: it opens with the helical pile option chosen and the
''' section text set to a concrete circular section. It enables GroupBox1 only while the non-helical
''' pile option is checked.
''' </summary>
Public Class FRM_selectsectiontype

    ''' <summary>
    ''' Display texts for the section types; Load writes the concrete circular one into SectionType
    ''' as the starting choice.
    ''' </summary>
    Const Const_ConcreteCircular As String = "Concrete Circular"
    Const Const_ConcreteRectangular As String = "Concrete Rectangular"
    Const Const_ConcreteOctagon As String = "Concrete Octagon"
    Const Const_SteelIbeam As String = "Steel I beam"
    Const Const_SteelCircularPipe As String = "Steel Circular Pipe"
    Const Const_SteelSolidCircular As String = "Steel Solid Circular Beam"
    Const Const_SteelRectangularTubular As String = "Steel Rectangular Tubular"
    Const Const_SteelSolidRectangular As String = "Steel Solid Rectangular"

    Private Sub selectsectiontype_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With the helical option on and the non-helical one off, the handlers below leave
        ' GroupBox1 disabled.
        helicalpileRB.Checked = True
        NonHelicalPileRB.Checked = False
        SectionType.Text = Const_ConcreteCircular
    End Sub

    ''' <summary>
    ''' This handler tests the non-helical button rather than its own, so either button's event
    ''' gives the same result.
    ''' </summary>
    Private Sub helicalpileRB_CheckedChanged(sender As Object, e As EventArgs) Handles helicalpileRB.CheckedChanged
        If NonHelicalPileRB.Checked = True Then
            GroupBox1.Enabled = True
        Else
            GroupBox1.Enabled = False
        End If

    End Sub

    Private Sub NonHelicalPileRB_CheckedChanged(sender As Object, e As EventArgs) Handles NonHelicalPileRB.CheckedChanged
        If NonHelicalPileRB.Checked = True Then
            GroupBox1.Enabled = True
        Else
            GroupBox1.Enabled = False
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

    End Sub
End Class
