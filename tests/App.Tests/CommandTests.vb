Imports App.Strings
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Licensing
Imports Xunit

''' <summary>
''' Drives plugin start-up and the SORT command against the DrawingTest drawing, then checks the
''' command-line text, the captions of modal windows and the tables in model space.
''' </summary>
Public Class CommandTests
    Inherits DrawingTest

    <Fact>
    Public Sub LoadingMakesTheLicenceAndWritesTheBannerOnlyWithADrawingOpen()
        Dim plugin As New StartUp()
        plugin.Initialize()
        Assert.NotNull(LicenseStartup.ActiveLicense)
        Dim info = LicenseStartup.GetAssemblyInfo()
        Dim banner As String = CommandLine.ToString()
        Assert.StartsWith(StringTable.GetString46() & info.ProductName & StringTable.GetString47() & info.Version.ToString(), banner)

        ' With the licence cleared and no active document, a second Initialize must make a licence
        ' again but write nothing, so the command line still equals the first banner.
        LicenseStartup.ActiveLicense = Nothing
        Application.DocumentManager.MdiActiveDocument = Nothing
        plugin.Initialize()
        Assert.NotNull(LicenseStartup.ActiveLicense)
        Assert.Equal(banner, CommandLine.ToString())
    End Sub

    <Fact>
    Public Sub SortTableAboveVersion25ShowsNotSupportedAndStops()
        Dim id = AddTable({"b", "a"})
        Doc.Editor.SetImpliedSelection({id})
        ' The version has a trailing letter. 26 is above 25, so SORT is expected to show exactly
        ' one window, captioned with GetString52, and leave the rows as they were.
        Application.SetSystemVariable("ACADVER", "26.0s")
        Try
            Using watcher As New ModalWatcher()
                md_Commands.SORT()
                Assert.Equal({StringTable.GetString52()}, watcher.Captions)
            End Using
        Finally
            ' This is restored in Finally so that a failed assertion does not leave later tests
            ' running under version 26.
            Application.SetSystemVariable("ACADVER", "24.0")
        End Try
        Assert.Equal({"b", "a"}, TableRows(id))
    End Sub

    <Fact>
    Public Sub SortTableWithTheLicenceRefusedOpensNoDialogAndLeavesTheDrawing()
        ' The licence is whatever Initialize makes. With it, SORT must open no modal window, keep
        ' the same table id and leave the rows untouched.
        Call New StartUp().Initialize()
        Dim id = AddTable({"b", "a"})
        Doc.Editor.SetImpliedSelection({id})
        Using watcher As New ModalWatcher()
            md_Commands.SORT()
            Assert.Empty(watcher.Captions)
        End Using
        Assert.Equal({id}, ModelSpaceTables())
        Assert.Equal({"b", "a"}, TableRows(id))
    End Sub

    <Fact>
    Public Sub GetPickFirstTableFindsTheTableAndItsSubSelectionInThePickFirstSelection()
        Dim other = Add(New AttributeDefinition())
        Dim id = AddTable({"a|b", "c|d"}, Sub(t) t.SubSelection = CellRange.Create(t, 0, 1, 1, 1))
        Dim found As ObjectId, range As CellRange = Nothing, status As Integer
        ' Nothing is implied-selected yet, so there is no table to find.
        Assert.False(TableUtilities.GetPickFirstTable(found, range, status))

        ' The table comes second, after an entity that is not a table. Its sub-selection set above
        ' comes back as row 0, column 1 to row 1, column 1.
        Doc.Editor.SetImpliedSelection({other, id})
        Assert.True(TableUtilities.GetPickFirstTable(found, range, status))
        Assert.Equal(id, found)
        Assert.Equal({0, 1, 1, 1}, {range.TopRow, range.LeftColumn, range.BottomRow, range.RightColumn})

        Doc.Editor.SetImpliedSelection({other})
        Assert.False(TableUtilities.GetPickFirstTable(found, range, status))
    End Sub

    <Fact>
    Public Sub DistofReadsNumbersAndFeetInchesButNotText()
        Dim numeric As Boolean
        Assert.Equal(12.5, md_Commands.Distof("12.5", numeric))
        Assert.True(numeric)
        ' Feet and inches read as inches: 5 × 12 + 6 = 66.
        Assert.Equal(66.0, md_Commands.Distof("5'6""", numeric))
        Assert.True(numeric)
        Assert.Equal(0.0, md_Commands.Distof("abc", numeric))
        Assert.False(numeric)
    End Sub
End Class
