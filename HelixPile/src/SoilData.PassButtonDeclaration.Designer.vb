Partial Class SoilData
    Inherits System.Windows.Forms.Form

    Private WithEvents BTN_PASS As Elegant.Ui.Button
End Class
