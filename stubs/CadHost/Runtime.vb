' Stand-in for the CAD host's Runtime API (Autodesk.AutoCAD.Runtime, or Teigha.Runtime when built
' with TEIGHA): what a plug-in uses to be loaded and to declare its commands.
#If TEIGHA Then
Namespace Teigha.Runtime
#Else
Namespace Autodesk.AutoCAD.Runtime
#End If

    ''' <summary>The class the host creates when it loads a plug-in assembly.</summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <Flags>
    Public Enum CommandFlags
        Modal = 0
        Transparent = 1
        UsePickSet = 2
        Redraw = 4
    End Enum

    ''' <summary>Marks a shared method as the command typed under GlobalName.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GroupName As String
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags

        Public Sub New(groupName As String, globalName As String, flags As CommandFlags)
            Me.GroupName = groupName
            Me.GlobalName = globalName
            Me.Flags = flags
        End Sub
    End Class

    Public Enum ErrorStatus
        InvalidInput = 1
        WasErased
        IsWriteProtected
    End Enum

    ''' <summary>The error the drawing database throws.</summary>
    Public Class Exception
        Inherits System.Exception
        Public ReadOnly Property ErrorStatus As ErrorStatus

        Public Sub New(status As ErrorStatus)
            MyBase.New(status.ToString())
            ErrorStatus = status
        End Sub
    End Class
End Namespace
