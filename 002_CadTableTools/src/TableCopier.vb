Imports Teigha.DatabaseServices
Imports JTBW_AutoCAD

Module TableCopier

    ''' <summary>
    ''' Unmerges every merged area within the given bounds on mTable.
    ''' </summary>
    Private Sub ClearMerge(ByVal rowMin As Integer, ByVal rowMax As Integer, ByVal columnMin As Integer, ByVal columnMax As Integer, ByVal mTable As Table)
        mTable.UnmergeCells(CellRange.Create(mTable, rowMin, columnMin, rowMax, columnMax))
    End Sub

    ''' <summary>
    ''' sortedRows holds one entry per row of the selected range, in the new order. Each entry
    ''' holds one item per column, where item(1) and item(2) are the source row and column in
    ''' the original table. The clone replaces the original through the ByRef targetTable, and
    ''' the original is erased at the end.
    ''' </summary>
    Public Sub PasteTableCells(ByVal sortedRows As List(Of Object), ByRef targetTable As Table, ByRef drawing As AcadDrawing, ByVal rangeSelector As ucSelectRange)

        Dim i, j As Integer

        'Variables per emmagetzemar el range total afectat per l'Ordenació
        Dim mRowMin, mRowMax, mColumnMin, mColumnMax As Integer

        'Parent de la taula en el qual es copiaran les cel·les per ordenar i 
        'l'original per realitzar la comparació
        Dim tOriginal As Table = targetTable

        rangeSelector.GetRange(mRowMin, mRowMax, mColumnMin, mColumnMax)

        'pq la taula no te l'esquerdana per les repeticions que faiem per merge
        ClearMerge(mRowMin, mRowMax, mColumnMin, mColumnMax, targetTable)

        'Obtenim la taula original sense els merge fets al taula temporal (nomes les files i columnes necesaries)

        targetTable = CloneTable(tOriginal, drawing)
        ' If cloning fails, targetTable points back at the original. The unmerge above stays
        ' on it, and the caller's transaction decides whether it persists.
        If targetTable Is Nothing Then
            targetTable = tOriginal
            md_Commands.MessageBoxShow("")
            Exit Sub
        End If

        Dim liOriginal As List(Of Object)
        Dim originalCell As Object
        Dim sourceRow, sourceColumn As Integer

        Dim originalRange, newRange As CellRange
        Dim previousRange As CellRange
        Dim previousRow As Object = Nothing

        For i = mRowMin To mRowMax
            sourceRow = i - mRowMin
            liOriginal = sortedRows(sourceRow)
            previousRange = Nothing

            For j = mColumnMin To mColumnMax
                sourceColumn = j - mColumnMin
                originalCell = liOriginal(sourceColumn)
                ' sourceRow and sourceColumn are reused here: from this point they hold the
                ' original cell's position, not the offset into sortedRows.
                sourceRow = originalCell(1) : sourceColumn = originalCell(2)
                newRange = targetTable.Cells.Item(i, j)
                originalRange = tOriginal.Cells(sourceRow, sourceColumn)

                ' Row height is set once per cell, so the source row of the rightmost cell in
                ' the range decides the final height.
                targetTable.Rows(i).Height = tOriginal.Rows(sourceRow).Height
                Try
                    'Copiem la cel·la original a la sortida
                    CopyCellFormat(drawing, originalRange, newRange)

                Catch ex As Exception
                    LogMessage("" & ex.Message & "" & sourceRow.ToString & "," & sourceColumn.ToString)
                End Try

                ' Merges this cell with its left neighbour when both came from the same source
                ' range.
                If previousRange = originalRange Then
                    MergeCellPair(targetTable, targetTable.Cells.Item(i, j - 1), targetTable.Cells.Item(i, j))
                End If
                ' Does the same vertically, against the cell placed in the row above from the
                ' previous sorted entry.
                If Not previousRow Is Nothing Then
                    originalCell = previousRow(j - mColumnMin)
                    sourceRow = originalCell(1) : sourceColumn = originalCell(2)

                    If tOriginal.Cells(sourceRow, sourceColumn) = originalRange Then
                        MergeCellPair(targetTable, targetTable.Cells.Item(i - 1, j), targetTable.Cells.Item(i, j))
                    End If
                End If
                previousRange = originalRange
            Next
            previousRow = liOriginal
        Next

        'Esborrem la taula original
        tOriginal.Erase(True)
    End Sub

    ''' <summary>
    ''' Builds a copy of the table with the same size, position, direction, column widths, row
    ''' heights, merges and cell contents. Returns Nothing as soon as any cell is
    ''' content-locked, content read-only or format-locked. That return happens before
    ''' AppendEntity, so nothing is added to the drawing in that case.
    ''' </summary>
    Public Function CloneTable(ByVal tableOriginal As Table, ByVal drawing As AcadDrawing) As Table

        Dim TableNew As New Table
        Dim originalRange, newRange As CellRange

        'Realitzem una taula temporal 

        TableNew.UpgradeOpen()
        ' SetSize must come first, because the width and height loops index Columns(i) and
        ' Rows(i).
        TableNew.SetSize(tableOriginal.Rows.Count, tableOriginal.Columns.Count)
        TableNew.Position = tableOriginal.Position
        TableNew.Direction = tableOriginal.Direction

        'Posem l'amplada de les columnes i files de la original
        Dim i, j As Integer

        For i = 0 To tableOriginal.Columns.Count - 1
            TableNew.Columns(i).Width = tableOriginal.Columns(i).Width
        Next

        For i = 0 To tableOriginal.Rows.Count - 1
            TableNew.Rows(i).Height = tableOriginal.Rows(i).Height
        Next

        'Copia les cel·les, sortir del SUB vol dir -> ERROR
        For i = 0 To tableOriginal.Rows.Count - 1
            For j = 0 To tableOriginal.Columns.Count - 1

                originalRange = tableOriginal.Cells(i, j)

                If (originalRange.State And CellStates.ContentLocked) <> 0 _
                    OrElse (originalRange.State And CellStates.ContentReadOnly) <> 0 _
                    OrElse (originalRange.State And CellStates.FormatLocked) <> 0 Then
                    MessageBox.Show("", "")
                    Return Nothing
                End If

                newRange = TableNew.Cells.Item(i, j)

                ' Every cell inside a merged area reaches this branch, so the same range is
                ' merged again once per member cell.
                If originalRange.IsMerged = True Then
                    'Obtenim els rangs de la cel·la orginal
                    Dim oldRange As CellRange = tableOriginal.Cells(i, j).GetMergeRange()

                    'Juntem la cel·la al nou pare
                    Dim mRange As CellRange = CellRange.Create(TableNew, oldRange.TopRow, oldRange.LeftColumn, oldRange.BottomRow, oldRange.RightColumn)

                    'Definim el merge a la nova taula
                    TableNew.MergeCells(mRange)
                    mRange.Alignment = oldRange.Alignment
                End If

                Try
                    'Copiem la cel.la original a la nova taula
                    CopyCellFormat(drawing, originalRange, newRange)
                Catch ex As Exception
                    LogMessage("" & i.ToString & "" & j.ToString & "" & ex.Message)
                End Try
            Next
        Next

        LogMessage("")
        'Afegim la taula temporal al DrawingSpace actiu
        drawing.CurSpace(OpenMode.ForWrite).AppendEntity(TableNew)
        drawing.Transaction.AddNewlyCreatedDBObject(TableNew, True)

        Return TableNew

    End Function

    ''' <summary>
    ''' Widens the ByRef bounds to cover every cell of rangeCell plus any merged area those
    ''' cells belong to. A negative mRowMin means no bounds yet, so callers start all four
    ''' values at -1. For example, cell (2,3) inside a merge over rows 1–2 and columns 3–4 gives
    ''' rows 1–2 and columns 3–4.
    ''' </summary>
    Public Sub GetRangeBounds(ByVal rangeCell As CellRange, ByRef mRowMin As Integer, ByRef mRowMax As Integer, ByRef mColumnMin As Integer, ByRef mColumnMax As Integer)
        Dim mRow, mColumn As Integer
        Dim mCell As Cell
        Dim mRowMinCell As Integer
        Dim mRowMaxCell As Integer
        Dim mColumnMinCell As Integer
        Dim mColumnMaxCell As Integer

        'Tenim en compte un rang de cel·les en les que es pot fer un merge o unmerge
        'els extrems són els corresponents a la cel·la de dalt a l'esquerra (TopRow,LeftColumn) fins a la 
        'cel·la inferior dreta (BottomRow,RightColumn)
        'Cal tenir en compte que a la fila Top i a la columna Left, ens fem enrera de dalt a dalt per tal d'obtenir
        'realment el rang real de merge de les cel·les
        For mRow = Math.Min(rangeCell.TopRow, rangeCell.BottomRow) To Math.Max(rangeCell.TopRow, rangeCell.BottomRow)
            For mColumn = Math.Min(rangeCell.LeftColumn, rangeCell.RightColumn) To Math.Max(rangeCell.LeftColumn, rangeCell.RightColumn)
                mCell = rangeCell.ParentTable.Cells(mRow, mColumn)
                If mCell.GetMergeRange Is Nothing Then
                    mRowMinCell = mRow
                    mRowMaxCell = mRow
                    mColumnMinCell = mColumn
                    mColumnMaxCell = mColumn
                Else
                    mRowMinCell = mCell.GetMergeRange.TopRow
                    mRowMaxCell = mCell.GetMergeRange.BottomRow
                    mColumnMinCell = mCell.GetMergeRange.LeftColumn
                    mColumnMaxCell = mCell.GetMergeRange.RightColumn
                End If
                If mRowMin < 0 Then
                    mRowMin = Math.Min(mRowMaxCell, mRowMinCell)
                    mColumnMin = Math.Min(mColumnMaxCell, mColumnMinCell)
                Else
                    mRowMin = Math.Min(mRowMin, mRowMinCell)
                    mRowMin = Math.Min(mRowMin, mRowMaxCell)
                    mColumnMin = Math.Min(mColumnMin, mColumnMinCell)
                    mColumnMin = Math.Min(mColumnMin, mColumnMaxCell)
                End If
                mRowMax = Math.Max(mRowMax, mRowMinCell)
                mRowMax = Math.Max(mRowMax, mRowMaxCell)
                mColumnMax = Math.Max(mColumnMax, mColumnMinCell)
                mColumnMax = Math.Max(mColumnMax, mColumnMaxCell)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Merges the smallest rectangle covering both ranges and any merges they touch, then
    ''' centres it. For example, outer (4,2) already merged over rows 3–4 in column 2, plus
    ''' inner (4,3), merges rows 3–4 and columns 2–3. A MergeCells error is only written to the
    ''' command line, and the computed range is returned either way.
    ''' </summary>
    Public Function MergeCellPair(ByVal mTable As Table, ByVal mOuterRange As CellRange, ByVal mInnerRange As CellRange) As CellRange
        Dim mRowMin As Integer = -1
        Dim mRowMax As Integer = -1
        Dim mColumnMin As Integer = -1
        Dim mColumnMax As Integer = -1

        'Obtenim el rang total on es deu realitzar la operació de merge o unmerge
        GetRangeBounds(mOuterRange, mRowMin, mRowMax, mColumnMin, mColumnMax)
        GetRangeBounds(mInnerRange, mRowMin, mRowMax, mColumnMin, mColumnMax)

        Dim newRange = CellRange.Create(mTable, mRowMin, mColumnMin, mRowMax, mColumnMax)
        Try
            'Realitzem la comanda per fer el merge
            mTable.MergeCells(newRange)
            'Aplicarem un únic estil de text, equivalent al d'una sola cel·la, evitant
            'que es vegin els estils diferents de les noves cel·les
            newRange.Alignment = CellAlignment.MiddleCenter
        Catch ex As Exception
            ThisEditor.WriteMessage("" & ex.Message)
        End Try
        'Retornem el rang de merge creat
        Return (newRange)
    End Function

    Public Sub LogMessage(ByVal s As String)

    End Sub
    ''' <summary>
    ''' For block cells, returns the value of the first visible, non-constant attribute
    ''' definition. Other cells, or a block read that throws, use the cell value. Never returns
    ''' Nothing: an empty string is substituted.
    ''' </summary>
    Public Function GetCellText(ByVal tableCell As Cell, ByVal drawing As AcadDrawing) As Object
        Dim AttdefId As ObjectId
        Dim TextOriginal As Object = Nothing
        If tableCell.ContentTypes = CellContentTypes.Block Then
1:
            Try
                Dim btrId As ObjectId = tableCell.BlockTableRecordId
                Dim Attdef As AttributeDefinition
                Dim Btr As BlockTableRecord = drawing.Transaction.GetObject(btrId, OpenMode.ForRead)
                For Each AttdefId In Btr
                    Attdef = TryCast(drawing.Transaction.GetObject(AttdefId, OpenMode.ForRead), AttributeDefinition)
                    If Not Attdef Is Nothing Then
                        If Attdef.Constant Then
                            Attdef = Nothing
                        ElseIf Attdef.Visible Then
                            Exit For
                        Else
                            Attdef = Nothing
                        End If
                    End If
                Next
                If Attdef Is Nothing Then GoTo 2
                TextOriginal = tableCell.GetBlockAttributeValue(AttdefId)
            Catch ex As Exception
                GoTo 2
            End Try
        Else
2:
            Try
                TextOriginal = tableCell.Value
                ' When this call succeeds it replaces the raw value with text stripped of
                ' MText formatting. If it throws, the raw Value read above is kept.
                TextOriginal = tableCell.GetValue(FormatOption.IgnoreMtextFormat)
            Catch ex As Exception
            End Try
        End If
        If TextOriginal Is Nothing Then
            TextOriginal = ""
        End If
        Return (TextOriginal)

    End Function


    ''' <summary>
    ''' Copies from the top-left cell of originalRange to the top-left cell of newRange. Each
    ''' step has its own Try, so one failing property does not stop the rest.
    ''' </summary>
    Public Sub CopyCellFormat(ByVal drawing As AcadDrawing, ByVal originalRange As CellRange, ByVal newRange As CellRange)

        Dim oCell, dCell As Cell
        Try
            oCell = originalRange.ParentTable.Cells(originalRange.TopRow, originalRange.LeftColumn)
            dCell = newRange.ParentTable.Cells(newRange.TopRow, newRange.LeftColumn)
        Catch ex As Exception
            LogMessage("" & ex.Message)
            Exit Sub
        End Try

        Try
            'Elimina el contingut de la cel·la 2
            'Cal fer-ho abans per no sobreescriure l'alineació que s'hauria copiat de la cel·la 1
            dCell.ResetValue()
        Catch ex As Exception
            LogMessage("" & ex.Message)
        End Try

        Try
            'Copiem l'alineació de la cel·la 1 a la cel·la 2
            newRange.Alignment = oCell.Alignment
        Catch ex As Exception
            LogMessage("" & ex.Message)
        End Try

        Try
            dCell.ParentTable.SetCellType(dCell.Row, dCell.Column, oCell.CellType)
        Catch ex As Exception
        End Try

        'Copiem el contingut de la cel·la
        Try
            'Si el contingut de la cel·la original és un bloc amb 
            'atributs constants o variables amb valor
            If oCell.ContentTypes = CellContentTypes.Block Then
                LogMessage("")
1:
                'Li assignem a la cel·la nova el mateix bloc 
                dCell.BlockTableRecordId = oCell.BlockTableRecordId

                'Posar el mateix VScale que la de origen
                dCell.Contents(0).Scale = oCell.Contents(0).Scale
                'Posar el mateix IsAutoScale que la de origen
                dCell.Contents(0).IsAutoScale = oCell.Contents(0).IsAutoScale

                'Definim també els atributs del bloc
                'Per cada ObjectID del BlockTableRecord
                Dim idbtr As ObjectId = oCell.BlockTableRecordId
                If Not idbtr = ObjectId.Null Then 'Si és un Blocktabler ecord
                    Dim items As ObjectId
                    Dim ItemAtributeDefinicion As AttributeDefinition
                    Dim strAux As String
                    Dim itemBtr As BlockTableRecord = drawing.Transaction.GetObject(idbtr, OpenMode.ForRead)
                    'Iterem l’enumerador
                    For Each items In itemBtr
                        ' Only entities that are attribute definitions are copied. Each value
                        ' is written under the same definition id.
                        ItemAtributeDefinicion = TryCast(drawing.Transaction.GetObject(items, OpenMode.ForRead), AttributeDefinition)
                        If Not ItemAtributeDefinicion Is Nothing Then
                            strAux = oCell.GetBlockAttributeValue(ItemAtributeDefinicion.ObjectId)
                            dCell.SetBlockAttributeValue(ItemAtributeDefinicion.ObjectId, strAux)
                        End If
                    Next
                    ' Block cells with a block record skip the value copy below. Block cells
                    ' with a null record fall through to it.
                    Exit Try
                End If

                'Si el contingut de la cel·la original sobre un camp
            ElseIf oCell.FieldId <> Nothing Then
                'Assignem a la nova cel·la el mateix camp
                dCell.FieldId = oCell.FieldId
            End If
2:
            'Copiem el contingut llegit de la cel·la 1 a la nova inicialitzada de valor a la cel·la 2
            If oCell.Value IsNot Nothing Then
                dCell.Value = oCell.Value
            End If

        Catch ex As Exception
            LogMessage("" & ex.Message)
            ThisEditor.WriteMessage("" & ex.Message)
        End Try

        'Continuem copiant els atributs generals de les cel·les
        Try
            dCell.BackgroundColor = oCell.BackgroundColor
            dCell.Style = oCell.Style
            dCell.ContentColor = oCell.ContentColor
            dCell.TextHeight = oCell.TextHeight

            ' Only a True flag is copied. A False source leaves the target's own setting.
            If oCell.IsBackgroundColorNone = True Then
                dCell.IsBackgroundColorNone = True
            End If

        Catch ex As Exception
            LogMessage("" & ex.Message)
        End Try

    End Sub
End Module
