' Shows a modal checklist of descriptions paired by index with tags, prechecking those whose tag
' is already in UsedTags. The constructor opens the dialog itself, so creating the form blocks
' until OK or Cancel. On OK, UsedTags is emptied and refilled with the tags of the checked items;
' Cancel leaves it unchanged.
Imports System.Windows.Forms

Public Class FRM_SelectMultipleStrings
    Public GetVals As Boolean
    Friend Sub New(ByRef MyDescribe As List(Of String),
                   ByRef TagList As List(Of String), ByRef UsedTags As List(Of String))
        InitializeComponent()
        UpdateChkBox(MyDescribe, TagList, UsedTags, CHK)
        Me.ShowDialog()
        ' Only OK sets GetVals, but either button's Hide ends ShowDialog.
        If GetVals Then
            UsedTags.Clear()
            For i = 0 To CHK.CheckedItems.Count - 1
                Dim ind = CHK.CheckedIndices(i)
                If ind >= 0 AndAlso ind < TagList.Count Then
                    UsedTags.Add(TagList(ind))
                End If
            Next
        End If
    End Sub

    Private Sub UpdateChkBox(ByRef MyDescribe As List(Of String),
                             ByRef TagList As List(Of String),
                             ByRef UsedTags As List(Of String),
                             ByRef c As CheckedListBox)
        c.Items.Clear()
        For i = 0 To MyDescribe.Count - 1
            If i < TagList.Count Then
                c.Items.Add(MyDescribe(i))
                ' Item i is the i-th added, since skipping starts only at the end of TagList, so
                ' checkbox index i maps to TagList(i).
                If UsedTags.Contains(TagList(i)) Then c.SetItemChecked(i, True)
            End If
        Next
    End Sub
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub

End Class
