' Lets the user sort the rows of a chosen cell range in a CAD table by one or more columns, each
' ascending or descending. LoadTable must run before the dialog is used: it stores the table and
' drawing, fills SortColumnsGrid with one row per table column and syncs the column menus with
' RangeSelector. The order of grid rows sets sort priority, and each row's Tag holds its table
' column index. On OK, cmdOK_Click reads the range into per-row lists, sorts them with
' CompareRows, and hands them to TableCopier.PasteTableCells. CompareRows reads the grid and
' RangeSelector live during the sort.
Imports Teigha.DatabaseServices

Partial Friend Class TableSortDialog
    ''' <summary>
    ''' Shared across instances, so only the first dialog opened is centred on its parent and later
    ''' ones use the default location.
    ''' </summary>
    Friend Shared _formShown As Boolean = False
    Dim mTable As Table
    Dim m_Drawing As JTBW_AutoCAD.AcadDrawing
    Dim _ABackStyle, _BBackStyle As DataGridViewCellStyle

    Private Sub frmSelectSortColumns_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        NaturalSortCheck.Checked = My.Settings.NaturalSorting
        If Not _formShown Then
            StartPosition = FormStartPosition.CenterParent
            _formShown = True
        Else
            StartPosition = FormStartPosition.WindowsDefaultLocation
        End If
    End Sub

    Public Sub LoadTable(ByVal table As Table, ByVal drawing As JTBW_AutoCAD.AcadDrawing)
        mTable = table
        m_Drawing = drawing
        RangeSelector.InitInput(mTable)

        'Prepare context menues
        With SortMenu.Items
            .Clear()
            .Add(md_Commands.NoSortHeader)
            .Add(md_Commands.AscSortHeader)
            .Add(md_Commands.DescSortHeader)
        End With

        Dim strHeader As String
        Dim txtCell As New DataGridViewTextBoxCell
        ' One grid row per table column, starting with no sort; each row gets its own clone of
        ' txtCell, and the Tag keeps the column index even after the header text changes.
        For i As Integer = 0 To mTable.Columns.Count - 1
            strHeader = md_Commands.IntegerToHeader(i)
            Dim row As New DataGridViewRow
            row.Cells(row.Cells.Add(txtCell.Clone)).Value = strHeader
            row.Cells(row.Cells.Add(txtCell.Clone)).Value = md_Commands.NoSortHeader
            row.Tag = i
            SortColumnsGrid.Rows.Add(row)
        Next

        'The colors of the cells when marking them
        _ABackStyle = SortColumnsGrid.DefaultCellStyle
        ' Light-grey _ABackStyle marks rows with no sort direction; white _BBackStyle marks rows
        ' that take part in sorting.
        _BBackStyle = _ABackStyle.Clone
        _ABackStyle.SelectionBackColor = Color.LightGray
        _ABackStyle.SelectionForeColor = Color.Black
        _ABackStyle.BackColor = Color.LightGray
        _BBackStyle.BackColor = Color.White
        _BBackStyle.SelectionBackColor = Color.White
        _BBackStyle.SelectionForeColor = Color.Black

        ' Called directly so the column menu and row visibility match the initial range before any
        ' range change is raised.
        Call ucSelectRange_RangeChanged()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub

    ' Update the column menu and show only the rows of the selected columns
    Private Sub ucSelectRange_RangeChanged() Handles RangeSelector.ColumnsChanged
        Dim thisHeader As String
        Dim fromCol, toCol As Integer

        RangeSelector.GetRange(0, 0, fromCol, toCol)
        ColumnMenu.Items.Clear()
        For i As Integer = fromCol To toCol
            thisHeader = md_Commands.IntegerToHeader(i)
            ColumnMenu.Items.Add(thisHeader)
        Next

        'Set visibility of sort selectors
        For Each row As DataGridViewRow In SortColumnsGrid.Rows
            ' Rows outside the selected columns are hidden; CompareRows skips hidden rows, so only
            ' columns inside the range take part in sorting.
            row.Visible = (row.Tag >= fromCol And row.Tag <= toCol)
        Next
    End Sub

    Private Sub dgSortCols_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles SortColumnsGrid.CellMouseClick
        Dim cell As DataGridViewTextBoxCell
        Dim hitCell As DataGridView.HitTestInfo
        ' Hit-tests the current mouse position rather than the event coordinates; a click outside
        ' any cell (index -1) shows no menu.
        Dim pt As Point = SortColumnsGrid.PointToClient(Control.MousePosition)
        hitCell = SortColumnsGrid.HitTest(pt.X, pt.Y)

        If hitCell.RowIndex >= 0 AndAlso hitCell.ColumnIndex >= 0 Then
            cell = SortColumnsGrid.Rows(hitCell.RowIndex).Cells(hitCell.ColumnIndex)
            ' Making the clicked cell current tells dgSortCols_ContextMenu which cell the chosen
            ' menu text goes into.
            SortColumnsGrid.CurrentCell = cell
            pt = Control.MousePosition
            ' Column 0 gets the column-header menu built from the range, and any other column gets
            ' the sort-direction menu.
            If cell.ColumnIndex = 0 Then
                ColumnMenu.Show(pt)
            Else
                SortMenu.Show(pt)
            End If
        End If
    End Sub

    'Set the header of the row selected (Sort column or direction)
    Private Sub dgSortCols_ContextMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ColumnMenu.ItemClicked, SortMenu.ItemClicked
        Dim currentRow As DataGridViewRow = Nothing
        Dim rowBefore As DataGridViewRow = Nothing
        Dim cell As DataGridViewTextBoxCell

        cell = SortColumnsGrid.CurrentCell
        currentRow = cell.OwningRow
        cell.Value = e.ClickedItem.Text

        'Set the color queue when selecting
        If cell.ColumnIndex = 1 Then
            ' A row set to no sort turns grey and a row with a direction turns white, so active
            ' sort keys stand out.
            If cell.Value = md_Commands.NoSortHeader Then
                currentRow.Cells(0).Style = _ABackStyle
                currentRow.Cells(1).Style = _ABackStyle
            Else
                currentRow.Cells(0).Style = _BBackStyle
                currentRow.Cells(1).Style = _BBackStyle
            End If
        Else
            'Case of columns in the Sort column: we reorder the lines
            If cell.ColumnIndex = 0 AndAlso _
            md_Commands.IntegerToHeader(currentRow.Tag) <> cell.Value Then
                ' Finds the other row that already shows the chosen header. The code then swaps
                ' priorities. For example, with rows A,B,C, picking C on row A inserts a clone of
                ' A at index 1, gives row A C's tag, direction and styles, and removes the old C
                ' row, giving C,A,B.
                For Each rowBefore In SortColumnsGrid.Rows
                    If rowBefore IsNot currentRow AndAlso _
                    rowBefore.Cells(0).Value = cell.Value Then
                        Exit For
                    End If
                Next
                Dim newRow As DataGridViewRow = CType(currentRow.Clone, DataGridViewRow)
                newRow.Cells(1).Value = currentRow.Cells(1).Value
                newRow.Cells(0).Value = md_Commands.IntegerToHeader(currentRow.Tag)
                ' The clone goes after the current row when the matched row lies below it, and
                ' before it otherwise, so removing the matched row leaves the other rows in order.
                SortColumnsGrid.Rows.Insert(SortColumnsGrid.CurrentCell.RowIndex + _
                IIf(rowBefore.Index > currentRow.Index, 1, 0), newRow)
                currentRow.Tag = rowBefore.Tag
                currentRow.Cells(1).Value = rowBefore.Cells(1).Value
                currentRow.Cells(0).Style = rowBefore.Cells(0).Style
                currentRow.Cells(1).Style = rowBefore.Cells(1).Style
                SortColumnsGrid.Rows.Remove(rowBefore)
            End If
        End If

        'The third column must always contain the tag, not the headline
        For Each currentRow In SortColumnsGrid.Rows
            ' Refreshes the third cell of every row from its Tag after any change, because the
            ' swap above reassigns tags.
            currentRow.Cells(2).Value = currentRow.Tag.ToString
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim fromRow, fromCol, toRow, toCol As Integer
        Dim blockId, idEnt As ObjectId, attdef As AttributeDefinition
        Dim cell As Cell

        RangeSelector.GetRange(fromRow, toRow, fromCol, toCol)

        ' Each entry of selRows is a List(Of Object) with one {text, row, column} array per
        ' selected column, followed by the row's original position as an Integer.
        Dim selRows As New List(Of Object)()
        My.Settings.NaturalSorting = NaturalSortCheck.Checked
        For row As Integer = fromRow To toRow
            Dim arrRow As New List(Of Object)()
            For col As Integer = fromCol To toCol
                cell = mTable.Cells(row, col)
                Try
                    ' A cell inside a merged area is read through the area's top-left cell, so
                    ' every covered cell carries that cell's text and coordinates; any error from
                    ' the merge lookup leaves the original cell in use.
                    If cell.GetMergeRange IsNot Nothing Then cell = mTable.Cells(cell.GetMergeRange.TopRow, cell.GetMergeRange.LeftColumn)
                Catch ex As Exception
                End Try
                ' A Nothing value is handled as a block cell: the first non-constant visible
                ' attribute definition supplies the text; no such definition, or any failure, gives "".
                Dim strValue = cell.Value
                If strValue Is Nothing Then
                    Try
                        blockId = cell.BlockTableRecordId
                        Dim brecordBlock As BlockTableRecord = m_Drawing.Transaction.GetObject(blockId, OpenMode.ForRead)
                        For Each idEnt In brecordBlock
                            attdef = TryCast(m_Drawing.Transaction.GetObject(idEnt, OpenMode.ForRead), AttributeDefinition)
                            If attdef IsNot Nothing Then
                                ' Constant and invisible definitions are cleared so the loop keeps
                                ' looking; only a visible, non-constant one stops it with idEnt on
                                ' that definition.
                                If attdef.Constant Then
                                    attdef = Nothing
                                ElseIf attdef.Visible Then
                                    Exit For
                                Else
                                    attdef = Nothing
                                End If
                            End If
                        Next
                        strValue = If(attdef Is Nothing, "", cell.GetBlockAttributeValue(idEnt))
                    Catch ex As Exception
                        strValue = ""
                    End Try
                Else
                    ' Text cells are read without MText formatting codes, so the sort compares
                    ' plain text.
                    strValue = cell.GetTextString(FormatOption.IgnoreMtextFormat)
                End If

                ' The source row and column travel with the text so the paste step knows where
                ' each value came from.
                arrRow.Add(New Object() {strValue, cell.Row, cell.Column})
            Next
            ' The original index appended last lets CompareByLastValue break ties in input order,
            ' since List.Sort alone does not keep equal items in place.
            arrRow.Add(selRows.Count)
            selRows.Add(arrRow)
        Next row

        selRows.Sort(AddressOf CompareRows)

        TableCopier.PasteTableCells(selRows, mTable, m_Drawing, RangeSelector)

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub unmergeBlockRange(ByVal iStartRow As Integer, ByVal iEndRow As Integer, ByVal iStartCol As Integer, ByVal iEndCol As Integer)
        ' Unmerges the rectangle given by the two corner rows and columns.
        mTable.UnmergeCells(CellRange.Create(mTable, iStartRow, iStartCol, iEndRow, iEndCol))
    End Sub

    ''' <summary>
    ''' Widens sRow..eRow and sCol..eCol to cover rn and every merged area touching it. A negative
    ''' sRow means no extent has been set yet. For example, range rows 2-3 in column 1, with cell
    ''' (3,1) merged over rows 3-4 and columns 1-2, gives rows 2-4 and columns 1-2.
    ''' </summary>
    Private Sub GetMergedRangeExten(ByVal rn As CellRange, ByRef sRow As Integer, ByRef eRow As Integer, ByRef sCol As Integer, ByRef eCol As Integer)
        For row As Integer = rn.TopRow To rn.BottomRow
            For col As Integer = rn.LeftColumn To rn.RightColumn
                Dim cell As Cell = rn.ParentTable.Cells(row, col)
                Dim curStartRow, curEndRow, curStartCol, curEndCol As Integer
                If cell.GetMergeRange Is Nothing Then
                    curStartRow = row
                    curEndRow = row
                    curStartCol = col
                    curEndCol = col
                Else
                    curStartRow = cell.GetMergeRange.TopRow
                    curEndRow = cell.GetMergeRange.BottomRow
                    curStartCol = cell.GetMergeRange.LeftColumn
                    curEndCol = cell.GetMergeRange.RightColumn
                End If
                If sRow < 0 Then
                    sRow = curStartRow
                    eRow = curEndRow
                    sCol = curStartCol
                    eCol = curEndCol
                Else
                    sRow = Math.Min(sRow, curStartRow)
                    eRow = Math.Max(eRow, curEndRow)
                    sCol = Math.Min(sCol, curStartCol)
                    eCol = Math.Max(eCol, curEndCol)
                End If
            Next
        Next
    End Sub


    Private Function MergeCellRange(ByVal tab As Table, ByVal cr1 As CellRange, ByVal cr2 As CellRange) As CellRange
        ' Starting at -1 makes the first GetMergedRangeExten call seed the extent and the second
        ' one widen it.
        Dim startRow As Integer = -1, endRow As Integer = -1, startCol As Integer = -1, endCol As Integer = -1
        GetMergedRangeExten(cr1, startRow, endRow, startCol, endCol)
        GetMergedRangeExten(cr2, startRow, endRow, startCol, endCol)
        Dim crMerged As CellRange = CellRange.Create(tab, startRow, startCol, endRow, endCol)
        ' A failed merge or alignment is ignored, and the combined range is still returned.
        Try
            tab.MergeCells(crMerged)
            crMerged.Alignment = CellAlignment.MiddleCenter
        Catch ex As Exception
        End Try
        MergeCellRange = crMerged
    End Function

    'Method to sort a two-dimensional array (excel rows)
    Public Function CompareByLastValue(ByVal row1 As List(Of Object), ByVal row2 As List(Of Object)) As Integer
        ' Compares the trailing original-index entry added in cmdOK_Click.
        If row1.Last > row2.Last Then Return 1
        If row1.Last < row2.Last Then Return -1
        Return 0
    End Function

    'Comparison of 2 objects in the Excel type table
    Public Function CompareRows(ByVal row1 As List(Of Object), ByVal row2 As List(Of Object)) As Integer
        Dim fromCol, fromRow, toCol, toRow As Integer
        Dim bIsNum As Boolean

        RangeSelector.GetRange(fromRow, toRow, fromCol, toCol)
        'if both compared items are numbers - sort numeric order, else sort text
        For Each prow As DataGridViewRow In SortColumnsGrid.Rows
            ' Grid rows are checked in display order, so the first visible row with a direction is
            ' the primary key, and later rows only break ties.
            If prow.Visible AndAlso prow.Cells(1).Value <> md_Commands.NoSortHeader Then
                Dim sortDesc As Boolean = prow.Cells(1).Value Like md_Commands.DescSortHeader ' When True, every return below reverses the order.
                ' Converts a table column index into a position in the row list; for example, Tag
                ' 5 with fromCol 3 reads entry 2.
                Dim colIndex As Integer = CInt(prow.Tag) - fromCol
                Dim val1 As String = row1(colIndex)(0).ToString
                Dim val2 As String = row2(colIndex)(0).ToString
                Dim dblVal1, dblVal2 As Double
                ' Distof's second argument is checked afterwards as a flag; only when both values
                ' pass is the comparison numeric, and equal numbers go on to the next key.
                dblVal1 = md_Commands.Distof(val1, bIsNum)
                If bIsNum Then
                    dblVal2 = md_Commands.Distof(val2, bIsNum)
                    If bIsNum Then
                        'The two are numbers - we sort the values
                        If dblVal1 > dblVal2 Then Return IIf(sortDesc, -1, 1)
                        If dblVal1 < dblVal2 Then Return IIf(sortDesc, 1, -1)
                        Continue For
                    End If
                End If

                'Natural sorting
                If My.Settings.NaturalSorting Then
                    ' Natural sorting strips shared leading and trailing non-digit characters. For
                    ' example, "Item 10" and "Item 9" become "10" and "9", which then compare as
                    ' 10 > 9 instead of as text.
                    While val1 <> "" AndAlso val2 <> ""
                        Dim t As String = val1.Substring(0, 1)
                        If Not IsNumeric(t) AndAlso t = val2.Substring(0, 1) Then
                            val1 = val1.Substring(1)
                            val2 = val2.Substring(1)
                        Else
                            Exit While
                        End If
                    End While

                    While val1 <> "" AndAlso val2 <> ""
                        Dim t As Char = val1.Last
                        If Not IsNumeric(t) AndAlso t = val2.Last Then
                            val1 = val1.Substring(0, val1.Length - 1)
                            val2 = val2.Substring(0, val2.Length - 1)
                        Else
                            Exit While
                        End If
                    End While

                    If IsNumeric(val1) AndAlso IsNumeric(val2) Then
                        'The two values are numeric
                        Dim numVal1 As Double
                        Dim numVal2 As Double
                        Try
                            ' Val reads the leading number of each remainder; if it throws, both
                            ' become 0 and fall through to the next key.
                            numVal1 = Val(val1)
                            numVal2 = Val(val2)
                        Catch ex As Exception
                            numVal1 = 0
                            numVal2 = 0
                        End Try

                        ' Equal numbers move on to the next sort column.
                        If numVal1 < numVal2 Then Return IIf(sortDesc, 1, -1)
                        If numVal1 > numVal2 Then Return IIf(sortDesc, -1, 1)
                        Continue For
                    End If
                End If
                ' Text is first compared after upper-casing. Only when that ties does the
                ' case-sensitive comparison decide, and a full tie moves on to the next sort key.
                If val1.ToUpper() < val2.ToUpper Then Return IIf(sortDesc, 1, -1)
                If val1.ToUpper > val2.ToUpper Then Return IIf(sortDesc, -1, 1)
                If val1 < val2 Then Return IIf(sortDesc, 1, -1)
                If val1 > val2 Then Return IIf(sortDesc, -1, 1)
            End If
        Next prow
        ' With every sort key tied, original row order decides, so the sort gives a fixed result.
        Return CompareByLastValue(row1, row2)
    End Function

    Private Sub cmdActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActivateButton.Click
        ' The button stays visible until the activation call returns the licensed result.
        ActivateButton.Visible = md_Commands.JTBW_License.EnterActivationKey("", 0) <> md_Commands.LicensedResult
    End Sub

    'Update the screen (to redraw the table).
    Private Sub RefreshTable() Handles RangeSelector.RowsChanged, RangeSelector.ColumnsChanged
        ' Window updates on the main window are locked during the regen and released afterwards by
        ' passing IntPtr.Zero. The table's ObjectId is stored in md_Commands before the regen
        ' runs.
        md_Commands.LockWindowUpdate(Bricscad.ApplicationServices.Application.MainWindow.Handle)
        md_Commands.mTableID = mTable.ObjectId
        JTBW_AutoCAD.Commons1.ThisEditor.Regen()
        md_Commands.LockWindowUpdate(IntPtr.Zero)
    End Sub

End Class
