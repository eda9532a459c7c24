' Holds the SORTTABLE command and the shared helpers it uses. SORTTABLE checks the host version
' and the license, then opens one transaction and lets the user pick a table. It opens the table
' for write and hands it, with the drawing, to TableSortDialog. Only an OK result commits, so
' cancelling discards every change made through that transaction. If mTableID is non-null once the
' dialog closes, eClearSubSelection is attached to the document's implied-selection event. The
' remaining helpers turn column indexes into letter headers and parse feet-inch text.
Imports System.Runtime.InteropServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports JTBW_AutoCAD

Public Class md_Commands
    Public Declare Function LockWindowUpdate Lib "user32.dll" (ByVal hWndLock As IntPtr) As Boolean
#Region "    Common Sub"
    Public Shared JTBW_License As FENROTOR_World.License
    ''' <summary>
    ''' License checks return strings, and a command proceeds only when the result equals this
    ''' value.
    ''' </summary>
    Friend Shared LicensedResult As String = "NEW"
    Public Shared IsVersion17 As Boolean
    Public Shared mTableID As ObjectId
    ' The sort choices the dialog's menu offers for a column.
    Public Shared NoSortHeader As String = "No sort"
    Public Shared AscSortHeader As String = "Ascending"
    Public Shared DescSortHeader As String = "Descending"
    ''' <summary>
    ''' Parses the first four characters of ACADVER as a number and accepts it when it is at most
    ''' maxversion; for example "24.1..." gives 24.1 &lt;= 25, which is True. A missing variable
    ''' leaves the result False.
    ''' </summary>
    Public Shared Function ValidCadVersion(ByVal maxversion As Double) As Boolean
        Dim oResult As Boolean = False
        Dim Aux As Object = Bricscad.ApplicationServices.Application.GetSystemVariable("ACADVER")
        Dim iAux As Double
        If Not Aux Is Nothing Then
            If Double.TryParse(Aux.ToString().Substring(0, 4), iAux) AndAlso iAux <= maxversion Then
                oResult = True
            End If
        End If
        ValidCadVersion = oResult
    End Function
#End Region

#Region "    SortTable"
    <Teigha.Runtime.CommandMethod("JTBWPLUGINS", "SORTTABLE", Teigha.Runtime.CommandFlags.UsePickSet)> _
    Public Shared Sub cmdSORT()
        If ValidCadVersion(25) = False Then  'That'S The max version we support
            MessageBox.Show("Not supported in this Version/Plaform" & ControlChars.Lf & "Now closing drawing", "Sort Tables", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Any result other than the licensed string skips the command without a message.
        If JTBW_License.CheckLicenseOrTrial(False, 0, False) = LicensedResult Then
            Try

                Dim oID As ObjectId
                Dim mTable As Table
                ' The transaction is created before the Using block so the drawing wrapper can
                ' share it. Using still disposes it, and disposing without Commit drops the
                ' changes.
                Dim mTR As Transaction = NewTrans(Nothing)
                Dim mDwg As AcadDrawing = New AcadDrawing(ThisDatabase(), mTR)

                Using mTR

                    oID = SelectATable(mDwg)
                    If oID <> Nothing Then
                        Dim sortDialog As New CadTableTools.TableSortDialog
                        ' A result other than fully licensed makes the dialog show its activate
                        ' button.
                        If JTBW_License.Licensed(False, False, True) <> LicensedResult Then
                            sortDialog.ActivateButton.Visible = True
                        End If

                        mTable = mTR.GetObject(oID, OpenMode.ForWrite)

                        sortDialog.LoadTable(mTable, mDwg)
                        ' Cleared before the dialog so a value left from an earlier run cannot
                        ' attach the handler below.
                        mTableID = Nothing

                        Bricscad.ApplicationServices.Application.ShowModalDialog(sortDialog)

                        If sortDialog.DialogResult = DialogResult.OK Then
                            mTR.Commit()
                        End If
                        If mTableID <> Nothing Then
                            AddHandler mDwg.Document.ImpliedSelectionChanged, AddressOf eClearSubSelection
                        End If

                    End If
                End Using

            Catch ex As Exception
                MessageBox.Show("Sorry an error has ocurred executing this command." & ControlChars.Lf & ex.Message, GetCompanyName())
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prompts again until the picked entity is a Table. Any non-OK status, including Enter or
    ''' Escape, returns a null ObjectId. The chosen table becomes the implied selection, so
    ''' eClearSubSelection can later tell when it is no longer selected.
    ''' </summary>
    Public Shared Function SelectATable(ByVal mDwg As AcadDrawing) As ObjectId
        Dim myEntOpt As New PromptEntityOptions("Select a table to sort")
        myEntOpt.AllowObjectOnLockedLayer = False
        myEntOpt.AllowNone = True
        myEntOpt.SetRejectMessage("Select a table")

        Dim myEntRes As PromptEntityResult

        Do
            myEntRes = ThisEditor.GetEntity(myEntOpt)
            If myEntRes.Status <> PromptStatus.OK Then
                Return Nothing
            End If
            SelectATable = myEntRes.ObjectId

            Dim myEnt As Object = mDwg.Transaction.GetObject(SelectATable, OpenMode.ForRead)

            If TypeOf myEnt Is Table Then
                Exit Do
            Else
                SelectATable = Nothing
                ThisEditor.WriteMessage(ControlChars.Lf & "Select a table")
            End If
        Loop

        ThisEditor.SetImpliedSelection(New ObjectId() {SelectATable})
    End Function
#End Region

#Region " Coses moltes antigues"

    Friend Shared Function GetCompanyName() As String
        Return My.Application.Info.CompanyName
    End Function

    Public Shared Sub MessageBoxShow(ByVal msg As String)
        MessageBox.Show(msg, GetCompanyName())
    End Sub

    ''' <summary>
    ''' Runs on each implied-selection change. When nothing is selected, or the selection no longer
    ''' contains mTableID, it clears that table's sub-selection in a short transaction and removes
    ''' itself from the event. Teigha exceptions while opening the table are ignored.
    ''' </summary>
    Public Shared Sub eClearSubSelection(ByVal sender As Object, ByVal e As EventArgs)
        If ThisEditor.SelectImplied.Value Is Nothing OrElse _
            Not ThisEditor.SelectImplied.Value.GetObjectIds.Contains(mTableID) Then
            Using mTR As Transaction = NewTrans(Nothing)
                Try
                    Dim mtable As Table = mTR.GetObject(mTableID, OpenMode.ForRead)
                    mtable.ClearSubSelection()
                Catch ex As Teigha.Runtime.Exception
                End Try
            End Using
            RemoveHandler ThisDocument().ImpliedSelectionChanged, AddressOf eClearSubSelection
        End If
    End Sub

    ''' <summary>
    ''' Converts a zero-based index to spreadsheet letters by recursion. For example, 0 gives A and
    ''' 25 gives Z, while 27 gives j = 27\26-1 = 0 and i = 27 Mod 26 = 1, so the result is "A" &amp;
    ''' "B" = "AB".
    ''' </summary>
    Public Shared Function IntegerToHeader(ByVal i As Integer) As String

        If i < 26 Then
            IntegerToHeader = Chr(Asc("A") + i)
        Else
            Dim j As Integer
            j = (i \ 26) - 1
            i = i Mod 26
            IntegerToHeader = IntegerToHeader(j) & IntegerToHeader(i)
        End If

    End Function
    ''' <summary>
    ''' Returns plain numbers as they are and feet'inches text as inches. For example, 5'6 gives
    ''' 5*12+6 = 66, and 5'-6.5" gives 66.5. flag becomes False for text that is not numeric
    ''' and is not feet'inches with numeric parts, such as "12'", which returns 0.
    ''' </summary>
    Public Shared Function Distof(ByVal value As String, ByRef flag As Boolean) As Double
        flag = True
        If IsNumeric(value) Then
            Return (Val(value))
        Else
            If (value Like "*'*") Then
                value = value.Replace("-", "")
                value = value.Replace("""", "")
                ' Dashes and inch marks are removed before splitting on the apostrophe. Only the
                ' first two parts are used, so 5'6'7 gives 66.
                Dim values() As String = value.Split("'"c)
                If (IsNumeric(values(0)) AndAlso IsNumeric(values(1))) Then
                    Return (Val(values(0)) * 12.0 + Val(values(1)))
                End If
                flag = False
            Else
                flag = False
                Return (0.0)
            End If
        End If
        Return (0.0)
    End Function
#End Region
End Class
