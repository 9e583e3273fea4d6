' Presents a modal choice between editing a line load and a surface load for one design section.
' The second constructor fills the captions, shows the dialog, and reads the button pressed from
' EditItem1, which the click handlers set before hiding the form. It then either opens the
' matching edit form or, in erase mode, reports the choice through MyNN.
Imports System.Xml

Public Class FRM_EDIT_3
    ''' <summary>
    ''' The value 1 matches no Select case, so closing the dialog or pressing Point opens nothing.
    ''' </summary>
    Dim EditItem1 As Integer = 1
    Dim nSectionCur As Integer
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        InitFormLocale()
        ' This constructor never shows the dialog; it only passes the form to AddControlFormToXml.
        AddControlFormToXml(Me, xDoc, node)
    End Sub
    Public Sub New(ByVal MyNST As Integer, ByVal MySS As String, ByVal MyN11 As Integer, ByVal MyN22 As Integer, ByRef MyNN As Integer, ByVal DoErase As Boolean, ByVal nSectionCur1 As Integer)
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        InitFormLocale()
        nSectionCur = nSectionCur1
        TXT_Update.Text = MySS
        BTN_LineLoad.Text = "Line Load " & MyN11
        BTN_Sur.Text = "Surface Load " & MyN22
        ' ShowDialog returns once a handler hides the form, so EditItem1 is already set below.
        Me.ShowDialog()
        If DoErase = False Then
            Select Case EditItem1
                Case 2
                    Try
                        Dim Item1 As New FRM_EditSurfaceLoad(MyN22, MyNST, nSectionCur)
                    Catch ex As Exception
                    End Try
                Case 3
                    Try
                        ' The line-load editor gets its stage from DesignSections, while the
                        ' surface editor uses MyNST.
                        Dim Item1 As New FRM_EditLineLoad(MyN11, DesignSections(nSectionCur).StageCur, nSectionCur)
                    Catch ex As Exception
                    End Try
            End Select
        Else
            ' MyNN stays -1 when nothing was chosen; surface gives 2 and line gives 1, the reverse
            ' of the EditItem1 codes.
            MyNN = -1 'Случайно всё удаляем
            Select Case EditItem1
                Case 2
                    Try
                        MyNN = 2
                    Catch ex As Exception
                    End Try
                Case 3
                    Try
                        MyNN = 1
                    Catch ex As Exception
                    End Try
            End Select
        End If
        Try
            Me.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub BTN_Point_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Point.Click
        'нЕ должно происходить ничего!
        Me.Hide()
    End Sub

    Private Sub BTN_LineLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_LineLoad.Click
        'Распределенная нагрузка
        EditItem1 = 3
        Me.Hide()
    End Sub

    Private Sub BTN_Sur_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Sur.Click
        'Поверхностная нагрузка
        EditItem1 = 2
        Me.Hide()
    End Sub

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

End Class
