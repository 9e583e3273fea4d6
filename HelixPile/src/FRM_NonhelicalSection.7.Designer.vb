Partial Class FRM_NonhelicalSection
    Inherits System.Windows.Forms.Form

End Class
