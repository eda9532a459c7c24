Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports JTBW_AutoCAD
Imports App.Strings
Namespace Licensing
Friend Class SortColumnsForm
    Private mTable As Table
    Private mDrawing As AcadDrawing
    Private mDefaultStyle As DataGridViewCellStyle
    Private mNullStyle As DataGridViewCellStyle
    ''' <summary>
    ''' Shared, so only the very first dialog shown in the session is centred on AutoCAD.
    ''' </summary>
    Friend Shared _wasShown As Boolean = False      ' Flag for first shows of the dialog form

#Region " Constructor "
    Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region " Form Handling "
    Private Sub SortTableForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        NaturalSortingCheck.Checked = My.Settings.NaturalSorting
        If Not _wasShown Then
            ' Center dialog on parent (AutoCAD)
            Me.StartPosition = FormStartPosition.CenterParent
            _wasShown = True
        Else
            ' WindowsDefaultLocation causes the window to remember its size and position next to the last opened copy of itself.
            Me.StartPosition = FormStartPosition.WindowsDefaultLocation
        End If
    End Sub

    Public Sub LoadTable(ByVal sourceTable As Table, ByVal drawing As AcadDrawing)
        Me.mTable = sourceTable
        Me.mDrawing = drawing
        ' Must run before SetColSelectMenu, which reads the range from the selector.
        Me.RangeSelector.InitInput(Me.mTable)

        'Sets the mneu items for the context menus
        With Me.SortMenu.Items
            .Clear()
            .Add(StringTable.GetString34())
            .Add(StringTable.GetString35())
            .Add(StringTable.GetString36())
        End With

        'Adding available rows (Spalten)
        Dim headerName As String
        Dim tmpCell As New DataGridViewTextBoxCell
        With Me.mTable
            For col As Integer = 0 To .Columns.Count - 1
                headerName = IntegerToHeader(col)

                Dim row As New DataGridViewRow
                ' Cells.Add returns the new cell's index. The template is cloned so each row owns
                ' its own cells.
                row.Cells(row.Cells.Add(tmpCell.Clone())).Value = headerName
                row.Cells(row.Cells.Add(tmpCell.Clone())).Value = StringTable.GetString34()
                ' Tag holds the table column index. Visibility filtering and CompareRows (Tag
                ' minus the range's left column) depend on it.
                row.Tag = col
                Me.SortGrid.Rows.Add(row)
            Next
        End With

        ' mDefaultStyle is the grid's own default style object, so the gray below applies to every
        ' cell. mNullStyle is cloned before that change.
        mDefaultStyle = Me.SortGrid.DefaultCellStyle
        mNullStyle = mDefaultStyle.Clone
        ' To fix selected colors of note highlighted columns and rows
        mDefaultStyle.SelectionBackColor = Color.LightGray
        mDefaultStyle.SelectionForeColor = Color.Black
        mDefaultStyle.BackColor = Color.LightGray
        mNullStyle.BackColor = Color.White
        mNullStyle.SelectionBackColor = Color.White
        mNullStyle.SelectionForeColor = Color.Black

        ' Called after the rows exist so the visibility filter applies to them.
        Call SetColSelectMenu()

    End Sub

    Private Sub SortTableForm_Cancel(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
        ' The Close button ends the dialog with Abort, not the designer's Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub

    Private Sub SetColSelectMenu() Handles RangeSelector.ColumnsChanged
        Dim selectedColBegin As Integer
        Dim selectedColEnd As Integer
        Dim selectedRowBegin As Integer
        Dim selectedRowEnd As Integer
        Dim headerName As String

        'Get Begin and End column of selected range
        Call Me.RangeSelector.GetRange(selectedRowBegin, selectedRowEnd, selectedColBegin, selectedColEnd)

        'Sets the menu item for selecting a column for sorting 
        Me.ColumnMenu.Items.Clear()
        For col As Integer = selectedColBegin To selectedColEnd
            headerName = IntegerToHeader(col)
            Me.ColumnMenu.Items.Add(headerName)
        Next

        Dim dgr As DataGridViewRow
        For Each dgr In Me.SortGrid.Rows
            ' Rows for columns outside the selected range are hidden, which also excludes them
            ' from CompareRows.
            dgr.Visible = ((dgr.Tag >= selectedColBegin) And (dgr.Tag <= selectedColEnd))
        Next
    End Sub

    Private Sub SetRowSortCriteria(ByVal section As Object,
                                   ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
            Handles SortGrid.CellMouseClick
        Dim pos As Point = Me.SortGrid.PointToClient(Control.MousePosition)
        Dim cellSelected As DataGridView.HitTestInfo = Me.SortGrid.HitTest(pos.X, pos.Y)
        ' Header clicks report index -1 and open no menu.
        If ((cellSelected.RowIndex >= 0) AndAlso (cellSelected.ColumnIndex >= 0)) Then
            Dim dgc As DataGridViewTextBoxCell =
                    Me.SortGrid.Rows(cellSelected.RowIndex).Cells(cellSelected.ColumnIndex)
            Me.SortGrid.CurrentCell = dgc 'select the clicked cell, for the sake of aesthetics

            pos = Control.MousePosition
            If dgc.ColumnIndex = 0 Then
                Me.ColumnMenu.Show(pos) 'shows the column menu
            Else
                Me.SortMenu.Show(pos)
            End If
        End If
    End Sub

    Private Sub SetSortCriteria(ByVal secion As Object, ByVal e As ToolStripItemClickedEventArgs) _
            Handles ColumnMenu.ItemClicked, SortMenu.ItemClicked
        Dim rowTarget As DataGridViewRow = Nothing
        Dim rowSearch As DataGridViewRow = Nothing

        Dim ctlTarget As DataGridViewTextBoxCell =
                Me.SortGrid.CurrentCell
        rowTarget = ctlTarget.OwningRow
        ctlTarget.Value = e.ClickedItem.Text
        If ctlTarget.ColumnIndex = 1 Then
            ' Gray marks a column left out of sorting. White marks a column that takes part.
            If ctlTarget.Value = StringTable.GetString34() Then
                rowTarget.Cells(0).Style = mDefaultStyle
                rowTarget.Cells(1).Style = mDefaultStyle
            Else
                rowTarget.Cells(0).Style = mNullStyle
                rowTarget.Cells(1).Style = mNullStyle
            End If
        ElseIf ctlTarget.ColumnIndex = 0 Then
            ' User changed selection field
            ' Check if there is an active row with the new selected value
            If IntegerToHeader(rowTarget.Tag) <> ctlTarget.Value Then
                For Each rowSearch In Me.SortGrid.Rows
                    If rowSearch IsNot rowTarget AndAlso rowSearch.Cells(0).Value = ctlTarget.Value Then
                        Exit For
                    End If
                Next

                ' Move element to previously empty selection
                Dim tmp As DataGridViewRow
                tmp = rowTarget.Clone
                tmp.Cells(1).Value = rowTarget.Cells(1).Value
                tmp.Cells(0).Value = IntegerToHeader(rowTarget.Tag)
                ' The chosen column takes the clicked row's priority slot. The column that was
                ' there moves to the side the chosen one came from: below if the chosen row was
                ' below, above otherwise.
                Me.SortGrid.Rows.Insert(Me.SortGrid.CurrentCell.RowIndex _
                    + IIf(rowSearch.Index > rowTarget.Index, 1, 0), tmp)
                rowTarget.Tag = rowSearch.Tag
                rowTarget.Cells(1).Value = rowSearch.Cells(1).Value
                rowTarget.Cells(0).Style = rowSearch.Cells(0).Style
                rowTarget.Cells(1).Style = rowSearch.Cells(1).Style
                Me.SortGrid.Rows.Remove(rowSearch)
            End If
        End If

        'Set values to Tag column => irrelevant of its initial order
        For Each rowTarget In Me.SortGrid.Rows
            ' The hidden column mirrors Tag as text after rows have been moved or swapped.
            rowTarget.Cells(2).Value = rowTarget.Tag.ToString
        Next rowTarget
    End Sub
#End Region

#Region " Perform Sorting "
    Private Sub SortTable(ByVal section As Object, ByVal e As EventArgs) Handles OkButton.Click

        Dim selectedRowBegin As Integer
        Dim selectedRowEnd As Integer
        Dim selectedColBegin As Integer
        Dim selectedColEnd As Integer
        'Get Begin and End column of selected range
        Call Me.RangeSelector.GetRange(selectedRowBegin, selectedRowEnd, selectedColBegin, selectedColEnd)

        'Collect all the values of the input
        Dim inputValues As New List(Of Object)

        ' update naturalSorting setting
        My.Settings.NaturalSorting = NaturalSortingCheck.Checked

        'Collect all values into a jagged array. For performance reasons it contains also original position
        For row As Integer = selectedRowBegin To selectedRowEnd
            Dim dataRow As New List(Of Object)
            Dim currentCell As Cell
            For col As Integer = selectedColBegin To selectedColEnd
                currentCell = Me.mTable.Cells(row, col)
                Try
                    ' Every cell of a merge is read from its top-left anchor, so all of it sorts
                    ' and copies as one value. If GetMergeRange throws, the cell is used as it is.
                    If currentCell.GetMergeRange IsNot Nothing Then
                        currentCell = Me.mTable.Cells(currentCell.GetMergeRange.TopRow, currentCell.GetMergeRange.LeftColumn)
                    End If
                Catch ex As System.Exception

                End Try
                Dim value As Object = currentCell.Value

                ' A cell without a value is read as a block. Its sort text is the value of the
                ' first non-constant, visible attribute. No such attribute, or any failure, gives the
                ' GetString38 text.
                If value Is Nothing Then
                    Try
                        ' It is a block.
                        Dim BId = currentCell.BlockTableRecordId
                        Dim btr As BlockTableRecord = mDrawing.Transaction.GetObject(BId, OpenMode.ForRead)
                        Dim o As ObjectId
                        Dim adef As AttributeDefinition = Nothing

                        ' Find a visible text attribute.
                        For Each o In btr
                            adef = _
                                TryCast(mDrawing.Transaction.GetObject(o, OpenMode.ForRead), AttributeDefinition)

                            If adef Is Nothing Then Continue For
                            If adef.Constant Then adef = Nothing : Continue For
                            If Not adef.Visible Then adef = Nothing : Continue For
                            Exit For
                        Next o
                        value = If(adef Is Nothing, StringTable.GetString38(), currentCell.GetBlockAttributeValue(o))
                    Catch ex As System.Exception
                        value = StringTable.GetString38()
                    End Try
                Else
                    ' MText formatting codes are dropped so they don't affect the order.
                    value = currentCell.GetTextString(FormatOption.IgnoreMtextFormat)
                End If
                ' Each column entry is {value, source row, source column}. For a merged cell the
                ' source is the merge's top-left anchor, which SortCommon uses to rebuild merges.
                dataRow.Add(New Object() {value, currentCell.Row, currentCell.Column})
            Next
            ' The last element is the row's zero-based position within the range.
            ' CompareByLastValue breaks ties with it, so rows with equal keys keep their original
            ' order even though List.Sort is not stable.
            dataRow.Add(inputValues.Count)
            inputValues.Add(dataRow)
        Next

        'Sorts the collected values/table data
        inputValues.Sort(AddressOf CompareRows)

1:      Call SortCommon(inputValues)

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub UnMergeCells(ByVal topRow As Integer, ByVal bottomRow As Integer, ByVal leftColumn As Integer, ByVal rightColumn As Integer)
        Me.mTable.UnmergeCells(CellRange.Create(Me.mTable, topRow, leftColumn, bottomRow, rightColumn))
    End Sub

    Private Sub GetMergedExtent(ByVal range As CellRange, ByRef topRow As Integer, ByRef bottomRow As Integer,
                                ByRef leftColumn As Integer, ByRef rightColumn As Integer)
        Dim row, col As Integer
        Dim currentCell As Cell
        Dim cellTop, cellBottom, cellLeft, cellRight As Integer
        For row = range.TopRow To range.BottomRow
            For col = range.LeftColumn To range.RightColumn
                currentCell = range.ParentTable.Cells(row, col)
                If currentCell.GetMergeRange Is Nothing Then
                    cellTop = row
                    cellBottom = row
                    cellLeft = col
                    cellRight = col
                Else
                    cellTop = currentCell.GetMergeRange.TopRow
                    cellBottom = currentCell.GetMergeRange.BottomRow
                    cellLeft = currentCell.GetMergeRange.LeftColumn
                    cellRight = currentCell.GetMergeRange.RightColumn
                End If
                ' A negative topRow means no cell has been seen yet, so callers must start all
                ' four bounds at -1.
                If topRow < 0 Then
                    topRow = cellTop
                    bottomRow = cellBottom
                    leftColumn = cellLeft
                    rightColumn = cellRight
                Else
                    topRow = Math.Min(topRow, cellTop)
                    bottomRow = Math.Max(bottomRow, cellBottom)
                    leftColumn = Math.Min(leftColumn, cellLeft)
                    rightColumn = Math.Max(rightColumn, cellRight)
                End If
            Next
        Next
    End Sub

    Private Function MergeCellsTable(ByVal targetTable As Table, ByVal firstRange As CellRange, ByVal secondRange As CellRange) As CellRange
        Dim topRow As Integer = -1
        Dim bottomRow As Integer = -1
        Dim leftColumn As Integer = -1
        Dim rightColumn As Integer = -1
        GetMergedExtent(firstRange, topRow, bottomRow, leftColumn, rightColumn)
        GetMergedExtent(secondRange, topRow, bottomRow, leftColumn, rightColumn)
        ' This range covers both inputs grown to include any merge they touch. A failed merge is
        ' ignored, and the range is still returned.
        Dim mergeRange As CellRange = CellRange.Create(targetTable, topRow, leftColumn, bottomRow, rightColumn)
        Try
            targetTable.MergeCells(mergeRange)
            mergeRange.Alignment = CellAlignment.MiddleCenter
        Catch ex As System.Exception
        End Try
        Return mergeRange
    End Function

    Private Sub SortCommon(ByVal inputValues As List(Of Object))
        'Updates the selected range
        Dim selectedRowBegin As Integer
        Dim selectedRowEnd As Integer
        Dim selectedColBegin As Integer
        Dim selectedColEnd As Integer
        'Get Begin and End column of selected range
        Call Me.RangeSelector.GetRange(selectedRowBegin, selectedRowEnd, selectedColBegin, selectedColEnd)

        Dim inputArrayIndex As Integer
        Dim targetArrayIndex As Integer

        'Save a reference to the original table
        Dim tableTmp As Table = Me.mTable

        ' Clone the current block. Make sure changes to this table are not reflected on the original table.
        Me.mTable = tableTmp.Clone()

        Try
            ' Unmerge whole target area on new table
            Call UnMergeCells(selectedRowBegin, selectedRowEnd, selectedColBegin, selectedColEnd)
            ' NOTE: It doesn't matter if some cells weren't merged

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' Only a write-protect failure aborts. Other unmerge errors are ignored and the sort
            ' goes on.
            If ex.ErrorStatus = ErrorStatus.IsWriteProtected Then 'Writing to the cell failed.
                LicenseStartup.ShowCompanyMessage(StringTable.GetString39())
                Exit Sub
            End If
        End Try

        ' fastest way to bulk copy cells from original table to new one is calling table.CopyFrom() method
        ' for each cell but while intuition says that we must account for cell merging, making calculations 
        ' related to this, actually experiments prove that if we will just copy cells in row by row order, 
        ' from left to right, then we will not need to keep track of cell merging.

        ' define options, we won't skip anything
        Dim options As TableCopyOptions = 0

        ' the previous row's values, for the vertical merge check
        Dim prevDataRow As Object = Nothing

        ' detect field "formulas"
        Dim hasFormula As Boolean = False

        'Copy the sorted values
        For row As Integer = selectedRowBegin To selectedRowEnd
            ' find indexes to know which row, in old table, to copy to new row (row, col)
            targetArrayIndex = row - selectedRowBegin

            ' get row of values
            Dim dataRow As List(Of Object) = inputValues(targetArrayIndex)
            Dim prevInputRange As CellRange = Nothing

            For col As Integer = selectedColBegin To selectedColEnd
                ' again to find indexes for old cell
                inputArrayIndex = col - selectedColBegin
                ' get cell info to find which cell we will copy
                Dim cellInfo As Object = dataRow(inputArrayIndex)

                ' find indexes for old cell
                targetArrayIndex = cellInfo(1)
                inputArrayIndex = cellInfo(2)

                ' now get cells
                Dim rngTarget As CellRange = Me.mTable.Cells(row, col)
                Dim rngInput As CellRange = tableTmp.Cells(targetArrayIndex, inputArrayIndex)

                'A temp object pointing to rngInput
                Dim inputCell As Cell = rngInput

                'A temp object pointing to rngTarget
                Dim targetCell As Cell = rngTarget

                With targetCell
                    ' Aborting here leaves the original table in the drawing unchanged, because it
                    ' is only erased and replaced after every cell has been copied.
                    If (.State And CellStates.ContentLocked) OrElse (.State And CellStates.ContentReadOnly) OrElse (.State And CellStates.FormatLocked) Then
                        LicenseStartup.ShowCompanyMessage(StringTable.GetString40())
                        Exit Sub
                    End If
                End With

                ' Copy data from source table to target table. Use options.
                Me.mTable.CopyFrom(tableTmp, options, rngInput, rngTarget)
                If inputCell.Value Is Nothing Then
                    If inputCell.BlockTableRecordId = Nothing Then
                        ' We will need to reset value, but first set data type to take into account 
                        ' situations when block cell value is a field
                        targetCell.DataType = inputCell.DataType
                        targetCell.ResetValue()
                    End If
                End If
                ' now detect if we need to remember Field because only first copied Field is kept on table
                If Not inputCell.FieldId = Nothing Then
                    ' Currently copied cell is a Field.
                    Try
                        ' This flag only triggers the GetString41 message after copying.
                        hasFormula = True
                    Catch ex As System.Exception
                    End Try
                End If

                ' preserve alignment too
                rngTarget.Alignment = rngInput.Alignment


                ' merge previously merged range
                If prevInputRange = rngInput Then
                    ' The left neighbour came from the same source anchor, so the horizontal merge
                    ' is rebuilt on the target.
                    MergeCellsTable(Me.mTable, Me.mTable.Cells(row, col - 1), rngTarget)
                End If
                ' prevDataRow is Nothing on the first row, so nothing is merged upward across the
                ' top of the range.
                If prevDataRow IsNot Nothing Then
                    cellInfo = prevDataRow(col - selectedColBegin)
                    ' find indexes for current cell
                    targetArrayIndex = cellInfo(1)
                    inputArrayIndex = cellInfo(2)
                    ' The cell above came from the same source anchor, so the vertical merge is
                    ' rebuilt.
                    If tableTmp.Cells(targetArrayIndex, inputArrayIndex) = rngInput Then
                        MergeCellsTable(Me.mTable, Me.mTable.Cells(row - 1, col), rngTarget)
                    End If
                End If

                ' preserve info about current range
                prevInputRange = rngInput
            Next col

            ' Kept for the vertical merge check on the next row.
            prevDataRow = dataRow
        Next row

        ' The original is erased only now, because CopyFrom reads from it for every cell.
        tableTmp.Erase()

        ' after cloning was made, the current table is detached from AutoCAD database, so we need to append
        ' this entity
        ' Append output table to the current database.
        mDrawing.CurSpace(OpenMode.ForWrite).AppendEntity(Me.mTable)


        ' and add to active transaction
        mDrawing.Transaction.AddNewlyCreatedDBObject(Me.mTable, True)

        'Store the cloned table objectId, so that the output table will be highlighted again
        mTableID = Me.mTable.ObjectId

        If hasFormula Then
            Commons1.ThisEditor.WriteMessage(StringTable.GetString41())
        End If

        'Refresh Table for Autocad Version 2002
        Dim dispMat As Matrix3d = Matrix3d.Displacement(New Vector3d(1, 1, 1))
        ' Moving by (1,1,1) and back has zero net displacement and makes the table redraw.
        Me.mTable.TransformBy(dispMat)
        dispMat = Matrix3d.Displacement(New Vector3d(-1, -1, -1))
        Me.mTable.TransformBy(dispMat)
    End Sub

    ''' <summary>
    ''' Compares two rows by their original position
    ''' </summary>
    ''' <param name="x">First row item</param>
    ''' <param name="y">Second row item</param>
    ''' <returns></returns>
    Public Function CompareByLastValue(ByVal x As List(Of Object), ByVal y As List(Of Object)) As Integer
        Dim nIndex As Integer
        If x.Last > y.Last Then
            nIndex = 1
        ElseIf x.Last < y.Last Then
            nIndex = -1
        Else
            nIndex = 0
        End If
        Return nIndex
    End Function

    ''' <summary>
    ''' Compares all column values depending on the datatype based on the 
    ''' table column sort options
    ''' </summary>
    ''' <param name="x">First row item</param>
    ''' <param name="y">Second row item</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Performs different datatype sorting for each column
    ''' </remarks>
    Public Function CompareRows(ByVal x As List(Of Object), ByVal y As List(Of Object)) As Integer
        Dim selRangeTop As Integer
        Dim selRangeBtm As Integer
        Dim selRangeLeft As Integer
        Dim selRangeRight As Integer

        'Get Begin and End column of selected range
        Call Me.RangeSelector.GetRange(selRangeTop, selRangeBtm, selRangeLeft, selRangeRight)

        ' Grid rows are walked top to bottom, so row order is sort priority. Rows hidden because
        ' their column lies outside the range, and rows still set to the GetString34 option, add
        ' no criterion.
        For Each rowItem As DataGridViewRow In Me.SortGrid.Rows
            'Sort as row visible and set to none else it is not.
            If rowItem.Visible AndAlso rowItem.Cells(1).Value <> StringTable.GetString34() Then
                ' A sort option that matches the GetString42 pattern reverses every comparison for
                ' this column.
                Dim negVal As Boolean = rowItem.Cells(1).Value Like StringTable.GetString42()
                Dim index As Integer = rowItem.Tag
                ' This maps a table column to its position in dataRow. For example, with range
                ' columns 2 to 5 and Tag 4, element 2 is read.
                index -= selRangeLeft
                Dim val1 As String = x(index)(0).ToString
                Dim val2 As String = y(index)(0).ToString

                'Try to sort as numeric
                Dim num1, num2 As Double
                Dim numeric As Boolean
                num1 = Distof(val1, numeric)
                If numeric Then
                    num2 = Distof(val2, numeric)
                    If numeric Then
                        If num1 > num2 Then
                            Return IIf(negVal, -1, 1)
                        ElseIf num1 < num2 Then
                            Return IIf(negVal, 1, -1)
                        Else
                            ' Equal numbers fall through to the next sort column.
                            Continue For
                        End If
                    End If
                End If

                'Try to sort all the strings as pure alphabetical
1:              If My.Settings.NaturalSorting Then
                    'Cut off strings to sort clean alphanumerical strings without numerical start or end

                    'Cut off each string equally from the beginning as long they are equal and are not numeric
                    While val1 <> StringTable.GetString38() AndAlso val2 <> StringTable.GetString38()
                        Dim ch As String = val1.Substring(0, 1)
                        If IsNumeric(ch) OrElse ch <> val2.Substring(0, 1) Then
                            Exit While
                        End If
                        val1 = val1.Substring(1)
                        val2 = val2.Substring(1)
                    End While
                    'Cut off each string equally reversely from the end as long they are equal and are not numeric
                    While val1 <> StringTable.GetString38() AndAlso val2 <> StringTable.GetString38()
                        Dim ch As Char = val1.Last
                        If IsNumeric(ch) OrElse ch <> val2.Last Then
                            Exit While
                        End If
                        val1 = val1.Substring(0, val1.Length - 1)
                        val2 = val2.Substring(0, val2.Length - 1)
                    End While

                    'Compare numeric values
                    If IsNumeric(val1) AndAlso IsNumeric(val2) Then
                        Dim ivalWidth1, ivalWidth2 As Double
                        Try
                            ivalWidth1 = Val(val1)
                            ivalWidth2 = Val(val2)
                        Catch ex As System.Exception
                            ivalWidth1 = 0.0
                            ivalWidth2 = 0.0
                        End Try

                        If ivalWidth1 < ivalWidth2 Then
                            Return IIf(negVal, 1, -1)
                        ElseIf ivalWidth1 > ivalWidth2 Then
                            Return IIf(negVal, -1, 1)
                        Else
                            ' An equal numeric core falls through to the next sort column.
                            Continue For
                        End If
                    End If
                End If

                'Compare values as non case-sensitive string
                If val1.ToUpper < val2.ToUpper Then
                    Return IIf(negVal, 1, -1)
                ElseIf val1.ToUpper > val2.ToUpper Then
                    Return IIf(negVal, -1, 1)
                    'Compare values as case-sensitive string
                ElseIf val1 < val2 Then
                    Return IIf(negVal, 1, -1)
                ElseIf val1 > val2 Then
                    Return IIf(negVal, -1, 1)
                End If
            End If
        Next

        'ReturnValue
        Return CompareByLastValue(x, y)
    End Function

#End Region

#Region " Perform Selectrange and active table "
    Private Sub ActivateTable(ByVal section As Object, ByVal e As System.EventArgs) _
            Handles ActivateButton.Click

        Me.ActivateButton.Visible = LicenseStartup.ActiveLicense.EnterActivationKey(StringTable.GetString38(), 0) <> LicenseStartup.LicensedStatus

    End Sub

    Private Sub RefreshTable() Handles RangeSelector.ColumnsChanged, RangeSelector.RowsChanged
        ' Painting of the AutoCAD main window is frozen during Regen and released by passing
        ' IntPtr.Zero.
        LockWindowUpdate(acadApp.MainWindow.Handle)

        mTableID = Me.mTable.ObjectId
        Commons1.ThisEditor.Regen()

        LockWindowUpdate(IntPtr.Zero)
    End Sub
#End Region

End Class
End Namespace
