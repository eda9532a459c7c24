Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Public Class TableUtilities
    ''' <summary>
    ''' Looks for a table in the pick-first (implied) selection. On True, tableId is that table and
    ''' range its sub-selection (Nothing when no cells are selected). status is the selection's
    ''' PromptStatus.
    ''' </summary>
    Public Shared Function GetPickFirstTable(ByRef tableId As ObjectId, ByRef range As CellRange, ByRef status As Integer) As Boolean
        Dim selection As PromptSelectionResult = JTBW_AutoCAD.Commons1.ThisEditor.SelectImplied()
        status = selection.Status
        If selection.Status <> PromptStatus.OK Then Return False
        Using tr = JTBW_AutoCAD.Commons1.NewTrans(Nothing)
            For Each id As ObjectId In selection.Value.GetObjectIds()
                Dim iTable As Table = TryCast(tr.GetObject(id, OpenMode.ForRead), Table)
                If iTable IsNot Nothing Then
                    tableId = id
                    range = iTable.SubSelection
                    Return True
                End If
            Next
        End Using
        Return False
    End Function
End Class
