Friend Class FRM_StrutPlate

    ''' <summary>
    ''' Controls exist only after InitializeComponent runs, so configure them after it.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
End Class
