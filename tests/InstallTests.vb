''' <summary>Install and the Start menu entry and desktop shortcut.</summary>
Public Class InstallTests

    ''' <summary>
    ''' Both boxes start ticked, since one click each unticks them. Every served AliasName must
    ''' arrive byte for byte under its FileName.
    ''' </summary>
    <Fact>
    Public Sub Install_WithBoxesUnticked_DownloadsEveryListedFileAndStartsQuescall()
        Using run As New InstallerRun()
            run.Start()
            run.Click("^Startmen")
            run.Click("^Desktopverkn")
            ' Waiting for this title means the served list has been read before Install is
            ' clicked.
            run.WaitForWindow("^Newest Version: 1\.2\.0\.0$")
            run.Click("^Install$")
            Dim printed As String = run.WaitForExit()

            Dim list = XDocument.Load(run.ServedList).Root.Elements("DependencyInfo")
            ' The copy of stubs/update lists two entries, so the loop checks both.
            Assert.Equal(2, list.Count())
            For Each dependency In list
                Assert.Equal(File.ReadAllBytes(Path.Combine(run.ServedFolder, dependency.Element("AliasName").Value)),
                             File.ReadAllBytes(Path.Combine(run.ProgramFolder, dependency.Element("FileName").Value)))
            Next
            Assert.Contains("quescall 1.2.0.0", printed)
            ' Only the desktop shortcut is checked here.
            Assert.False(File.Exists(Path.Combine(run.Home, "Desktop", "quescall.lnk")))
        End Using
    End Sub

    <Fact>
    Public Sub Install_WithBothBoxesTicked_LeavesStartMenuEntryAndDesktopShortcut()
        Using run As New InstallerRun()
            ' The test expects the Start menu entry in the installer's working directory. A
            ' separate folder keeps it apart from HOME, the default working directory.
            Dim startMenu As String = Directory.CreateDirectory(Path.Combine(run.Home, "StartMenu")).FullName
            run.Start(startMenu)
            run.Click("^Install$")
            Dim printed As String = run.WaitForExit()

            ' Shortcuts are text files here, with a "Target=" line holding the program's full
            ' path.
            Dim target As String = "Target=" & Path.Combine(run.ProgramFolder, "quescall.exe")
            Assert.Contains(target, File.ReadAllLines(Path.Combine(startMenu, "quescall.lnk")))
            Assert.Contains(target, File.ReadAllLines(Path.Combine(run.Home, "Desktop", "quescall.lnk")))
            Assert.Contains("quescall 1.2.0.0", printed)
        End Using
    End Sub

    <Fact>
    Public Sub Install_WithOnlyDesktopBoxTicked_LeavesOnlyTheDesktopShortcut()
        Using run As New InstallerRun()
            run.Start()
            run.Click("^Startmen")
            run.Click("^Install$")
            Dim printed As String = run.WaitForExit()

            Assert.True(File.Exists(Path.Combine(run.Home, "Desktop", "quescall.lnk")))
            ' With the Start menu box unticked, no entry may appear in HOME, the default working
            ' directory.
            Assert.False(File.Exists(Path.Combine(run.Home, "quescall.lnk")))
            Assert.Contains("quescall 1.2.0.0", printed)
        End Using
    End Sub
End Class
