' Hooks the add-in into the CAD host. On load, Initialize hands off to LicenseInitializer, which
' first builds the shared license object kept in md_Commands.JTBW_License. Then, only when a
' document is open, it prints the product name, version and company to the command line. The
' license object has to exist before any command runs, because the sort command calls methods on
' it. Terminate does nothing.
Imports System
Imports Teigha.Runtime
Imports JTBW_AutoCAD

Public Class StartUp
    Implements IExtensionApplication

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        CadTableTools.LicenseInitializer.InitializeAddIn()
    End Sub
    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub

End Class

Friend Class LicenseInitializer
    Public Shared Sub InitializeAddIn()
        ActivateLicense()
        ' The banner is written only when ThisDocument returns a document, so there is a drawing
        ' whose editor can receive it.
        If Not ThisDocument() Is Nothing Then
            WriteProductBanner()
        End If
    End Sub
    Public Shared Sub WriteProductBanner()
        ThisEditor.WriteMessage("" & GetAssemblyInfo.ProductName & "" & GetAssemblyInfo.Version.ToString & "" & GetAssemblyInfo.CompanyName & "")
    End Sub
    Public Shared Sub ActivateLicense()

        Activate("")
        md_Commands.JTBW_License = FENROTOR_World.License.NewLicense(New FENROTOR_World.LicenseOptions With _
         {.AppPath = My.Application.Info.DirectoryPath, .iCode = My.Settings.MyCode, .ProductName = GetAssemblyInfo.ProductName, .ProductVersion = GetAssemblyInfo.Version, .AcadAppCOM = Bricscad.ApplicationServices.Application.AcadApplication, _
         .SpecialKey = "YOUR_SPECIAL_KEY", .TrialLimit = 30, .TrialMode = FENROTOR_World.License.TrialMode.ByAppName, .IsPurchasedTrial = False, .NoServer_MaxAttempt = 3, _
         .NoServer_MinAttemptInternal = 10, .NoServer_FrozenAfterAttempts = 3}, "")

    End Sub
    ''' <summary>
    ''' Wraps the executing assembly, so the name, version and company come from this add-in's own
    ''' assembly attributes. A new wrapper is built on every call.
    ''' </summary>
    Public Shared Function GetAssemblyInfo() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
    End Function
End Class
