' Stand-in for the CAD host's drawing database (Autodesk.AutoCAD.DatabaseServices, or
' Teigha.DatabaseServices when built with TEIGHA): a plain in-memory drawing. Objects live by
' ObjectId in a Database; a Transaction opens them, and when it ends without Commit it puts back
' what it opened for write and drops what was added since it started.
#If TEIGHA Then
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices
#Else
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices
#End If

    Public Structure ObjectId
        Friend ReadOnly Database As Database
        Friend ReadOnly Handle As Long
        Public Shared ReadOnly Null As ObjectId

        Friend Sub New(database As Database, handle As Long)
            Me.Database = database
            Me.Handle = handle
        End Sub

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Database Is b.Database AndAlso a.Handle = b.Handle
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return Not a = b
        End Operator

        ''' <summary>The handle, which is also what the editor's prompt takes as a pick.</summary>
        Public Overrides Function ToString() As String
            Return Handle.ToString()
        End Function
    End Structure

    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public MustInherit Class DBObject
        Public Property ObjectId As ObjectId
        Friend IsErased As Boolean

        ''' <summary>Open modes are not tracked here, so an object is always writable.</summary>
        Public Sub UpgradeOpen()
        End Sub

        Public Sub [Erase]()
            [Erase](True)
        End Sub

        Public Sub [Erase](erasing As Boolean)
            IsErased = erasing
        End Sub

        ''' <summary>A copy that is not in the database.</summary>
        Public Function Clone() As Object
            Dim copy As DBObject = Me.Copy()
            copy.ObjectId = ObjectId.Null
            copy.IsErased = False
            Return copy
        End Function

        ''' <summary>A full copy, id included, that changes to this object do not reach.</summary>
        Friend Overridable Function Copy() As DBObject
            Return CType(MemberwiseClone(), DBObject)
        End Function

        ''' <summary>Lets state that no transaction undoes pass from current into this restored copy.</summary>
        Friend Overridable Sub KeepTransientState(current As DBObject)
        End Sub
    End Class

    Public Class Entity
        Inherits DBObject
        Public Property LayerId As ObjectId
    End Class

    Public Class Field
        Inherits DBObject
    End Class

    Public Class LayerTableRecord
        Inherits DBObject
        Public Property IsLocked As Boolean
    End Class

    Public Class AttributeDefinition
        Inherits Entity
        Public Property Constant As Boolean
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>A block of entities; model space is one of them.</summary>
    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Private Ids As New List(Of ObjectId)

        Public Function AppendEntity(entity As Entity) As ObjectId
            Dim db As Database = ObjectId.Database
            If entity.LayerId = ObjectId.Null Then entity.LayerId = db.LayerZeroId
            Ids.Add(db.AddDBObject(entity))
            Return entity.ObjectId
        End Function

        ''' <summary>The ids of the entities that are still in the drawing and not erased.</summary>
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Dim db As Database = ObjectId.Database
            Return Ids.Where(Function(id) db.Find(id.Handle) IsNot Nothing).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Function Copy() As DBObject
            Dim record = CType(MyBase.Copy(), BlockTableRecord)
            record.Ids = New List(Of ObjectId)(Ids)
            Return record
        End Function
    End Class

    Public NotInheritable Class Database
        Friend Objects As New Dictionary(Of Long, DBObject)
        Friend NextHandle As Long = 1
        Public ReadOnly Property TransactionManager As New TransactionManager(Me)
        Public ReadOnly Property CurrentSpaceId As ObjectId
        Friend ReadOnly LayerZeroId As ObjectId

        Public Sub New()
            CurrentSpaceId = AddDBObject(New BlockTableRecord())
            LayerZeroId = AddDBObject(New LayerTableRecord())
        End Sub

        Public Function AddDBObject(obj As DBObject) As ObjectId
            obj.ObjectId = New ObjectId(Me, NextHandle)
            Objects.Add(NextHandle, obj)
            NextHandle += 1
            Return obj.ObjectId
        End Function

        ''' <summary>The object under the handle, or Nothing when there is none or it is erased.</summary>
        Friend Function Find(handle As Long) As DBObject
            Dim obj As DBObject = Nothing
            Objects.TryGetValue(handle, obj)
            Return If(obj IsNot Nothing AndAlso Not obj.IsErased, obj, Nothing)
        End Function

        Friend Function GetObject(id As ObjectId) As DBObject
            Dim obj As DBObject = Nothing
            If id.Database IsNot Me OrElse Not Objects.TryGetValue(id.Handle, obj) Then Throw New Exception(ErrorStatus.InvalidInput)
            If obj.IsErased Then Throw New Exception(ErrorStatus.WasErased)
            Return obj
        End Function
    End Class

    Public NotInheritable Class TransactionManager
        Private ReadOnly Db As Database
        Friend ReadOnly Open As New Stack(Of Transaction)

        Friend Sub New(db As Database)
            Me.Db = db
        End Sub

        Public Function StartTransaction() As Transaction
            Open.Push(New Transaction(Db))
            Return Open.Peek()
        End Function
    End Class

    Public NotInheritable Class Transaction
        Implements IDisposable
        Private ReadOnly Db As Database
        Private ReadOnly FirstNewHandle As Long
        ''' <summary>How each object opened for write looked when it was first opened.</summary>
        Private ReadOnly Saved As New Dictionary(Of Long, DBObject)
        Private Ended As Boolean

        Friend Sub New(db As Database)
            Me.Db = db
            FirstNewHandle = db.NextHandle
        End Sub

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Dim obj As DBObject = Db.GetObject(id)
            If mode = OpenMode.ForWrite AndAlso Not Saved.ContainsKey(id.Handle) Then Saved.Add(id.Handle, obj.Copy())
            Return obj
        End Function

        ''' <summary>New objects are known by their handles, so there is nothing more to record.</summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
        End Sub

        ''' <summary>Keeps the changes; a transaction that encloses this one can still undo them.</summary>
        Public Sub Commit()
            EndHere()
            If Db.TransactionManager.Open.Count = 0 Then Return
            Dim outer As Transaction = Db.TransactionManager.Open.Peek()
            For Each pair In Saved
                If Not outer.Saved.ContainsKey(pair.Key) Then outer.Saved.Add(pair.Key, pair.Value)
            Next
        End Sub

        Public Sub Abort()
            EndHere()
            For Each pair In Saved
                If Db.Objects.ContainsKey(pair.Key) Then pair.Value.KeepTransientState(Db.Objects(pair.Key))
                Db.Objects(pair.Key) = pair.Value
            Next
            For handle As Long = FirstNewHandle To Db.NextHandle - 1
                Db.Objects.Remove(handle)
            Next
        End Sub

        Private Sub EndHere()
            If Ended OrElse Db.TransactionManager.Open.Peek() IsNot Me Then Throw New Exception(ErrorStatus.InvalidInput)
            Ended = True
            Db.TransactionManager.Open.Pop()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not Ended Then Abort()
        End Sub
    End Class
End Namespace
