' Helpers for both parts' tests, built with each host family (TEIGHA for part 002): a new drawing
' as the active document, the command line captured, tables built and read back, the sort dialog
' run as SORTTABLE runs it, and message boxes closed as they come up.
Imports System.IO
Imports System.Windows.Forms
Imports Forms = System.Windows.Forms
Imports JTBW_AutoCAD
Imports Xunit
#If TEIGHA Then
Imports Application = Bricscad.ApplicationServices.Application
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
#Else
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
#End If

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public MustInherit Class DrawingTest
    Implements IDisposable
    Protected ReadOnly Doc As New Document()
    Protected ReadOnly CommandLine As New StringWriter()
    Private ReadOnly OldOut As TextWriter = Console.Out

    Protected Sub New()
        Application.DocumentManager.MdiActiveDocument = Doc
        Console.SetOut(CommandLine)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(OldOut)
    End Sub

    Protected Function Add(entity As Entity) As ObjectId
        Using tr = Commons1.NewTrans(Nothing)
            Dim id As ObjectId = New AcadDrawing(Doc.Database, tr).CurSpace(OpenMode.ForWrite).AppendEntity(entity)
            tr.Commit()
            Return id
        End Using
    End Function

    ''' <summary>A table of the given rows, cells split on "|"; an empty cell has no value.</summary>
    Protected Function AddTable(rows As String(), Optional setup As Action(Of Table) = Nothing) As ObjectId
        Dim cells = rows.Select(Function(r) r.Split("|"c)).ToArray()
        Dim t As New Table()
        t.SetSize(cells.Length, cells(0).Length)
        For r As Integer = 0 To cells.Length - 1
            For c As Integer = 0 To cells(r).Length - 1
                If cells(r)(c) <> "" Then t.Cells(r, c).Value = cells(r)(c)
            Next
        Next
        If setup IsNot Nothing Then setup(t)
        Return Add(t)
    End Function

    Protected Function ReadTable(id As ObjectId) As Table
        Using tr = Commons1.NewTrans(Nothing)
            Return CType(tr.GetObject(id, OpenMode.ForRead), Table)
        End Using
    End Function

    Protected Function TableRows(id As ObjectId) As String()
        Dim t As Table = ReadTable(id)
        Return Enumerable.Range(0, t.Rows.Count).Select(Function(r) String.Join("|",
            Enumerable.Range(0, t.Columns.Count).Select(Function(c) t.Cells(r, c).GetTextString(FormatOption.IgnoreMtextFormat)))).ToArray()
    End Function

    Protected Function ModelSpaceTables() As ObjectId()
        Using tr = Commons1.NewTrans(Nothing)
            Return New AcadDrawing(Doc.Database, tr).CurSpace(OpenMode.ForRead).Where(Function(id) TypeOf tr.GetObject(id, OpenMode.ForRead) Is Table).ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Opens the table as SORTTABLE does (for write, with an AcadDrawing on the same transaction),
    ''' shows the dialog, runs act once it is up, and commits when the dialog ends with OK.
    ''' </summary>
    Protected Function RunDialog(Of TForm As {Form, New})(id As ObjectId, load As Action(Of TForm, Table, AcadDrawing), act As Action(Of TForm)) As DialogResult
        Dim dialog As New TForm()
        Dim failure As Exception = Nothing
        AddHandler dialog.Shown, Sub()
                                     Try
                                         act(dialog)
                                     Catch ex As Exception
                                         failure = ex
                                         dialog.Close()
                                     End Try
                                 End Sub
        Using tr = Commons1.NewTrans(Nothing)
            load(dialog, CType(tr.GetObject(id, OpenMode.ForWrite), Table), New AcadDrawing(Doc.Database, tr))
            Application.ShowModalDialog(dialog)
            If dialog.DialogResult = DialogResult.OK Then tr.Commit()
        End Using
        If failure IsNot Nothing Then Throw failure
        Return dialog.DialogResult
    End Function

    ''' <summary>Picks item from menu on the grid's cell, as a click does (Mono's PerformClick skips ItemClicked).</summary>
    Protected Shared Sub Choose(menu As ContextMenuStrip, grid As DataGridView, row As Integer, column As Integer, item As String)
        grid.CurrentCell = grid.Rows(row).Cells(column)
        Dim clicked = menu.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = item)
        GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
            Invoke(menu, {New ToolStripItemClickedEventArgs(clicked)})
    End Sub

    ''' <summary>Closes every form but keep that comes up while it lives, noting its caption.</summary>
    Protected NotInheritable Class ModalWatcher
        Implements IDisposable
        Public ReadOnly Captions As New List(Of String)
        Private ReadOnly Keep As Form
        Private WithEvents Ticker As New Timer With {.Interval = 50, .Enabled = True}

        Public Sub New(Optional keep As Form = Nothing)
            Me.Keep = keep
        End Sub

        Private Sub CloseOthers() Handles Ticker.Tick
            For Each f In Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot Keep).ToList()
                Captions.Add(f.Text)
                f.Close()
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Ticker.Dispose()
        End Sub
    End Class
End Class
