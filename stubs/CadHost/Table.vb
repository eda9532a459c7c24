' Stand-in for the CAD host's table entity (Autodesk.AutoCAD.DatabaseServices, or
' Teigha.DatabaseServices when built with TEIGHA): a grid of cells that holds values, blocks with
' attribute values, fields, state flags, alignment, colours and text height, with row heights,
' column widths, merged ranges and the sub-selection that highlights cells on screen.
Imports System.Drawing
Imports System.Text.RegularExpressions
#If TEIGHA Then
Imports Teigha.Geometry

Namespace Teigha.DatabaseServices
#Else
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices
#End If

    <Flags>
    Public Enum CellStates
        None = 0
        ContentLocked = 1
        ContentReadOnly = 2
        FormatLocked = 4
    End Enum

    Public Enum CellAlignment
        TopLeft = 1
        MiddleCenter = 5
    End Enum

    <Flags>
    Public Enum CellContentTypes
        Unknown = 0
        Value = 1
        Block = 4
    End Enum

    Public Enum TableCellType
        TextCell = 1
    End Enum

    Public Enum DataType
        Unknown = 0
    End Enum

    Public Enum FormatOption
        IgnoreMtextFormat = 1
    End Enum

    ''' <summary>CopyFrom copies every cell whole; no part of it is skipped.</summary>
    Public Enum TableCopyOptions
        None = 0
    End Enum

    Public NotInheritable Class Row
        Public Property Height As Double = 10
    End Class

    Public NotInheritable Class Column
        Public Property Width As Double = 40
    End Class

    Public NotInheritable Class CellContent
        Public Property Scale As Double = 1
        Public Property IsAutoScale As Boolean = True
    End Class

    Public Class Table
        Inherits Entity
        Private Grid As Cell(,) = New Cell(-1, -1) {}
        Private RowList As New List(Of Row)
        Private ColumnList As New List(Of Column)
        ''' <summary>Each merge as {top row, left column, bottom row, right column}.</summary>
        Private Merges As New List(Of Integer())
        ''' <summary>The highlighted cells, in the same form: screen state, which no Abort undoes.</summary>
        Private SubSelectionBounds As Integer()
        Public Property Position As Point3d
        Public Property Direction As Vector3d = New Vector3d(1, 0, 0)

        Public ReadOnly Property Rows As IReadOnlyList(Of Row)
            Get
                Return RowList
            End Get
        End Property

        Public ReadOnly Property Columns As IReadOnlyList(Of Column)
            Get
                Return ColumnList
            End Get
        End Property

        ''' <summary>The whole table; its default Item(row, column) gives one cell.</summary>
        Public ReadOnly Property Cells As CellRange
            Get
                Return CellRange.Create(Me, 0, 0, RowList.Count - 1, ColumnList.Count - 1)
            End Get
        End Property

        Friend Function CellAt(row As Integer, column As Integer) As Cell
            Return Grid(row, column)
        End Function

        Public Sub SetSize(rows As Integer, columns As Integer)
            Grid = New Cell(rows - 1, columns - 1) {}
            For r As Integer = 0 To rows - 1
                For c As Integer = 0 To columns - 1
                    Grid(r, c) = New Cell(Me, r, c)
                Next
            Next
            RowList = Enumerable.Range(0, rows).Select(Function(i) New Row()).ToList()
            ColumnList = Enumerable.Range(0, columns).Select(Function(i) New Column()).ToList()
            Merges = New List(Of Integer())
        End Sub

        Public Sub SetCellType(row As Integer, column As Integer, type As TableCellType)
            Grid(row, column).CellType = type
        End Sub

        Public Property SubSelection As CellRange
            Get
                If SubSelectionBounds Is Nothing Then Return Nothing
                Return CellRange.Create(Me, SubSelectionBounds(0), SubSelectionBounds(1), SubSelectionBounds(2), SubSelectionBounds(3))
            End Get
            Set(value As CellRange)
                SubSelectionBounds = If(value Is Nothing, Nothing, value.Bounds)
            End Set
        End Property

        Public Sub ClearSubSelection()
            SubSelectionBounds = Nothing
        End Sub

        ''' <summary>The merged range that holds the cell, or Nothing.</summary>
        Friend Function MergeAt(row As Integer, column As Integer) As CellRange
            For Each m In Merges
                If row >= m(0) AndAlso column >= m(1) AndAlso row <= m(2) AndAlso column <= m(3) Then Return CellRange.Create(Me, m(0), m(1), m(2), m(3))
            Next
            Return Nothing
        End Function

        ''' <summary>Merges that overlap the range give way to it; a single cell is never merged.</summary>
        Public Sub MergeCells(range As CellRange)
            UnmergeCells(range)
            If range.TopRow <> range.BottomRow OrElse range.LeftColumn <> range.RightColumn Then Merges.Add(range.Bounds)
        End Sub

        Public Sub UnmergeCells(range As CellRange)
            Merges.RemoveAll(Function(m) m(0) <= range.BottomRow AndAlso range.TopRow <= m(2) AndAlso m(1) <= range.RightColumn AndAlso range.LeftColumn <= m(3))
        End Sub

        ''' <summary>Copies each cell of the source range onto the same place of the target range.</summary>
        Public Sub CopyFrom(source As Table, options As TableCopyOptions, sourceRange As CellRange, targetRange As CellRange)
            For r As Integer = 0 To sourceRange.BottomRow - sourceRange.TopRow
                For c As Integer = 0 To sourceRange.RightColumn - sourceRange.LeftColumn
                    Grid(targetRange.TopRow + r, targetRange.LeftColumn + c).CopyFromCell(source.Grid(sourceRange.TopRow + r, sourceRange.LeftColumn + c))
                Next
            Next
        End Sub

        Public Sub TransformBy(transform As Matrix3d)
            Position = transform.Apply(Position)
        End Sub

        Friend Overrides Function Copy() As DBObject
            Dim table = CType(MyBase.Copy(), Table)
            table.SetSize(RowList.Count, ColumnList.Count)
            For r As Integer = 0 To RowList.Count - 1
                table.RowList(r).Height = RowList(r).Height
                For c As Integer = 0 To ColumnList.Count - 1
                    table.Grid(r, c).CopyFromCell(Grid(r, c))
                Next
            Next
            For c As Integer = 0 To ColumnList.Count - 1
                table.ColumnList(c).Width = ColumnList(c).Width
            Next
            table.Merges = Merges.Select(Function(m) CType(m.Clone(), Integer())).ToList()
            Return table
        End Function

        Friend Overrides Sub KeepTransientState(current As DBObject)
            SubSelectionBounds = CType(current, Table).SubSelectionBounds
        End Sub
    End Class

    Public Class CellRange
        Public ReadOnly Property ParentTable As Table
        Public ReadOnly Property TopRow As Integer
        Public ReadOnly Property LeftColumn As Integer
        Public ReadOnly Property BottomRow As Integer
        Public ReadOnly Property RightColumn As Integer

        Protected Sub New(table As Table, topRow As Integer, leftColumn As Integer, bottomRow As Integer, rightColumn As Integer)
            ParentTable = table
            Me.TopRow = topRow
            Me.LeftColumn = leftColumn
            Me.BottomRow = bottomRow
            Me.RightColumn = rightColumn
        End Sub

        Public Shared Function Create(table As Table, topRow As Integer, leftColumn As Integer, bottomRow As Integer, rightColumn As Integer) As CellRange
            Return New CellRange(table, topRow, leftColumn, bottomRow, rightColumn)
        End Function

        Friend ReadOnly Property Bounds As Integer()
            Get
                Return {TopRow, LeftColumn, BottomRow, RightColumn}
            End Get
        End Property

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
            Get
                Return ParentTable.CellAt(row, column)
            End Get
        End Property

        Private ReadOnly Property AllCells As IEnumerable(Of Cell)
            Get
                Return From r In Enumerable.Range(TopRow, BottomRow - TopRow + 1)
                       From c In Enumerable.Range(LeftColumn, RightColumn - LeftColumn + 1)
                       Select ParentTable.CellAt(r, c)
            End Get
        End Property

        ''' <summary>Read from the top-left cell; written to every cell of the range.</summary>
        Public Property Alignment As CellAlignment
            Get
                Return ParentTable.CellAt(TopRow, LeftColumn).AlignmentValue
            End Get
            Set(value As CellAlignment)
                For Each c In AllCells
                    c.AlignmentValue = value
                Next
            End Set
        End Property

        Public Property State As CellStates
            Get
                Return ParentTable.CellAt(TopRow, LeftColumn).StateValue
            End Get
            Set(value As CellStates)
                For Each c In AllCells
                    c.StateValue = value
                Next
            End Set
        End Property

        Public ReadOnly Property IsMerged As Boolean
            Get
                Return ParentTable.MergeAt(TopRow, LeftColumn) IsNot Nothing
            End Get
        End Property

        ''' <summary>Two ranges are equal when they cover the same cells of the same table.</summary>
        Public Shared Operator =(a As CellRange, b As CellRange) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.ParentTable Is b.ParentTable AndAlso a.Bounds.SequenceEqual(b.Bounds)
        End Operator

        Public Shared Operator <>(a As CellRange, b As CellRange) As Boolean
            Return Not a = b
        End Operator
    End Class

    Public Class Cell
        Inherits CellRange
        Public Property Value As Object
        Public Property BlockTableRecordId As ObjectId
        Public Property FieldId As ObjectId
        Public Property DataType As DataType
        Public Property TextHeight As Double = 2.5
        Public Property BackgroundColor As Color
        Public Property ContentColor As Color
        Public Property IsBackgroundColorNone As Boolean = True
        Public Property Style As String = ""
        Public Property CellType As TableCellType = TableCellType.TextCell
        Public ReadOnly Property Contents As New List(Of CellContent) From {New CellContent()}
        Friend AlignmentValue As CellAlignment = CellAlignment.TopLeft
        Friend StateValue As CellStates
        ''' <summary>The block's attribute values, by attribute definition.</summary>
        Private Attributes As New Dictionary(Of ObjectId, String)

        Friend Sub New(table As Table, row As Integer, column As Integer)
            MyBase.New(table, row, column, row, column)
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return TopRow
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return LeftColumn
            End Get
        End Property

        Public ReadOnly Property ContentTypes As CellContentTypes
            Get
                If BlockTableRecordId <> ObjectId.Null Then Return CellContentTypes.Block
                Return If(Value Is Nothing, CellContentTypes.Unknown, CellContentTypes.Value)
            End Get
        End Property

        Public Function GetMergeRange() As CellRange
            Return ParentTable.MergeAt(Row, Column)
        End Function

        ''' <summary>The value as text; IgnoreMtextFormat drops MText codes such as \fArial; and braces.</summary>
        Public Function GetTextString(options As FormatOption) As String
            Dim text As String = If(Value Is Nothing, "", Value.ToString())
            If options = FormatOption.IgnoreMtextFormat Then text = Regex.Replace(text, "\\[ACcFfHQTW][^;]*;|\\[LlOoKkP]|[{}]", "")
            Return text
        End Function

        Public Function GetValue(options As FormatOption) As Object
            Return If(TypeOf Value Is String, GetTextString(options), Value)
        End Function

        Public Function GetBlockAttributeValue(attributeDefinitionId As ObjectId) As String
            Dim text As String = Nothing
            Attributes.TryGetValue(attributeDefinitionId, text)
            Return If(text, "")
        End Function

        Public Sub SetBlockAttributeValue(attributeDefinitionId As ObjectId, text As String)
            Attributes(attributeDefinitionId) = text
        End Sub

        ''' <summary>Empties the cell's content: value, block, attribute values and field.</summary>
        Public Sub ResetValue()
            Value = Nothing
            BlockTableRecordId = ObjectId.Null
            FieldId = ObjectId.Null
            Attributes.Clear()
        End Sub

        Friend Sub CopyFromCell(source As Cell)
            Value = source.Value : BlockTableRecordId = source.BlockTableRecordId : FieldId = source.FieldId
            DataType = source.DataType : TextHeight = source.TextHeight : Style = source.Style : CellType = source.CellType
            BackgroundColor = source.BackgroundColor : ContentColor = source.ContentColor : IsBackgroundColorNone = source.IsBackgroundColorNone
            _Contents = source.Contents.Select(Function(c) New CellContent With {.Scale = c.Scale, .IsAutoScale = c.IsAutoScale}).ToList()
            AlignmentValue = source.AlignmentValue : StateValue = source.StateValue
            Attributes = New Dictionary(Of ObjectId, String)(source.Attributes)
        End Sub
    End Class
End Namespace
