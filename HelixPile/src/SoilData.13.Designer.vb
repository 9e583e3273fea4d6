Partial Class SoilData
    Inherits System.Windows.Forms.Form

End Class
