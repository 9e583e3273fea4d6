' Builds a ContextMenuStrip from a table of strings and reports clicks through a parameterless
' callback. A click stores the item's command string and then invokes the callback, which reads it
' with getMenuCommand. Each item's tag keeps its initial visibility and enabled state, so
' resetContextMenu can restore items that callers changed through getMenuItem.
Imports System.Windows.Forms

Namespace CalnotoCad
Class classContextMenuManager
    Dim contextMenu As ContextMenuStrip
    Dim contextMenuItems(,) As String
    Dim callbackAction As Action
    Dim menuCommand As String
    Dim itemDictionary As New Dictionary(Of String, ToolStripMenuItem)
    ''' <summary>
    ''' Each row needs four columns: caption, command, "OFF" to hide, and "DISABLED" to disable. Any
    ''' other text in the last two leaves the item shown or enabled. Commands become dictionary
    ''' keys, so a repeated command makes Add throw.
    ''' </summary>
    Friend Sub initContextMenu(callback As Action, _contextMenuItems(,) As String)
        Me.contextMenu = New ContextMenuStrip
        Me.callbackAction = callback
        Me.contextMenuItems = _contextMenuItems
        Me.contextMenu.Items.Clear()
        Me.itemDictionary.Clear()
        For index = 0 To Me.contextMenuItems.GetLength(0) - 1
            Dim _name = Me.contextMenuItems(index, 0)
            Dim _clickCommand = Me.contextMenuItems(index, 1)
            Dim _visible = Me.contextMenuItems(index, 2) <> "OFF"
            Dim _enabled = Me.contextMenuItems(index, 3) <> "DISABLED"
            Dim newMenuItem = New ToolStripMenuItem(Me.contextMenuItems(index, 0), Nothing, AddressOf Me.contextMenuItem_click)
            newMenuItem.Tag = New menuItemTag(_name) With {.commandTag = _clickCommand, .visible = _visible, .enabled = _enabled}
            Me.contextMenu.Items.Add(newMenuItem)
            Me.itemDictionary.Add(Me.contextMenuItems(index, 1), newMenuItem)
        Next
        Me.resetContextMenu()
    End Sub

    Friend Sub resetContextMenu()
        For Each menuItem As ToolStripMenuItem In Me.contextMenu.Items
            Dim itemTag As menuItemTag = menuItem.Tag
            menuItem.Visible = itemTag.visible
            menuItem.Enabled = itemTag.enabled
        Next
    End Sub
    Friend Sub showContextMenu(mousePos As System.Drawing.Point, Optional reset As Boolean = False)
        Me.contextMenu.Show(mousePos)
        If reset Then Me.resetContextMenu()
    End Sub
    ''' <summary>
    ''' Looks items up by command string, not caption; an unknown command returns Nothing.
    ''' </summary>
    Public Function getMenuItem(name As String) As ToolStripMenuItem
        Try
            Return Me.itemDictionary(name)
        Catch
            Return Nothing
        End Try
    End Function
    Sub contextMenuItem_click(sender As Object, e As EventArgs)
        Dim activeItem As ToolStripMenuItem = sender
        Dim tag As menuItemTag = activeItem.Tag
        Me.menuCommand = tag.commandTag
        Me.callbackAction.Invoke()
    End Sub

    ''' <summary>
    ''' Read-once: the command is cleared, so a second call before another click returns an empty
    ''' string.
    ''' </summary>
    Function getMenuCommand() As String
        Dim rv = Me.menuCommand
        Me.menuCommand = ""
        Return rv
    End Function

    Public Sub New()

    End Sub
End Class

Public Class menuItemTag
    Friend name As String
    Friend commandTag As String
    Friend visible As Boolean
    Friend checked As Boolean
    Friend enabled As Boolean = True

    Public Sub New(_name As String)
        Me.name = _name
    End Sub

End Class
End Namespace
