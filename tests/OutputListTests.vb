''' <summary>
''' Runs an OutputList on a shown form against three Line objects, two of which contain "alpha" in
''' different cases. Refill rebuilds the items from the lines matching a filter, and UpdateLine adds
''' a line only when it is not already listed. ClickMenu finds context menu entries by their German
''' text.
''' </summary>
Public Class OutputListTests
    Implements IDisposable

    Private ReadOnly mForm As New Form
    Private ReadOnly mList As New OutputList With {.SelectionMode = SelectionMode.MultiExtended, .DrawMode = DrawMode.OwnerDrawFixed}
    Private ReadOnly mLines As New ArrayList From {New Line("Alpha", Color.Blue), New Line("beta", Color.Red), New Line("ALPHABET" & vbCrLf, Color.Blue)}

    Public Sub New()
        mForm.Controls.Add(mList)
        mForm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Close()
        mForm.Dispose()
    End Sub

    Private Sub ClickMenu(Text As String)
        ' Each entry whose text matches is clicked, and a text that matches no entry clicks
        ' nothing.
        For Each Item As ToolStripItem In mList.ContextMenuStrip.Items
            If Item.Text = Text Then Item.PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub RefillShowsOnlyLinesThatMatchTheFilter()
        mList.Refill(mLines, "alpha", True)
        Assert.Empty(mList.Items)
        mList.Refill(mLines, "alpha", False)
        ' Without case, "alpha" matches "Alpha" and "ALPHABET" but not "beta", and the items keep
        ' the source order.
        Assert.Equal({mLines(0), mLines(2)}, mList.Items.Cast(Of Object))
    End Sub

    <Fact>
    Public Sub UpdateLineAddsOnlyLinesNotListed()
        mList.Refill(mLines, "beta", True)
        mList.UpdateLine(CType(mLines(1), Line))
        Assert.Single(mList.Items)
        Dim Arriving As New Line("gam", Color.Blue)
        mList.UpdateLine(Arriving)
        Arriving.Str &= "ma"
        mList.UpdateLine(Arriving)
        Assert.Equal({mLines(1), Arriving}, mList.Items.Cast(Of Object))
    End Sub

    <Fact>
    Public Sub ContextMenuSelectsRemovesAndCopies()
        mList.Refill(mLines, "", True)
        ClickMenu("Alles Kopieren")
        ' The items are joined with CRLF, and the copied text has no CRLF at the end even though
        ' the last line carries one.
        Assert.Equal("Alpha" & vbCrLf & "beta" & vbCrLf & "ALPHABET", Clipboard.GetText())
        ClickMenu("Alle auswählen")
        Assert.Equal(3, mList.SelectedItems.Count)
        mList.SetSelected(1, False)
        ' Items 0 and 2 stay selected, so deleting the selection leaves only "beta".
        ClickMenu("Auswahl löschen")
        Assert.Equal({mLines(1)}, mList.Items.Cast(Of Object))
    End Sub

End Class
