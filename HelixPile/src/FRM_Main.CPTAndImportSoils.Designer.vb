Partial Class FRM_Main
    Inherits System.Windows.Forms.Form

    Friend WithEvents TOG_CPT_IgnoreSamplePoints As Elegant.Ui.ToggleButton
    Friend WithEvents BTN_ImportSoils As Elegant.Ui.Button
End Class
