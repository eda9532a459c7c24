Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' The class the host creates when it loads the plug-in: Initialize makes the licence and writes
''' the product banner.
''' </summary>
Public Class StartUp
    Implements IExtensionApplication

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        Licensing.LicenseStartup.ActivateLicense()
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
        Licensing.LicenseStartup.NoOp()
    End Sub
End Class
