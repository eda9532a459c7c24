Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Lets the user pick a first and last row and column from four lists, and keeps the table's
''' SubSelection equal to the chosen range.
''' </summary>
Public Class ucSelectRange

    Private TblDB As Table
    Private TopRow As Integer
    Private BottomRow As Integer
    Private StartCol As Integer
    Private EndCol As Integer

    Public Event ColumnsChanged()
    Public Event RowsChanged()
    ''' <summary>
    ''' Setting SelectedIndex fires the change handlers, so this flag stops them from writing the
    ''' sub-selection and raising events while InitInput fills the lists.
    ''' </summary>
    Private Loading As Boolean


    ''' <summary>
    ''' All four values are zero-based indices into the table.
    ''' </summary>
    Public Sub GetRange(Optional ByRef Row1 As Integer = 0, Optional ByRef Row2 As Integer = 0, Optional ByRef Col1 As Integer = 0, Optional ByRef Col2 As Integer = 0)
        Row1 = TopRow
        Row2 = BottomRow
        Col1 = StartCol
        Col2 = EndCol
    End Sub

    ''' <summary>
    ''' Starts from the table's current sub-selection. If reading it throws, it falls back to the
    ''' last row and column, while the top row and start column keep their values (0 on first use),
    ''' and writes and announces that range. It then fills the lists with one-based row numbers and
    ''' column letters.
    ''' </summary>
    Public Sub InitInput(ByVal iTable As Table)
        TblDB = iTable
        Loading = True
        Try
            Dim s = TblDB.SubSelection
            StartCol = s.LeftColumn
            EndCol = s.RightColumn
            TopRow = s.TopRow
            BottomRow = s.BottomRow
        Catch ex As System.Exception
            EndCol = TblDB.Columns.Count - 1
            BottomRow = TblDB.Rows.Count - 1
            Loading = False
            SetSubSelection()
            RaiseEvent ColumnsChanged()
            RaiseEvent RowsChanged()
            Loading = True
        End Try
        Dim i As Integer
        For i = 0 To TblDB.Rows.Count - 1
            FirstRowBox.Items.Add(i + 1)
        Next i
        For i = 0 To TblDB.Columns.Count - 1
            FirstColumnBox.Items.Add(md_Commands.IntegerToHeader(i))
        Next i
        ' These assignments run the first-list handlers, which fill the second lists and select
        ' the current end row and column.
        FirstRowBox.SelectedIndex = TopRow
        FirstColumnBox.SelectedIndex = StartCol
        Loading = False
    End Sub

    ''' <summary>
    ''' The second list holds only columns from StartCol onward, so its index is offset: StartCol 2
    ''' and EndCol 5 give a list starting at "C" with index 3 selecting "F". EndCol is raised to
    ''' StartCol if the new start passes it.
    ''' </summary>
    Private Sub FirstColumnBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstColumnBox.SelectedIndexChanged
        StartCol = FirstColumnBox.SelectedIndex
        SecondColumnBox.Items.Clear()
        For i As Integer = 0 To TblDB.Columns.Count - 1
            If i >= StartCol Then
                SecondColumnBox.Items.Add(md_Commands.IntegerToHeader(i))
            End If
        Next i
        If EndCol < StartCol Then EndCol = StartCol
        SecondColumnBox.SelectedIndex = EndCol - StartCol
        If Not Loading Then
            SetSubSelection()
            RaiseEvent ColumnsChanged()
        End If
    End Sub
    Private Sub SetSubSelection()

        ' The corners are given as top row and left column, then bottom row and right column.
        Dim newRange = CellRange.Create(TblDB, TopRow, StartCol, BottomRow, EndCol)
        TblDB.SubSelection = newRange
    End Sub

    ''' <summary>
    ''' Same scheme as the column lists, but the second list shows one-based row numbers from TopRow
    ''' onward.
    ''' </summary>
    Private Sub FirstRowBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstRowBox.SelectedIndexChanged
        TopRow = FirstRowBox.SelectedIndex
        SecondRowBox.Items.Clear()
        For i As Integer = 0 To TblDB.Rows.Count - 1
            If i >= TopRow Then
                SecondRowBox.Items.Add(i + 1)
            End If
        Next i
        If BottomRow < TopRow Then BottomRow = TopRow
        SecondRowBox.SelectedIndex = BottomRow - TopRow
        If Not Loading Then
            SetSubSelection()
            RaiseEvent RowsChanged()
        End If
    End Sub


    Private Sub SecondColumnBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecondColumnBox.SelectedIndexChanged
        ' Adds StartCol back to turn the list position into a column index.
        EndCol = SecondColumnBox.SelectedIndex + StartCol
        If Not Loading Then
            SetSubSelection()
            RaiseEvent ColumnsChanged()
        End If
    End Sub

    Private Sub SecondRowBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecondRowBox.SelectedIndexChanged
        ' Adds TopRow back to turn the list position into a row index.
        BottomRow = SecondRowBox.SelectedIndex + TopRow
        If Not Loading Then
            SetSubSelection()
            RaiseEvent RowsChanged()
        End If
    End Sub
End Class
