' Stand-in for the CAD host's application (Autodesk.AutoCAD.ApplicationServices, or
' Bricscad.ApplicationServices when built with TEIGHA): the open document, the system variables
' and the modal dialogs. ACADVER reads the environment variable ACADVER when it is set, else 24.0.
#If TEIGHA Then
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices

Namespace Bricscad.ApplicationServices
#Else
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace Autodesk.AutoCAD.ApplicationServices
#End If

    Public Class Application
        Private Shared ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"ACADVER", If(Environment.GetEnvironmentVariable("ACADVER"), "24.0")}}
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection()
        Public Shared ReadOnly Property MainWindow As New Window()

        ''' <summary>The host's COM object; there is no COM here.</summary>
        Public Shared ReadOnly Property AcadApplication As Object = Nothing

        Protected Sub New()
        End Sub

        Public Shared Function GetSystemVariable(name As String) As Object
            Dim value As Object = Nothing
            Variables.TryGetValue(name, value)
            Return value
        End Function

        Public Shared Sub SetSystemVariable(name As String, value As Object)
            Variables(name) = value
        End Sub

        Public Shared Sub ShowModalDialog(form As System.Windows.Forms.Form)
            form.ShowDialog()
        End Sub
    End Class

    Public NotInheritable Class Window
        ''' <summary>The host draws no window of its own here; a zero handle stands for it.</summary>
        Public ReadOnly Property Handle As IntPtr = IntPtr.Zero
    End Class

    Public NotInheritable Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public NotInheritable Class Document
        Public ReadOnly Property Database As New Database()
        Public ReadOnly Property Editor As Editor
        Public Event ImpliedSelectionChanged As EventHandler

        Public Sub New()
            Editor = New Editor(Me)
        End Sub

        ''' <summary>Commands run one at a time here, so there is nothing to lock against.</summary>
        Public Function LockDocument() As DocumentLock
            Return New DocumentLock()
        End Function

        Friend Sub OnImpliedSelectionChanged()
            RaiseEvent ImpliedSelectionChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public NotInheritable Class DocumentLock
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

#If Not TEIGHA Then
Namespace Autodesk.AutoCAD.ApplicationServices.Core
    Public NotInheritable Class Application
        Inherits ApplicationServices.Application
    End Class
End Namespace
#End If
