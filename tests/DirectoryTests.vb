''' <summary>"Verzeichnis ändern".</summary>
Public Class DirectoryTests

    ''' <summary>
    ''' Clicking OK makes the installer store the chosen folder and start a new installer. The new
    ''' one reads that folder back, so its dependencies.xml request becomes the server's second
    ''' recorded request.
    ''' </summary>
    <Fact>
    Public Sub ChangeDirectory_OK_StoresTheFolderAndTheInstallerStartedAgainInstallsThere()
        Using run As New InstallerRun()
            run.Start()
            run.WaitForWindow("^Install$")
            run.Click("^Verzeichnis")
            run.WaitForWindow("^Browse For Folder$")
            run.Click("^Browse For Folder$", 100, 87) ' the tree's "Personal": HOME
            run.Click("^OK$")

            ' The first installer asks only for dependencies.xml before any click, as the Cancel
            ' test asserts. A count of 2 therefore means the restarted installer is running before
            ' its window is looked for.
            InstallerRun.WaitUntil(Function() run.Server.Requests().Count = 2, "the new installer's request")
            ' Regex.Escape keeps dots or other pattern characters in the temporary path from
            ' matching loosely.
            run.WaitForWindow("^Directory: " & Text.RegularExpressions.Regex.Escape(run.Home) & "$")
            ' Mono keeps CurrentUser registry keys as values.xml files under HOME/.mono/registry,
            ' so the stored folder can be read as plain XML.
            Dim stored As String = File.ReadAllText(Path.Combine(run.Home, ".mono", "registry", "CurrentUser", "software", "telmedor", "quescall", "values.xml"))
            Assert.Matches("name=""locationr""\s+type=""string"">" & Text.RegularExpressions.Regex.Escape(run.Home) & "<", stored)

            run.Click("^Update$")
            Dim printed As String = run.WaitForExit()
            ' After Update the program and its shortcut target lie in HOME itself, not in
            ' ProgramFolder.
            Assert.True(File.Exists(Path.Combine(run.Home, "quescall.exe")), "quescall.exe in the chosen folder")
            Assert.Contains("Target=" & Path.Combine(run.Home, "quescall.exe"), File.ReadAllLines(Path.Combine(run.Home, "Desktop", "quescall.lnk")))
            Assert.Contains("quescall 1.2.0.0", printed)
        End Using
    End Sub

    ''' <summary>
    ''' The installed files plus an extra listed file leave an update pending. Cancel must still
    ''' start quescall after the delay and fetch nothing but the list.
    ''' </summary>
    <Fact>
    Public Sub ChangeDirectory_Cancel_StartsQuescallAfterFiveSeconds()
        Using run As New InstallerRun()
            run.InstallServedFiles()
            run.ServeFile("extra.txt", "extra-1.txt")
            run.Start()
            run.Click("^Verzeichnis")
            run.Click("^Cancel$")
            Dim cancelled As DateTime = DateTime.Now
            Dim printed As String = run.WaitForExit()

            ' The range from 4 to 20 seconds allows for Mono and quescall starting up.
            Assert.InRange((DateTime.Now - cancelled).TotalSeconds, 4, 20)
            Assert.Contains("quescall 1.2.0.0", printed)
            Assert.Equal({"dependencies.xml"}, run.Server.Requests())
        End Using
    End Sub
End Class
