Imports App.Strings
Imports Autodesk.AutoCAD.DatabaseServices
Imports JTBW_AutoCAD
Imports Licensing
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Drives the sort dialog through its controls. AddTable takes one string per row with the cells
''' split at the bar, and TableRows reads rows back in the same form.
''' </summary>
Public Class SortColumnsFormTests
    Inherits DrawingTest

    Private Shared ReadOnly NoSort As String = StringTable.GetString34()
    ''' <summary>
    ''' Of the captions GetString35 and GetString36, the one matching the GetString42 pattern is
    ''' taken as descending and the other as ascending.
    ''' </summary>
    Private Shared ReadOnly Descending As String = If(StringTable.GetString35() Like StringTable.GetString42(), StringTable.GetString35(), StringTable.GetString36())
    Private Shared ReadOnly Ascending As String = If(Descending = StringTable.GetString35(), StringTable.GetString36(), StringTable.GetString35())

    ''' <summary>
    ''' RunDialog's setup hands its arguments straight to LoadTable. Then act drives the open form,
    ''' and the dialog's result comes back.
    ''' </summary>
    Private Function Sort(id As ObjectId, act As Action(Of SortColumnsForm)) As DialogResult
        Return RunDialog(Of SortColumnsForm)(id, Sub(f, t, d) f.LoadTable(t, d), act)
    End Function

    ''' <summary>Sorts the rows below the header by column A in the given direction.</summary>
    Private Function SortBelowHeader(id As ObjectId, direction As String) As DialogResult
        ' Start index 1 leaves row 0, the header, out of the range. Grid row 0 stands for column
        ' A, and its cell 1 takes the direction.
        Return Sort(id, Sub(f)
                            f.RangeSelector.FirstRowBox.SelectedIndex = 1
                            Choose(f.SortMenu, f.SortGrid, 0, 1, direction)
                            f.OkButton.PerformClick()
                        End Sub)
    End Function

    <Fact>
    Public Sub TheGridHasARowPerColumnAndTheRangeLimitsRowsColumnsAndSubSelection()
        Dim id = AddTable({"h|h|h", "3|x|p", "1|y|q", "2|z|r"})
        Sort(id, Sub(f)
                     Assert.Equal({"A", "B", "C"}, f.SortGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
                     f.RangeSelector.FirstRowBox.SelectedIndex = 1
                     f.RangeSelector.FirstColumnBox.SelectedIndex = 1
                     ' Moving the range start to row 1 and column 1 must update the table's
                     ' sub-selection at once, to rows 1–3 and columns 1–2. It also hides column
                     ' A's grid row and drops A from the column menu.
                     Dim range = ReadTable(id).SubSelection
                     Assert.Equal({1, 1, 3, 2}, {range.TopRow, range.LeftColumn, range.BottomRow, range.RightColumn})
                     Assert.False(f.SortGrid.Rows(0).Visible)
                     Assert.Equal({"B", "C"}, f.ColumnMenu.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
                     ' Sorting on C descending puts p, q, r in the order r, q, p and carries B
                     ' with them. A lies outside the range, so it keeps 3, 1, 2.
                     Choose(f.SortMenu, f.SortGrid, 2, 1, Descending)
                     f.OkButton.PerformClick()
                 End Sub)
        Assert.Equal({"h|h|h", "3|z|r", "1|y|q", "2|x|p"}, TableRows(ModelSpaceTables().Single()))
    End Sub

    <Fact>
    Public Sub TheMenusSetEachColumnsDirectionAndMoveAColumnUpInPriority()
        Dim id = AddTable({"h|h", "1|b", "2|a", "3|b", "1|a"})
        Sort(id, Sub(f)
                     f.RangeSelector.FirstRowBox.SelectedIndex = 1
                     Choose(f.SortMenu, f.SortGrid, 0, 1, Descending)
                     Choose(f.SortMenu, f.SortGrid, 1, 1, Ascending)
                     ' After A is set descending and B ascending, B is moved to the top of the
                     ' priority list.
                     Choose(f.ColumnMenu, f.SortGrid, 0, 0, "B")
                     Assert.Equal({"B", "A"}, f.SortGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
                     f.OkButton.PerformClick()
                 End Sub)
        ' Sorting on B ascending puts the a rows (2, 1) before the b rows (1, 3). A descending
        ' then orders each group, giving 2|a, 1|a, 3|b, 1|b.
        Assert.Equal({"h|h", "2|a", "1|a", "3|b", "1|b"}, TableRows(ModelSpaceTables().Single()))
    End Sub

    <Fact>
    Public Sub SortOrdersNumbersAndFeetInchesByValueThenTextByCaseAndKeepsTiesInOrder()
        ' The empty first cell of row 8 is given the number 0, so it sorts as a value.
        Dim id = AddTable({"h|h", "10|r1", "b|r2", "9|r3", "5'6""|r4", "B|r5", "a|r6", "b|r7", "|r8"}, Sub(t) t.Cells(8, 0).Value = 0.0)
        Assert.Equal(DialogResult.OK, SortBelowHeader(id, Ascending))
        Dim sorted = ModelSpaceTables().Single()
        Assert.NotEqual(id, sorted)
        ' Numbers and feet-inches come first, by value: 0, 9, 10, then 5'6" as 66. Text follows
        ' with case ignored first and upper case ahead of lower, so B (r5) passes b (r2), while
        ' the equal b rows keep r2 before r7. An applied sort builds a new table, so the id
        ' changes.
        Assert.Equal({"h|h", "0|r8", "9|r3", "10|r1", "5'6""|r4", "a|r6", "B|r5", "b|r2", "b|r7"}, TableRows(sorted))
        Assert.False(Global.My.Settings.NaturalSorting)
    End Sub

    <Fact>
    Public Sub NaturalSortingOrdersTheNumbersInsideTextAndIsSaved()
        Dim id = AddTable({"h|h", "item10|b", "item9|x", "item10|a", "item1|y"})
        Try
            Sort(id, Sub(f)
                         f.RangeSelector.FirstRowBox.SelectedIndex = 1
                         Choose(f.SortMenu, f.SortGrid, 0, 1, Ascending)
                         Choose(f.SortMenu, f.SortGrid, 1, 1, Ascending)
                         ' Natural sorting orders item1, item9, item10 by their numbers. The two
                         ' item10 rows fall to column B ascending, so a comes before b.
                         f.NaturalSortingCheck.Checked = True
                         f.OkButton.PerformClick()
                     End Sub)
            Assert.True(Global.My.Settings.NaturalSorting)
        Finally
            ' This is reset in Finally because other tests expect the saved setting to be False.
            Global.My.Settings.NaturalSorting = False
        End Try
        Assert.Equal({"h|h", "item1|y", "item9|x", "item10|a", "item10|b"}, TableRows(ModelSpaceTables().Single()))
    End Sub

    <Fact>
    Public Sub MergedCellsAreMergedAgainWhereTheyLand()
        Dim id = AddTable({"h|h|h", "2|m|", "1|p|q"}, Sub(t) t.MergeCells(CellRange.Create(t, 1, 1, 1, 2)))
        SortBelowHeader(id, Ascending)
        Dim sorted = ReadTable(ModelSpaceTables().Single())
        ' Row 1 merged B and C and moves to row 2. The merge must follow it: gone from row 1,
        ' present at row 2 over columns 1–2, with m still in column 1.
        Assert.Null(sorted.Cells(1, 2).GetMergeRange())
        Dim merge = sorted.Cells(2, 2).GetMergeRange()
        Assert.Equal({2, 1, 2, 2}, {merge.TopRow, merge.LeftColumn, merge.BottomRow, merge.RightColumn})
        Assert.Equal("1|p|q", TableRows(sorted.ObjectId)(1))
        Assert.Equal("m", sorted.Cells(2, 1).Value)
    End Sub

    <Fact>
    Public Sub BlockCellsSortByTheirFirstVisibleAttributeAndFieldsAreReported()
        Dim block As New BlockTableRecord()
        Doc.Database.AddDBObject(block)
        Dim constant = block.AppendEntity(New AttributeDefinition With {.Constant = True})
        Dim hidden = block.AppendEntity(New AttributeDefinition With {.Visible = False})
        Dim shown = block.AppendEntity(New AttributeDefinition())
        Dim field = Doc.Database.AddDBObject(New Field())
        ' Both rows share one block. The constant and the hidden attribute would keep the rows in
        ' order, but the shown one (K2, then K1) swaps them, which shows which attribute is the
        ' key.
        Dim id = AddTable({"h|h", "|f", "|s"}, Sub(t)
                                                   For Each r In {1, 2}
                                                       t.Cells(r, 0).BlockTableRecordId = block.ObjectId
                                                       t.Cells(r, 0).SetBlockAttributeValue(constant, If(r = 1, "A", "Z"))
                                                       t.Cells(r, 0).SetBlockAttributeValue(hidden, If(r = 1, "a", "z"))
                                                       t.Cells(r, 0).SetBlockAttributeValue(shown, If(r = 1, "K2", "K1"))
                                                   Next
                                                   t.Cells(1, 1).FieldId = field
                                               End Sub)
        SortBelowHeader(id, Ascending)
        Dim sorted = ReadTable(ModelSpaceTables().Single())
        Assert.Equal({"K1", "K2"}, {sorted.Cells(1, 0).GetBlockAttributeValue(shown), sorted.Cells(2, 0).GetBlockAttributeValue(shown)})
        Assert.Equal(block.ObjectId, sorted.Cells(1, 0).BlockTableRecordId)
        ' The field on row 1, column 1 travels with its row to row 2. Sorting it is expected to
        ' write the GetString41 text to the command line.
        Assert.Equal(field, sorted.Cells(2, 1).FieldId)
        Assert.Contains(StringTable.GetString41(), CommandLine.ToString())
    End Sub

    <Fact>
    Public Sub ALockedCellIsRefusedWithAMessageAndTheTableStays()
        ' With a cell locked in a row the sort would move, OK must show exactly one message, make
        ' no new table and leave the rows in place.
        Dim id = AddTable({"h|h", "2|a", "1|b"}, Sub(t) t.Cells(2, 1).State = CellStates.ContentLocked)
        Dim captions As List(Of String) = Nothing
        Sort(id, Sub(f)
                     f.RangeSelector.FirstRowBox.SelectedIndex = 1
                     Choose(f.SortMenu, f.SortGrid, 0, 1, Ascending)
                     Using watcher As New ModalWatcher(f)
                         f.OkButton.PerformClick()
                         captions = watcher.Captions
                     End Using
                 End Sub)
        Assert.Single(captions)
        Assert.Equal({id}, ModelSpaceTables())
        Assert.Equal({"h|h", "2|a", "1|b"}, TableRows(id))
    End Sub

    <Fact>
    Public Sub CloseEndsWithAbortAndLeavesTheTable()
        Dim id = AddTable({"h", "2", "1"})
        ' Cancel ends with Abort, not Cancel, and the direction already chosen is not applied.
        Assert.Equal(DialogResult.Abort, Sort(id, Sub(f)
                                                      Choose(f.SortMenu, f.SortGrid, 0, 1, Ascending)
                                                      f.CancelButton.PerformClick()
                                                  End Sub))
        Assert.Equal({id}, ModelSpaceTables())
        Assert.Equal({"h", "2", "1"}, TableRows(id))
    End Sub

    <Fact>
    Public Sub ActivateAsksTheLicenceWhichRefusesSoTheButtonStays()
        Call New StartUp().Initialize()
        Dim id = AddTable({"h", "1"})
        RunDialog(Of SortColumnsForm)(id,
            Sub(f, t, d)
                ' This acts as a caller that shows Activate when the licence status differs from
                ' LicensedStatus. After a click the button is expected to stay visible.
                If LicenseStartup.ActiveLicense.Licensed(False, False, True) <> LicenseStartup.LicensedStatus Then f.ActivateButton.Visible = True
                f.LoadTable(t, d)
            End Sub,
            Sub(f)
                f.ActivateButton.PerformClick()
                Assert.True(f.ActivateButton.Visible)
                f.CancelButton.PerformClick()
            End Sub)
    End Sub

    <Fact>
    Public Sub TheSubSelectionIsClearedOnceThePickFirstSelectionLosesTheSortedTable()
        Dim id = AddTable({"h", "2", "1"})
        Doc.Editor.SetImpliedSelection({id})
        SortBelowHeader(id, Ascending)
        ' After the sort, mTableID holds the new table, the only one left in model space.
        Dim sorted = md_Commands.mTableID
        Assert.Equal(ModelSpaceTables().Single(), sorted)
        ' Re-selecting the table keeps its sub-selection, and an empty selection clears it.
        AddHandler Commons1.ThisDocument().ImpliedSelectionChanged, AddressOf md_Commands.eClearSubSelection
        Doc.Editor.SetImpliedSelection({sorted})
        Assert.NotNull(ReadTable(sorted).SubSelection)
        Doc.Editor.SetImpliedSelection({})
        Assert.Null(ReadTable(sorted).SubSelection)

        ' After that clearing, a fresh sub-selection survives a selection of the original id,
        ' which is no longer in model space.
        ReadTable(sorted).SubSelection = CellRange.Create(ReadTable(sorted), 1, 0, 2, 0)
        Doc.Editor.SetImpliedSelection({id})
        Assert.NotNull(ReadTable(sorted).SubSelection)
    End Sub
End Class
