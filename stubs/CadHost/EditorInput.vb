' Stand-in for the CAD host's editor (Autodesk.AutoCAD.EditorInput, or Bricscad.EditorInput when
' built with TEIGHA): the command line is the console. Messages are written to it, an entity is
' picked by typing its handle (Enter for none, end of input or Esc to cancel), and the editor keeps
' the pick-first selection, telling the document when it changes.
#If TEIGHA Then
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices

Namespace Bricscad.EditorInput
#Else
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AutoCAD.EditorInput
#End If

    Public Enum PromptStatus
        None
        OK
        Cancel
        [Error]
    End Enum

    Public NotInheritable Class PromptEntityOptions
        Public ReadOnly Property Message As String
        Public Property AllowObjectOnLockedLayer As Boolean = True
        Public Property AllowNone As Boolean
        Friend RejectMessage As String = ""
        ''' <summary>Each allowed type, with True where only that exact type will do.</summary>
        Friend ReadOnly AllowedClasses As New Dictionary(Of Type, Boolean)

        Public Sub New(message As String)
            Me.Message = message
        End Sub

        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub

        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            AllowedClasses(type) = exactMatch
        End Sub
    End Class

    Public NotInheritable Class PromptEntityResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(status As PromptStatus, id As ObjectId)
            Me.Status = status
            ObjectId = id
        End Sub
    End Class

    Public NotInheritable Class SelectionSet
        Private ReadOnly Ids As ObjectId()

        Friend Sub New(ids As ObjectId())
            Me.Ids = ids
        End Sub

        Public Function GetObjectIds() As ObjectId()
            Return CType(Ids.Clone(), ObjectId())
        End Function
    End Class

    Public NotInheritable Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet

        Friend Sub New(status As PromptStatus, value As SelectionSet)
            Me.Status = status
            Me.Value = value
        End Sub
    End Class

    Public NotInheritable Class Editor
        Private ReadOnly Document As Document
        Private PickFirst As ObjectId() = {}

        Friend Sub New(document As Document)
            Me.Document = document
        End Sub

        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub

        ''' <summary>Nothing is drawn here, so there is nothing to regenerate.</summary>
        Public Sub Regen()
        End Sub

        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Do
                WriteMessage(vbLf & options.Message & ": ")
                Dim line As String = Console.ReadLine()?.Trim()
                If line Is Nothing OrElse line = ChrW(27) Then Return New PromptEntityResult(PromptStatus.Cancel, ObjectId.Null)
                If line = "" AndAlso options.AllowNone Then Return New PromptEntityResult(PromptStatus.None, ObjectId.Null)
                Dim handle As Long
                Dim picked As Entity = If(Long.TryParse(line, handle), TryCast(Document.Database.Find(handle), Entity), Nothing)
                If picked IsNot Nothing Then
                    If Allows(options, picked) Then Return New PromptEntityResult(PromptStatus.OK, picked.ObjectId)
                    WriteMessage(vbLf & options.RejectMessage)
                Else
                    WriteMessage(vbLf & "No entity has that handle.")
                End If
            Loop
        End Function

        Private Function Allows(options As PromptEntityOptions, picked As Entity) As Boolean
            Dim typeFits As Boolean = options.AllowedClasses.Count = 0 OrElse
                options.AllowedClasses.Any(Function(c) If(c.Value, picked.GetType() Is c.Key, c.Key.IsInstanceOfType(picked)))
            Dim layer = CType(Document.Database.GetObject(picked.LayerId), LayerTableRecord)
            Return typeFits AndAlso (options.AllowObjectOnLockedLayer OrElse Not layer.IsLocked)
        End Function

        Public Function SelectImplied() As PromptSelectionResult
            If PickFirst.Length = 0 Then Return New PromptSelectionResult(PromptStatus.Error, Nothing)
            Return New PromptSelectionResult(PromptStatus.OK, New SelectionSet(PickFirst))
        End Function

        Public Sub SetImpliedSelection(ids As ObjectId())
            If PickFirst.SequenceEqual(ids) Then Return
            PickFirst = CType(ids.Clone(), ObjectId())
            Document.OnImpliedSelectionChanged()
        End Sub
    End Class
End Namespace
