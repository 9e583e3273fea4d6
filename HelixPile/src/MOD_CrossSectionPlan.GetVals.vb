Partial Module MOD_CrossSectionPlan
    Partial Public Class CrossSectionPlan
        ''' <summary>
        ''' Asks the user for the section's name and search width (plan units). True when accepted
        ''' with a valid width; the section is then updated, otherwise it is left unchanged.
        ''' </summary>
        Public Function GetVals() As Boolean
            Using F As New Form With {.Text = "Cross section", .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False,
                                      .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(300, 110)}
                Dim TN As New TextBox With {.Text = Name, .Left = 110, .Top = 10, .Width = 180}
                Dim TW As New TextBox With {.Text = CStr(SearchWidth), .Left = 110, .Top = 40, .Width = 180}
                Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 130, .Top = 75}
                Dim CA As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Left = 215, .Top = 75}
                F.Controls.AddRange({New Label With {.Text = "Name", .Left = 10, .Top = 13}, TN,
                                     New Label With {.Text = "Search width", .Left = 10, .Top = 43}, TW, OK, CA})
                F.AcceptButton = OK : F.CancelButton = CA
                Dim w As Double
                If F.ShowDialog() <> DialogResult.OK OrElse Not Double.TryParse(TW.Text, w) OrElse w < 0 Then Return False
                Name = TN.Text : SearchWidth = w
                Return True
            End Using
        End Function
    End Class
End Module
