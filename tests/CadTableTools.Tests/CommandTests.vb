Imports System.IO
Imports Bricscad.ApplicationServices
Imports JTBW_AutoCAD
Imports Teigha.DatabaseServices
Imports Xunit

''' <summary>
''' Runs start-up and the SORT command's steps, with prompt answers fed in as console input.
''' </summary>
Public Class CommandTests
    Inherits DrawingTest

    <Fact>
    Public Sub LoadingMakesTheLicenceAndWritesTheBannerOnlyWithADrawingOpen()
        Dim plugin As New StartUp()
        plugin.Initialize()
        Assert.NotNull(md_Commands.JTBW_License)
        Dim info = LicenseInitializer.GetAssemblyInfo()
        Dim banner As String = CommandLine.ToString()
        ' Here the banner starts with the product name followed directly by the version.
        Assert.StartsWith(info.ProductName & info.Version.ToString(), banner)

        ' Without a licence or an active document, Initialize must make the licence again yet
        ' write no second banner.
        md_Commands.JTBW_License = Nothing
        Application.DocumentManager.MdiActiveDocument = Nothing
        plugin.Initialize()
        Assert.NotNull(md_Commands.JTBW_License)
        Assert.Equal(banner, CommandLine.ToString())
    End Sub

    <Fact>
    Public Sub SortTableAboveVersion25ShowsNotSupportedAndStops()
        Dim id = AddTable({"b", "a"})
        ' Version 26 is above 25, so a window captioned Sort Tables is expected and the rows stay
        ' as they were.
        Application.SetSystemVariable("ACADVER", "26.0")
        Try
            Using watcher As New ModalWatcher()
                md_Commands.cmdSORT()
                Assert.Equal({"Sort Tables"}, watcher.Captions)
            End Using
        Finally
            Application.SetSystemVariable("ACADVER", "24.0")
        End Try
        Assert.Equal({"b", "a"}, TableRows(id))
    End Sub

    <Fact>
    Public Sub SortTableWithTheLicenceRefusedOpensNoDialogAndLeavesTheDrawing()
        Call New StartUp().Initialize()
        Dim id = AddTable({"b", "a"})
        ' The table's id, queued as console input, answers the command's selection prompt in place
        ' of a pick-first selection.
        Console.SetIn(New StringReader(id.ToString() & vbLf))
        Using watcher As New ModalWatcher()
            md_Commands.cmdSORT()
            Assert.Empty(watcher.Captions)
        End Using
        Assert.Equal({id}, ModelSpaceTables())
        Assert.Equal({"b", "a"}, TableRows(id))
    End Sub

    <Fact>
    Public Sub SelectATableAsksAgainAfterAnotherEntityAndGivesUpOnEsc()
        Dim other = Add(New AttributeDefinition())
        Dim id = AddTable({"a"})
        Using tr = Commons1.NewTrans(Nothing)
            Dim drawing As New AcadDrawing(Doc.Database, tr)
            ' The first answer is not a table, so the prompt is expected again, on a new line. The
            ' table given second becomes the implied selection.
            Console.SetIn(New StringReader(other.ToString() & vbLf & id.ToString() & vbLf))
            Assert.Equal(id, md_Commands.SelectATable(drawing))
            Assert.Contains(vbLf & "Select a table", CommandLine.ToString())
            Assert.Equal({id}, Doc.Editor.SelectImplied().Value.GetObjectIds())

            ' Escape gives ObjectId.Null.
            Console.SetIn(New StringReader(ChrW(27) & vbLf))
            Assert.Equal(ObjectId.Null, md_Commands.SelectATable(drawing))
        End Using
    End Sub

    <Fact>
    Public Sub DistofReadsNumbersAndFeetInchesButNotText()
        Dim numeric As Boolean
        Assert.Equal(12.5, md_Commands.Distof("12.5", numeric))
        Assert.True(numeric)
        Assert.Equal(66.0, md_Commands.Distof("5'6""", numeric))
        Assert.True(numeric)
        ' 5 × 12 + 6.5 = 66.5, so fractional inches are kept.
        Assert.Equal(66.5, md_Commands.Distof("5'6.5""", numeric))
        Assert.True(numeric)
        Assert.Equal(0.0, md_Commands.Distof("abc", numeric))
        Assert.False(numeric)
    End Sub
End Class
