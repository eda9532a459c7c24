Imports System.Reflection
Imports App.Strings

Namespace Licensing
Friend Class LicenseStartup
    ''' <summary>
    ''' Set by ActivateLicense; commands call CheckLicenseOrTrial and Licensed on it, so
    ''' ActivateLicense must run before any of them.
    ''' </summary>
    Friend Shared ActiveLicense As FENROTOR_World.License
    ''' <summary>
    ''' License checks elsewhere are compared with this string to decide whether a command may run
    ''' or whether activation is still needed.
    ''' </summary>
    Friend Shared LicensedStatus As String = StringTable.GetString43()

	Public Shared Sub NoOp()

	End Sub

	''' <summary>
	''' Builds the license options from the application folder, the stored code setting, the product
	''' name and version of this assembly and the running AutoCAD COM application, with a 30-day
	''' consecutive-days trial, then creates the license.
	''' </summary>
	Public Shared Sub ActivateLicense()
		JTBW_AutoCAD.Commons1.Activate(StringTable.GetString44())
		Dim iLicenceOptions As New FENROTOR_World.LicenseOptions With
			{.AppPath = My.Application.Info.DirectoryPath,
				.iCode = My.Settings.MyCode,
				.ProductName = GetAssemblyInfo().ProductName,
				.ProductVersion = GetAssemblyInfo().Version,
				.AcadAppCOM = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication,
				.SpecialKey = StringTable.GetString45(),
				.TrialLimit = 30,
				.TrialMode = FENROTOR_World.License.TrialMode.ConsecutiveDaysPeriodDemo}
		ActiveLicense = FENROTOR_World.License.NewLicense(iLicenceOptions, StringTable.GetString44())
		' ShowProductInfo writes to the current document's editor, so it is skipped when no
		' document is open.
		If JTBW_AutoCAD.Commons1.ThisDocument Is Nothing Then Return
		ShowProductInfo()
	End Sub
	Friend Shared Sub ShowProductInfo()
		JTBW_AutoCAD.Commons1.ThisEditor.WriteMessage(StringTable.GetString46() & GetAssemblyInfo().ProductName & StringTable.GetString47() & GetAssemblyInfo().Version.ToString & StringTable.GetString48() & GetAssemblyInfo().CompanyName & StringTable.GetString49())
	End Sub
	''' <summary>
	''' Wraps the assembly running this code in a new AssemblyInfo on each call; ShowProductInfo
	''' calls it three times for one message.
	''' </summary>
	Friend Shared Function GetAssemblyInfo() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
		Dim asm As Assembly = Assembly.GetExecutingAssembly
		Dim result As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(asm)
		Return result
	End Function

	Public Shared Sub ShowCompanyMessage(errMsg As String)
		Windows.Forms.MessageBox.Show(errMsg, My.Application.Info.CompanyName)
	End Sub
End Class
End Namespace
