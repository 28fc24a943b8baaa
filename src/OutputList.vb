' Shows Line objects in an owner-drawn list box, painting each in its own ForeColor, with a
' context menu to copy, select or remove entries. Refill replaces the contents with the lines that
' pass a substring filter and then calls Scroll. UpdateLine repaints a line already shown or
' appends a new one. The public Scrolling flag decides whether Scroll moves the view. Copying
' strips a trailing line break from each entry, joins the entries with CR LF and puts the text on
' the clipboard.
Imports System.Collections

Partial Public Class OutputList
    ''' <summary>
    ''' When False, Scroll leaves TopIndex alone, including the Scroll call that ends each Refill.
    ''' </summary>
    Public Scrolling As Boolean = True

    ''' <summary>
    ''' An empty list disables all four entries. Items with no selection allow only Copy All and
    ''' Select All. Any selection enables everything.
    ''' </summary>
    Private Sub lbContextMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles mLbContextMenu.Opening
        If Items.Count = 0 Then
            mContextMenuItemCopy.Enabled = False
            mContextMenuItemCopyAll.Enabled = False
            mContextMenuItemRemoveSelected.Enabled = False
            mContextMenuItemSelectAll.Enabled = False
        ElseIf SelectedItems.Count = 0 Then
            mContextMenuItemCopy.Enabled = False
            mContextMenuItemCopyAll.Enabled = True
            mContextMenuItemRemoveSelected.Enabled = False
            mContextMenuItemSelectAll.Enabled = True
        Else
            mContextMenuItemCopy.Enabled = True
            mContextMenuItemCopyAll.Enabled = True
            mContextMenuItemRemoveSelected.Enabled = True
            mContextMenuItemSelectAll.Enabled = True
        End If
    End Sub

    Private Sub OutputListCopy(ByVal sender As Object, ByVal e As System.EventArgs) Handles mContextMenuItemCopy.Click
        CopySelected()
    End Sub

    Private Sub OutputListCopyAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles mContextMenuItemCopyAll.Click
        CopyAll()
    End Sub

    Private Sub OutputListSelectAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles mContextMenuItemSelectAll.Click
        SelectAll()
    End Sub

    Private Sub OutputListRemoveSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles mContextMenuItemRemoveSelected.Click
        RemoveSelected()
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        MyBase.OnDrawItem(e)
        ' Find the Text to draw.  If beyond the range of 0 to Items.Count, 
        ' then we are being asked to draw the Blank Line item.  If the Index 
        ' is within range, then draw the appropriate Item.
        e.DrawBackground()
        If e.Index >= 0 AndAlso e.Index < Items.Count Then
            Dim drawLine As Line = CType(Items(e.Index), Line)
            ' Must set selected and unselected colors ourselves.
            Dim drawTextColor As Color = drawLine.ForeColor
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                drawTextColor = Color.Black
            End If
            Using drawBrush As New SolidBrush(drawTextColor)
                e.Graphics.DrawString(drawLine.Str, e.Font, drawBrush, e.Bounds, StringFormat.GenericDefault)
            End Using
        End If
        e.DrawFocusRectangle()
    End Sub

    ' Allows an external entity to control scrolling of the ListBox.
    Public Sub Scroll()
        If Scrolling Then
            ' CType rounds the Double quotient: Height 100 and ItemHeight 13 give 7.69, rounded to
            ' 8, so with 50 items TopIndex becomes 50 - 8 + 1 = 43.
            Dim visibleItems As Integer = CType((Height / ItemHeight), Integer)
            TopIndex = Items.Count - visibleItems + 1
        End If
    End Sub

    Private Sub SelectAll()
        ' BeginUpdate and EndUpdate hold back a repaint for each SetSelected call, so the list
        ' redraws once.
        BeginUpdate()
        Dim i As Integer
        For i = 0 To Items.Count - 1
            SetSelected(i, True)
        Next i
        EndUpdate()
    End Sub

    Private Sub RemoveSelected()
        Dim toRemove As New List(Of Object)

        ' SelectedItems is copied first because removing from Items while enumerating
        ' SelectedItems would change the collection being walked.
        For Each item As Object In SelectedItems
            toRemove.Add(item)
        Next
        For Each item As Object In toRemove
            Items.Remove(item)
        Next

        SelectedItem = -1
    End Sub

    Private Sub CopyAll()
        Dim count As Integer = Items.Count
        If count > 0 Then
            Dim selectedOutput(count - 1) As String
            Dim i As Integer
            For i = 0 To count - 1
                selectedOutput(i) = CType(Items(i), Line).Str
                ' Removes at most one trailing LF and then one trailing CR, so "abc" followed by
                ' CR LF becomes "abc" before the entries are joined with CR LF.
                If selectedOutput(i).EndsWith(vbLf) Then
                    selectedOutput(i) = selectedOutput(i).Substring(0, selectedOutput(i).Length - 1)
                End If
                If selectedOutput(i).EndsWith(vbCr) Then
                    selectedOutput(i) = selectedOutput(i).Substring(0, selectedOutput(i).Length - 1)
                End If
            Next i
            Dim selectedString As String = String.Join(vbCrLf, selectedOutput)
            Clipboard.SetText(selectedString)
        End If
    End Sub

    Private Sub CopySelected()
        Dim count As Integer = SelectedItems.Count
        If count > 0 Then
            Dim selectedOutput(count - 1) As String
            For i As Integer = 0 To count - 1
                ' Same trimming and joining as CopyAll, applied only to the selected lines.
                selectedOutput(i) = CType(SelectedItems(i), Line).Str
                If selectedOutput(i).EndsWith(vbLf) Then
                    selectedOutput(i) = selectedOutput(i).Substring(0, selectedOutput(i).Length - 1)
                End If
                If selectedOutput(i).EndsWith(vbCr) Then
                    selectedOutput(i) = selectedOutput(i).Substring(0, selectedOutput(i).Length - 1)
                End If
            Next

            Dim selectedString As String = String.Join(vbCrLf, selectedOutput)
            Clipboard.SetText(selectedString)
        End If
    End Sub

    ' Removes all lines from the ListBox.
    Public Sub ClearAll()
        Items.Clear()
    End Sub

    ' Puts the list of lines into the ListBox.
    Public Sub Refill(ByVal Lines As ArrayList, ByVal FilterString As String, ByVal FilterUseCase As Boolean)
        BeginUpdate()
        ' Clearing and re-adding happen between BeginUpdate and EndUpdate, so there is one
        ' repaint. Only lines whose Str passes Contains with the filter and case flag are kept.
        ' Each element of Lines is cast to Line.
        Items.Clear()
        Dim CurrentLine As Line
        For Each CurrentLine In Lines
            If CurrentLine.Str.Contains(FilterString, FilterUseCase) Then
                Items.Add(CurrentLine)
            End If
        Next CurrentLine
        EndUpdate()
        Scroll()
    End Sub

    Public Sub UpdateLine(ByVal Line As Line)
        Dim found As Boolean = False
        ' Walks from the last item to the first and compares by reference with Is; with 10 items,
        ' i = 0 checks index 9.
        For i As Integer = 0 To Items.Count - 1
            Dim index As Integer = Items.Count - 1 - i
            If Line Is Items(index) Then
                Dim visibleItems As Integer = CType((Height / ItemHeight), Integer)

                ' Refresh repaints only when the matching row lies between TopIndex and TopIndex
                ' plus visibleItems minus 1.
                If index >= TopIndex And
                   index < TopIndex + visibleItems Then

                    Refresh()
                End If
                found = True
                Exit For
            End If
        Next
        ' A line not found in Items is appended at the end without calling Scroll.
        If found = False Then Items.Add(Line)
    End Sub

End Class
