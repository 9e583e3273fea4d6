Partial Class FRM_StructuralMaterials
    Inherits System.Windows.Forms.Form

End Class
