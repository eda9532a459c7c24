' Stand-in for JTBW_AutoCAD, the maker's helper library, built once with each host family (the
' Teigha.* and Bricscad.* namespaces when built with TEIGHA): the active document, editor and
' database, new transactions, and AcadDrawing, a drawing seen through one transaction.
#If TEIGHA Then
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
#Else
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
#End If

Namespace JTBW_AutoCAD
    Public Module Commons1
        ''' <summary>The active document, or Nothing when no drawing is open.</summary>
        Public Function ThisDocument() As Document
            Return Application.DocumentManager.MdiActiveDocument
        End Function

        Public Function ThisEditor() As Editor
            Return ThisDocument().Editor
        End Function

        Public Function ThisDatabase() As Database
            Return ThisDocument().Database
        End Function

        ''' <summary>Starts a transaction on the database, or on the active one when Nothing.</summary>
        Public Function NewTrans(database As Database) As Transaction
            Return If(database, ThisDatabase()).TransactionManager.StartTransaction()
        End Function

        ''' <summary>The helper library needs no unlocking here.</summary>
        Public Sub Activate(name As String)
        End Sub
    End Module

    Public Class AcadDrawing
        Private ReadOnly Database As Database
        Public ReadOnly Property Transaction As Transaction

        Public Sub New(database As Database, transaction As Transaction)
            Me.Database = database
            Me.Transaction = transaction
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return Application.DocumentManager.MdiActiveDocument
            End Get
        End Property

        ''' <summary>The space new entities go to, opened through this drawing's transaction.</summary>
        Public Function CurSpace(mode As OpenMode) As BlockTableRecord
            Return CType(Transaction.GetObject(Database.CurrentSpaceId, mode), BlockTableRecord)
        End Function
    End Class
End Namespace
