''' <summary>
''' Helpers for Windows Forms lists, combo boxes and DataGridView grids: reading and writing cell
''' text by position or by selection, moving the current cell, filling and selecting list items, and
''' colouring cell text. clipboardStroke maps keystrokes to copy, cut and paste. These go through
''' the clipboard and reach the first selected cell via putTextToSelectedCell. The grid read, write
''' and select helpers ignore out-of-range rows or columns instead of raising, while
''' SetFontCellColor and selectListBox report failures through popUpError.
''' </summary>
Module FormUtils

    ''' <summary>
    ''' Ctrl+C or Ctrl+Insert copies, Ctrl+X or Shift+Delete cuts, and Ctrl+V or Shift+Insert
    ''' pastes; And binds tighter than Or, so each pair reads as one modifier with one key. The
    ''' result is True for any handled key and for any other key pressed with Control, so Ctrl+Z
    ''' returns True and does nothing. It is False only without Control, for example Shift+A.
    ''' </summary>
    Public Function clipboardStroke(ByRef grid As DataGridView, ByRef KeyCode As Short, ByRef shift As Boolean, ByRef control As Boolean) As Boolean
        clipboardStroke = True
        If control And (KeyCode = Keys.C Or KeyCode = Keys.Insert) Then 'copy
            EditCopy(grid)
        ElseIf control And KeyCode = Keys.X Or shift And KeyCode = Keys.Delete Then 'cut
            EditCut(grid)
        ElseIf control And KeyCode = Keys.V Or shift And KeyCode = Keys.Insert Then 'paste
            EditPaste(grid)
        ElseIf Not control Then
            clipboardStroke = False
        End If
    End Function

    Private Sub EditCut(ByRef grid As DataGridView)
        ' The copy reads grid.CurrentCell, but the clearing writes an empty string into the first
        ' selected cell, which need not be the same cell.
        EditCopy(grid)
        EditDelete(grid)
    End Sub

    Private Sub EditCopy(ByRef grid As DataGridView)
        ' When there is no current cell or it has no value, the clipboard is left unchanged. An
        ' empty value leaves it cleared, since the clipboard takes no empty text.
        If Not (grid.CurrentCell Is Nothing) AndAlso Not (grid.CurrentCell.Value Is Nothing) Then
            ' Clear our buffer
            My.Computer.Clipboard.Clear()
            ' Copy the selected text to the Clipboard 
            Dim text As String = grid.CurrentCell.Value.ToString()
            If text.Length > 0 Then My.Computer.Clipboard.SetText(text)
        End If
    End Sub

    Private Sub EditPaste(ByRef grid As DataGridView)
        ' Carriage returns and line feeds are stripped, so multi-line clipboard text such as a, CR
        ' LF, b lands in one cell as ab; nothing is spread over neighbouring cells.
        Dim text As String = My.Computer.Clipboard.GetText().Replace(vbCr, "").Replace(vbLf, "")
        putTextToSelectedCell(grid, text)
    End Sub

    Private Sub EditDelete(ByRef grid As DataGridView)
        putTextToSelectedCell(grid, String.Empty)
    End Sub

    '-------------------------------------------------------------------------------
    'insert formatting to grid cells to have correct color and fonts
    '-------------------------------------------------------------------------------
    Public Sub SetFontCellColor(ByRef arow As Integer, ByRef acol As Integer, ByRef acolor As Color, ByRef grid As DataGridView, Optional ByRef CellColor As Boolean = False)
        On Error GoTo ErrorHandler
        If IsNothing(CellColor) Then CellColor = False
        ' Unless CellColor is passed as True nothing is coloured, so calls that rely on the
        ' default change nothing.
        If Not CellColor Then Exit Sub
        Dim cell As DataGridViewCell
        cell = grid.Rows(arow).Cells(acol)
        Dim cellStyle As New DataGridViewCellStyle
        cellStyle.ForeColor = acolor
        ' The cell's style is replaced by a new one with only ForeColor set, so any style given to
        ' that cell earlier is dropped.
        cell.Style = cellStyle

        Exit Sub
ErrorHandler:
        popUpError(100, "setting cell color", "SetFontCellColor")
        Exit Sub
    End Sub

    '-------------------------------------------------------------------------------
    'select an index with an item text
    '-------------------------------------------------------------------------------
    Public Function selectListBox(ByRef List As Object, ByRef itemText As String, Optional ByRef mapping As Object = Nothing) As Short
        On Error GoTo ErrorHandler
        Dim i As Integer
        Dim index As Short
        ' Both sides go through CapeId before comparing. If no item matches, -1 is returned and
        ' the selection is left unchanged.
        If IsNothing(mapping) Then
            index = -1
            For i = 0 To List.Items.Count - 1
                If CapeId(List.List(i)) = CapeId(itemText) Then
                    index = i
                    Exit For
                End If
            Next
        Else
            ' With a mapping, the index comes from findPosition rather than from the list's own
            ' items.
            index = findPosition(mapping, itemText)
        End If
        selectListBox = index
        If index <> -1 Then List.SelectedIndex = index
        Exit Function
ErrorHandler:
        selectListBox = -1
        popUpError(100, "selectListBox")
        Exit Function
    End Function

    '-------------------------------------------------------------------------------
    'manipulate selection in grid
    '-------------------------------------------------------------------------------
    Public Function getSelectedTextFromGrid(ByRef grid As DataGridView) As String
        ' Reads SelectedCells(0), the same cell that putTextToSelectedCell writes.
        If grid.SelectedCells.Count = 0 Then Return String.Empty 'no cell selected
        If grid.SelectedCells.Item(0).Value Is Nothing Then Return String.Empty 'not filled
        Return grid.SelectedCells.Item(0).Value.ToString()
    End Function

    Public Function getTextFromGrid(ByRef grid As DataGridView, row As Integer, col As Integer) As String
        ' An out-of-range row or column, or a cell without a value, gives an empty string rather
        ' than an error.
        If row >= 0 AndAlso row < grid.Rows.Count AndAlso col >= 0 AndAlso col < grid.Rows.Item(row).Cells.Count Then
            If grid.Rows.Item(row).Cells.Item(col).Value IsNot Nothing Then Return grid.Rows.Item(row).Cells.Item(col).Value.ToString()
        End If
        Return String.Empty
    End Function

    Public Sub putTextToGrid(ByRef grid As DataGridView, row As Integer, col As Integer, ByRef text As String)
        ' Out-of-range positions are ignored and the text is discarded.
        If row >= 0 AndAlso row < grid.Rows.Count AndAlso col >= 0 AndAlso col < grid.Rows.Item(row).Cells.Count Then
            grid.Rows.Item(row).Cells.Item(col).Value = text
        End If
    End Sub

    Public Sub putTextToSelectedCell(ByRef grid As DataGridView, ByRef text As String)
        If grid.SelectedCells.Count > 0 Then
            ' With no selection, the text is discarded.
            grid.SelectedCells.Item(0).Value = text
        End If
    End Sub

    '-------------------------------------------------------------------------------
    'used when dealing with a list or combo to fill it from a string array
    'AND select first element if combo isn't empty
    '-------------------------------------------------------------------------------
    Public Sub putComboFromArray(ByRef comboOrList As Object, ByRef arr As Object)
        ' An empty array leaves the control's existing items and selection as they were; only a
        ' non-empty array replaces them.
        If varLength(arr) = 0 Then Exit Sub 'empty array

        comboOrList.Items.Clear()
        Dim i As Integer
        ' Items are added in array order, starting from the array's own lower bound, and the first
        ' one is then selected.
        For i = LBound(arr) To UBound(arr)
            comboOrList.Items.Add(arr(i))
        Next

        If comboOrList.Items.Count > 0 Then comboOrList.SelectedIndex = 0

    End Sub

    '-------------------------------------------------------------------------------
    'manipulate cursor in grid
    '-------------------------------------------------------------------------------
    Public Sub updateCursor(ByRef grid As DataGridView)
        ' Without a current cell, the move starts from row 0, column 0.
        If Not (grid.CurrentCell Is Nothing) Then
            updateCursor(grid, grid.CurrentCell.RowIndex, grid.CurrentCell.ColumnIndex)
        Else
            updateCursor(grid, 0, 0)
        End If
    End Sub

    Public Sub updateCursor(ByRef grid As DataGridView, ByVal row As Integer, ByVal col As Integer)

        ' Advances one row in the same column unless already on the last row. With 5 rows, row 2
        ' moves to 3, while row 4 stays on 4.
        If row < grid.Rows.Count - 1 Then row = row + 1 'increment row - cannot increment col
        SelectCell(grid, row, col)
        ' Focus returns to the grid after the move.
        grid.Select()
    End Sub

    Public Sub SelectCell(ByRef grid As DataGridView, ByVal row As Integer, ByVal col As Integer)
        ' Indices outside the grid leave the current cell unchanged.
        If row >= 0 AndAlso row < grid.Rows.Count AndAlso col >= 0 AndAlso col < grid.Columns.Count Then
            grid.CurrentCell = grid.Rows.Item(row).Cells.Item(col)
        End If
    End Sub

End Module
