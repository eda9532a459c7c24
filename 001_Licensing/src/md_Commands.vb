Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Internal
Imports Autodesk.AutoCAD.Runtime
Imports App.Strings

Public Class md_Commands
	''' <summary>
	''' SORT resets this to Nothing before showing the dialog and subscribes eClearSubSelection only
	''' if it is set again by the time the dialog closes.
	''' </summary>
	Public Shared mTableID As ObjectId
	<DllImport("user32.dll", EntryPoint:="LockWindowUpdate")>
	Public Shared Function LockWindowUpdate(ByVal hWndLock As IntPtr) As Boolean
	End Function

	''' <summary>
	''' Parses the first four characters of a system variable as a number and accepts it only when
	''' it is at most maxversion; for example, a value beginning "24.2" gives 24.2, which passes for
	''' 25. A missing value or one that does not parse gives False.
	''' </summary>
	Public Shared Function ValidCadVersion(ByVal maxversion As Double) As Boolean
		Dim ValidCadVer As Boolean = False
		Dim acadInfo = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable(StringTable.GetString50())
		Dim acVer As Double
		If acadInfo IsNot Nothing Then
			If Double.TryParse(acadInfo.ToString.Substring(0, 4), acVer) Then
				If acVer <= maxversion Then
					ValidCadVer = True
				End If
			End If
		End If
		Return ValidCadVer
	End Function
	''' <summary>
	''' Checks the version, then the license, then takes a table from the pickfirst set or prompts
	''' for one, and shows the sort dialog on it.
	''' </summary>
	<CommandMethod("JTBWPLUGINS", "SORTTABLE", CommandFlags.Redraw Or CommandFlags.UsePickSet Or CommandFlags.Transparent)>
	Public Shared Sub SORT()
		Dim myversion As Double = 25
		If Not ValidCadVersion(myversion) Then
			MessageBox.Show(StringTable.GetString51(), StringTable.GetString52(), MessageBoxButtons.OK, MessageBoxIcon.Information)
			Return
		End If

		If Licensing.LicenseStartup.ActiveLicense.CheckLicenseOrTrial(False, 0, False) = Licensing.LicenseStartup.LicensedStatus Then
			Try
				Dim iTableId As ObjectId
				Dim iTable As Table

				Dim tr = JTBW_AutoCAD.Commons1.NewTrans(Nothing)
				Dim jDwg As New JTBW_AutoCAD.AcadDrawing(JTBW_AutoCAD.Commons1.ThisDatabase, tr)
				' The document stays locked for as long as the transaction is in use, and the
				' transaction is disposed before the lock is released.
				Using JTBW_AutoCAD.Commons1.ThisDocument.LockDocument()
					Using tr
						Dim cr As CellRange = Nothing
						Dim st As Integer

						Dim foundSel As Boolean = TableUtilities.GetPickFirstTable(iTableId, cr, st)
						If foundSel Then
							iTable = CType(tr.GetObject(iTableId, OpenMode.ForRead), Table)
							Dim dwgLayer = CType(tr.GetObject(iTable.LayerId, OpenMode.ForRead), LayerTableRecord)
							' A pickfirst table on a locked layer is dropped, matching the prompt
							' below, which refuses objects on locked layers.
							If dwgLayer.IsLocked Then iTableId = Nothing
						Else
							Dim peo As New PromptEntityOptions(StringTable.GetString53())
							peo.AllowObjectOnLockedLayer = False
							peo.AllowNone = True
							peo.SetRejectMessage(StringTable.GetString54())
							peo.AddAllowedClass(GetType(Table), True)
							Dim per As PromptEntityResult = JTBW_AutoCAD.Commons1.ThisEditor.GetEntity(peo)
							If per.Status = PromptStatus.OK Then
								iTableId = per.ObjectId
								' Making the picked table the pickfirst set keeps it selected
								' while the dialog is open.
								JTBW_AutoCAD.Commons1.ThisEditor.SetImpliedSelection(New ObjectId() {iTableId})
							End If
						End If
						If iTableId <> Nothing Then
							Dim SortFrm As New Licensing.SortColumnsForm
							' Without a full license (for example, during the trial), the dialog
							' shows its activate button.
							If Licensing.LicenseStartup.ActiveLicense.Licensed(False, False, True) <> Licensing.LicenseStartup.LicensedStatus Then
								SortFrm.ActivateButton.Visible = True
							End If
							' Reopened for write so the dialog can edit it; the edits are kept
							' only if the dialog returns OK and the transaction commits, and
							' disposing it without a commit discards them.
							iTable = CType(tr.GetObject(iTableId, OpenMode.ForWrite), Table)
							SortFrm.LoadTable(iTable, jDwg)
							mTableID = Nothing
							Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(SortFrm)
							If SortFrm.DialogResult = DialogResult.OK Then tr.Commit()
							If mTableID <> Nothing Then
								AddHandler jDwg.Document.ImpliedSelectionChanged, AddressOf eClearSubSelection
							End If
						End If

					End Using
				End Using
			Catch ex As System.Exception
				Licensing.LicenseStartup.ShowCompanyMessage(StringTable.GetString55())
			End Try
		End If
	End Sub
	''' <summary>
	''' Once the implied selection is empty or no longer holds mTableID, clears that table's cell
	''' sub-selection and unsubscribes itself, so it acts once per sort. AutoCAD errors, such as
	''' those from an erased table, are ignored.
	''' </summary>
	Public Shared Sub eClearSubSelection(sender As Object, e As EventArgs)
		If JTBW_AutoCAD.Commons1.ThisEditor.SelectImplied.Value Is Nothing OrElse
			Not JTBW_AutoCAD.Commons1.ThisEditor.SelectImplied.Value.GetObjectIds.Contains(mTableID) Then
			Using tr = JTBW_AutoCAD.Commons1.NewTrans(Nothing)
				Try
					Dim iTable As Table = CType(tr.GetObject(mTableID, OpenMode.ForRead), Table)
					iTable.ClearSubSelection()
				Catch ex As Autodesk.AutoCAD.Runtime.Exception

				End Try

			End Using
			RemoveHandler JTBW_AutoCAD.Commons1.ThisDocument.ImpliedSelectionChanged, AddressOf eClearSubSelection
		End If
	End Sub

	''' <summary>
	''' Builds spreadsheet-style column letters from a zero-based index: 0 gives "A" and 25 gives
	''' "Z"; 27 gives High 0 and remainder 1, so "AB"; 702 gives High 26 ("AA") and remainder 0, so
	''' "AAA".
	''' </summary>
	Public Shared Function IntegerToHeader(ByVal i As Integer) As String 'Header index starts with 0
		If i < 26 Then
			Return Chr(65 + i)
		End If
		Dim High As Integer = i \ 26 - 1
		i = i Mod 26
		Return IntegerToHeader(High) & IntegerToHeader(i)
	End Function
	''' <summary>
	''' flag reports whether the text was understood. Plain numbers go through Val. Text matching
	''' the pattern has two substrings replaced, is split at the apostrophe, and gives the first
	''' part times 12 plus the second, so parts "5" and "6" give 66. Any other text gives 0 with
	''' flag False.
	''' </summary>
	Public Shared Function Distof(ByVal value As String, ByRef flag As Boolean) As Double
		flag = True
		If IsNumeric(value) Then Return Val(value)
		If value Like StringTable.GetString56() Then
			value = value.Replace(StringTable.GetString57(), StringTable.GetString38())
			value = value.Replace(StringTable.GetString58(), StringTable.GetString38())
			Dim t() As String = value.Split("'"c)
			flag = IsNumeric(t(0)) AndAlso IsNumeric(t(1))
			If Not IsNumeric(t(0)) Then Return 0
			If Not IsNumeric(t(1)) Then Return 0
			Return Val(t(0)) * 12 + Val(t(1))
		End If
		flag = False
		Return 0
	End Function
End Class
