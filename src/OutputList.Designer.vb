Partial Class OutputList
    Inherits ListBox

    Private WithEvents mLbContextMenu As New ContextMenuStrip
    Private WithEvents mContextMenuItemCopy As New ToolStripMenuItem
    Private WithEvents mContextMenuItemCopyAll As New ToolStripMenuItem
    Private WithEvents mContextMenuItemSelectAll As New ToolStripMenuItem
    Private WithEvents mContextMenuItemRemoveSelected As New ToolStripMenuItem

    Public Sub New()
        ContextMenuStrip = mLbContextMenu
        mLbContextMenu.Items.AddRange(New ToolStripItem() {mContextMenuItemCopy, mContextMenuItemCopyAll, mContextMenuItemSelectAll, mContextMenuItemRemoveSelected})
        mLbContextMenu.Name = "ContextMenuStrip1"
        mLbContextMenu.Size = New System.Drawing.Size(198, 92)
        '
        'ContextMenuItemCopy
        '
        mContextMenuItemCopy.Name = "ContextMenuItemCopy"
        mContextMenuItemCopy.ShortcutKeys = Keys.Control Or Keys.C
        mContextMenuItemCopy.Size = New System.Drawing.Size(197, 22)
        mContextMenuItemCopy.Text = "Kopieren"
        '
        'ContextMenuItemCopyAll
        '
        mContextMenuItemCopyAll.Name = "ContextMenuItemCopyAll"
        mContextMenuItemCopyAll.Size = New System.Drawing.Size(197, 22)
        mContextMenuItemCopyAll.Text = "Alles Kopieren"
        '
        'ContextMenuItemSelectAll
        '
        mContextMenuItemSelectAll.Name = "ContextMenuItemSelectAll"
        mContextMenuItemSelectAll.ShortcutKeys = Keys.Control Or Keys.A
        mContextMenuItemSelectAll.Size = New System.Drawing.Size(197, 22)
        mContextMenuItemSelectAll.Text = "Alle auswählen"
        '
        'ContextMenuItemRemoveSelected
        '
        mContextMenuItemRemoveSelected.Name = "ContextMenuItemRemoveSelected"
        mContextMenuItemRemoveSelected.ShortcutKeys = Keys.Delete
        mContextMenuItemRemoveSelected.Size = New System.Drawing.Size(197, 22)
        mContextMenuItemRemoveSelected.Text = "Auswahl löschen"
    End Sub

End Class
