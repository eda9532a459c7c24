' The short host example, the CAD host stand-in's own start: it loads the plug-in assembly named on
' its command line, creates its IExtensionApplication classes and calls Initialize, then runs each
' command typed on standard input (the method whose CommandMethod carries that name) until the
' input ends, and then calls Terminate. A new empty drawing is the open document.
Imports System.Reflection
#If TEIGHA Then
Imports Bricscad.ApplicationServices
Imports Teigha.Runtime
#Else
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
#End If

Module Host
    <STAThread>
    Sub Main(args As String())
        Application.DocumentManager.MdiActiveDocument = New Document()
        Dim plugin As Assembly = Assembly.LoadFrom(args(0))
        Dim apps = plugin.GetTypes().Where(Function(t) GetType(IExtensionApplication).IsAssignableFrom(t) AndAlso Not t.IsInterface).
            Select(Function(t) CType(Activator.CreateInstance(t), IExtensionApplication)).ToList()
        apps.ForEach(Sub(a) a.Initialize())
        Dim commands = plugin.GetTypes().SelectMany(Function(t) t.GetMethods()).
            Where(Function(m) m.GetCustomAttribute(Of CommandMethodAttribute)() IsNot Nothing).
            ToDictionary(Function(m) m.GetCustomAttribute(Of CommandMethodAttribute)().GlobalName, StringComparer.OrdinalIgnoreCase)
        Dim line As String = Console.ReadLine()?.Trim()
        Do While line IsNot Nothing
            Console.Write(vbLf & "Command: " & line)
            If commands.ContainsKey(line) Then
                commands(line).Invoke(Nothing, Nothing)
            ElseIf line <> "" Then
                Console.Write(vbLf & "Unknown command """ & line & """.")
            End If
            line = Console.ReadLine()?.Trim()
        Loop
        apps.ForEach(Sub(a) a.Terminate())
        Console.WriteLine()
    End Sub
End Module
