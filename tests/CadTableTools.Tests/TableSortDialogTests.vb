Imports System.Windows.Forms
Imports JTBW_AutoCAD
Imports Teigha.DatabaseServices
Imports Xunit

''' <summary>
''' Drives the sort dialog through its controls, with direction captions taken from md_Commands'
''' AscSortHeader and DescSortHeader, then reads back the table left in model space.
''' </summary>
Public Class TableSortDialogTests
    Inherits DrawingTest

    ''' <summary>
    ''' LoadTable gets the setup arguments from RunDialog. Then act works the open form, and its
    ''' result is returned.
    ''' </summary>
    Private Function Sort(id As ObjectId, act As Action(Of TableSortDialog)) As DialogResult
        Return RunDialog(Of TableSortDialog)(id, Sub(f, t, d) f.LoadTable(t, d), act)
    End Function

    ''' <summary>Sorts the rows below the header by column A in the given direction.</summary>
    Private Function SortBelowHeader(id As ObjectId, direction As String) As DialogResult
        ' Row 0, the header, stays out of the range. Grid row 0 is column A, and its cell 1 holds
        ' the direction.
        Return Sort(id, Sub(f)
                            f.RangeSelector.FirstRowBox.SelectedIndex = 1
                            Choose(f.SortMenu, f.SortColumnsGrid, 0, 1, direction)
                            f.OkButton.PerformClick()
                        End Sub)
    End Function

    <Fact>
    Public Sub TheGridHasARowPerColumnAndTheRangeLimitsRowsColumnsAndSubSelection()
        Dim id = AddTable({"h|h|h", "3|x|p", "1|y|q", "2|z|r"})
        Sort(id, Sub(f)
                     Assert.Equal({"A", "B", "C"}, f.SortColumnsGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
                     f.RangeSelector.FirstRowBox.SelectedIndex = 1
                     f.RangeSelector.FirstColumnBox.SelectedIndex = 1
                     ' The sub-selection must already cover rows 1–3 and columns 1–2 before OK.
                     ' Column A's grid row is hidden, and the column menu offers only B and C.
                     Dim range = ReadTable(id).SubSelection
                     Assert.Equal({1, 1, 3, 2}, {range.TopRow, range.LeftColumn, range.BottomRow, range.RightColumn})
                     Assert.False(f.SortColumnsGrid.Rows(0).Visible)
                     Assert.Equal({"B", "C"}, f.ColumnMenu.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
                     ' Sorting on C descending turns p, q, r into r, q, p and moves B along. A,
                     ' outside the range, keeps 3, 1, 2.
                     Choose(f.SortMenu, f.SortColumnsGrid, 2, 1, md_Commands.DescSortHeader)
                     f.OkButton.PerformClick()
                 End Sub)
        Assert.Equal({"h|h|h", "3|z|r", "1|y|q", "2|x|p"}, TableRows(ModelSpaceTables().Single()))
    End Sub

    <Fact>
    Public Sub TheMenusSetEachColumnsDirectionAndMoveAColumnUpInPriority()
        Dim id = AddTable({"h|h", "1|b", "2|a", "3|b", "1|a"})
        Sort(id, Sub(f)
                     f.RangeSelector.FirstRowBox.SelectedIndex = 1
                     Choose(f.SortMenu, f.SortColumnsGrid, 0, 1, md_Commands.DescSortHeader)
                     Choose(f.SortMenu, f.SortColumnsGrid, 1, 1, md_Commands.AscSortHeader)
                     ' Choosing B from the column menu on grid row 0 puts B first in priority.
                     Choose(f.ColumnMenu, f.SortColumnsGrid, 0, 0, "B")
                     Assert.Equal({"B", "A"}, f.SortColumnsGrid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
                     f.OkButton.PerformClick()
                 End Sub)
        ' B ascending puts the a rows before the b rows, and A descending orders each pair: 2|a,
        ' 1|a, 3|b, 1|b.
        Assert.Equal({"h|h", "2|a", "1|a", "3|b", "1|b"}, TableRows(ModelSpaceTables().Single()))
    End Sub

    <Fact>
    Public Sub SortOrdersNumbersAndFeetInchesByValueThenTextByCaseAndKeepsTiesInOrder()
        ' Giving row 8's empty first cell the number 0 makes it sort as a value.
        Dim id = AddTable({"h|h", "10|r1", "b|r2", "9|r3", "5'6""|r4", "B|r5", "a|r6", "b|r7", "|r8"}, Sub(t) t.Cells(8, 0).Value = 0.0)
        Assert.Equal(DialogResult.OK, SortBelowHeader(id, md_Commands.AscSortHeader))
        Dim sorted = ModelSpaceTables().Single()
        Assert.NotEqual(id, sorted)
        ' The values come first (0, 9, 10, then 5'6" = 66). Text follows with case ignored first
        ' and upper case ahead of lower, so B (r5) leads, and the equal b rows keep r2 before r7.
        ' The new table has a new id.
        Assert.Equal({"h|h", "0|r8", "9|r3", "10|r1", "5'6""|r4", "a|r6", "B|r5", "b|r2", "b|r7"}, TableRows(sorted))
        Assert.False(Global.CadTableTools.My.Settings.NaturalSorting)
    End Sub

    <Fact>
    Public Sub NaturalSortingOrdersTheNumbersInsideTextAndIsSaved()
        Dim id = AddTable({"h|h", "item10|b", "item9|x", "item10|a", "item1|y"})
        Try
            Sort(id, Sub(f)
                         f.RangeSelector.FirstRowBox.SelectedIndex = 1
                         Choose(f.SortMenu, f.SortColumnsGrid, 0, 1, md_Commands.AscSortHeader)
                         Choose(f.SortMenu, f.SortColumnsGrid, 1, 1, md_Commands.AscSortHeader)
                         ' Item numbers are compared as numbers: item1, item9, item10. Column B,
                         ' ascending, splits the two item10 rows.
                         f.NaturalSortCheck.Checked = True
                         f.OkButton.PerformClick()
                     End Sub)
            Assert.True(Global.CadTableTools.My.Settings.NaturalSorting)
        Finally
            ' This is reset so that other tests still see False.
            Global.CadTableTools.My.Settings.NaturalSorting = False
        End Try
        Assert.Equal({"h|h", "item1|y", "item9|x", "item10|a", "item10|b"}, TableRows(ModelSpaceTables().Single()))
    End Sub

    <Fact>
    Public Sub MergedCellsAreMergedAgainWhereTheyLand()
        Dim id = AddTable({"h|h|h", "2|m|", "1|p|q"}, Sub(t) t.MergeCells(CellRange.Create(t, 1, 1, 1, 2)))
        SortBelowHeader(id, md_Commands.AscSortHeader)
        Dim sorted = ReadTable(ModelSpaceTables().Single())
        ' The B–C merge leaves row 1 and is rebuilt at row 2, where its row lands, with m kept in
        ' column 1.
        Assert.Null(sorted.Cells(1, 2).GetMergeRange())
        Dim merge = sorted.Cells(2, 2).GetMergeRange()
        Assert.Equal({2, 1, 2, 2}, {merge.TopRow, merge.LeftColumn, merge.BottomRow, merge.RightColumn})
        Assert.Equal("1|p|q", TableRows(sorted.ObjectId)(1))
        Assert.Equal("m", sorted.Cells(2, 1).Value)
    End Sub

    <Fact>
    Public Sub BlockCellsSortByTheirFirstVisibleAttribute()
        Dim block As New BlockTableRecord()
        Doc.Database.AddDBObject(block)
        Dim constant = block.AppendEntity(New AttributeDefinition With {.Constant = True})
        Dim hidden = block.AppendEntity(New AttributeDefinition With {.Visible = False})
        Dim shown = block.AppendEntity(New AttributeDefinition())
        ' The constant and the hidden attributes would keep the rows in order. Only the shown one
        ' (K2, K1) reverses them.
        Dim id = AddTable({"h|h", "|f", "|s"}, Sub(t)
                                                   For Each r In {1, 2}
                                                       t.Cells(r, 0).BlockTableRecordId = block.ObjectId
                                                       t.Cells(r, 0).SetBlockAttributeValue(constant, If(r = 1, "A", "Z"))
                                                       t.Cells(r, 0).SetBlockAttributeValue(hidden, If(r = 1, "a", "z"))
                                                       t.Cells(r, 0).SetBlockAttributeValue(shown, If(r = 1, "K2", "K1"))
                                                   Next
                                               End Sub)
        SortBelowHeader(id, md_Commands.AscSortHeader)
        Dim sorted = ReadTable(ModelSpaceTables().Single())
        Assert.Equal({"K1", "K2"}, {sorted.Cells(1, 0).GetBlockAttributeValue(shown), sorted.Cells(2, 0).GetBlockAttributeValue(shown)})
        Assert.Equal(block.ObjectId, sorted.Cells(1, 0).BlockTableRecordId)
        ' Column B's text moves with its row, so s now comes before f.
        Assert.Equal({"h|h", "|s", "|f"}, TableRows(sorted.ObjectId))
    End Sub

    <Fact>
    Public Sub ALockedCellIsRefusedWithAMessageAndTheTableStays()
        Dim id = AddTable({"h|h", "2|a", "1|b"}, Sub(t) t.Cells(2, 1).State = CellStates.ContentLocked)
        Dim captions As List(Of String) = Nothing
        Sort(id, Sub(f)
                     f.RangeSelector.FirstRowBox.SelectedIndex = 1
                     Choose(f.SortMenu, f.SortColumnsGrid, 0, 1, md_Commands.AscSortHeader)
                     Using watcher As New ModalWatcher(f)
                         f.OkButton.PerformClick()
                         captions = watcher.Captions
                     End Using
                 End Sub)
        ' At least one message is expected. No new table appears, and the rows are unchanged.
        Assert.NotEmpty(captions)
        Assert.Equal({id}, ModelSpaceTables())
        Assert.Equal({"h|h", "2|a", "1|b"}, TableRows(id))
    End Sub

    <Fact>
    Public Sub CloseEndsWithAbortAndLeavesTheTable()
        Dim id = AddTable({"h", "2", "1"})
        ' Closing gives Abort and applies nothing.
        Assert.Equal(DialogResult.Abort, Sort(id, Sub(f)
                                                      Choose(f.SortMenu, f.SortColumnsGrid, 0, 1, md_Commands.AscSortHeader)
                                                      f.CancelButton.PerformClick()
                                                  End Sub))
        Assert.Equal({id}, ModelSpaceTables())
        Assert.Equal({"h", "2", "1"}, TableRows(id))
    End Sub

    <Fact>
    Public Sub ActivateAsksTheLicenceWhichRefusesSoTheButtonStays()
        Call New StartUp().Initialize()
        Dim id = AddTable({"h", "1"})
        RunDialog(Of TableSortDialog)(id,
            Sub(f, t, d)
                ' Activate is shown when the status differs from LicensedStatus. It is expected to
                ' still be visible after a click.
                If md_Commands.JTBW_License.Licensed(False, False, True) <> md_Commands.LicensedResult Then f.ActivateButton.Visible = True
                f.LoadTable(t, d)
            End Sub,
            Sub(f)
                f.ActivateButton.PerformClick()
                Assert.True(f.ActivateButton.Visible)
                f.CancelButton.PerformClick()
            End Sub)
    End Sub

    <Fact>
    Public Sub TheSubSelectionIsClearedOnceThePickFirstSelectionLosesTheTable()
        Dim id = AddTable({"h", "2", "1"})
        Doc.Editor.SetImpliedSelection({id})
        Sort(id, Sub(f)
                     f.RangeSelector.FirstRowBox.SelectedIndex = 1
                     f.CancelButton.PerformClick()
                 End Sub)
        ' Even after Cancel, mTableID holds the loaded table, and the range change has left a
        ' sub-selection on it.
        Assert.Equal(id, md_Commands.mTableID)
        AddHandler Commons1.ThisDocument().ImpliedSelectionChanged, AddressOf md_Commands.eClearSubSelection
        ' A selection that names the table twice still counts as holding it, but an empty one
        ' clears the sub-selection.
        Doc.Editor.SetImpliedSelection({id, id})
        Assert.NotNull(ReadTable(id).SubSelection)
        Doc.Editor.SetImpliedSelection({})
        Assert.Null(ReadTable(id).SubSelection)

        ' After that first clearing, a new sub-selection survives the table leaving the selection
        ' again.
        ReadTable(id).SubSelection = CellRange.Create(ReadTable(id), 1, 0, 2, 0)
        Doc.Editor.SetImpliedSelection({id})
        Doc.Editor.SetImpliedSelection({})
        Assert.NotNull(ReadTable(id).SubSelection)
    End Sub
End Class
